/*
 * Callback shape carrying a result code and an array of TextMsgDef entries.
 */
#pragma warning disable 1591
namespace OandM
{
    public delegate void TextMsgEvent(int ResultCode, TextMsgDef[] items);
}
