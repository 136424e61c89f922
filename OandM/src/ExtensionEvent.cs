/*
 * Callback shape carrying a result code and an array of extension strings.
 */
#pragma warning disable 1591
namespace OandM
{
    public delegate void ExtensionEvent(int ResultCode, string[] extensions);
}
