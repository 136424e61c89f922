/*
 * Callback shape carrying a result code, an extension, a message number and extra data.
 */
#pragma warning disable 1591

namespace OandM
{
	public delegate void MyTextMsgEvent(int ResultCode, string ext, int msgNo, string addData);
}
