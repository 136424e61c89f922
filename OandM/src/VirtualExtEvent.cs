/*
 * Callback shape carrying a result code and an array of virtual extension strings.
 */
#pragma warning disable 1591
namespace OandM
{
    public delegate void VirtualExtEvent(int ResultCode, string[] virtualExtensions);
}
