/*
 * Callback shape carrying a result code, an extension string and a number list.
 */
#pragma warning disable 1591
namespace OandM
{
	public delegate void FollowMeEvent(int ResultCode, string ext, string[] numbers);
}
