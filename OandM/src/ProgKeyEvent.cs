/*
 * Callback shape carrying a result code, an extension number and ButtonDef key entries.
 */
#pragma warning disable 1591
namespace OandM
{
    public delegate void ProgKeyEvent(int ResultCode, string extNo, ButtonDef[] keys);
}
