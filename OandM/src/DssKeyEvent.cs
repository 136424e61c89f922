/*
 * Callback shape carrying a result code, an unsigned number and ButtonDef entries.
 */
#pragma warning disable 1591
namespace OandM
{
    public delegate void DssKeyEvent(int ResultCode, uint dssNo, ButtonDef[] items);
}
