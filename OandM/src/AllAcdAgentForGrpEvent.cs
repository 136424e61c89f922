/*
 * Callback shape carrying a result code and an array of AllAcdModeDef entries.
 */
#pragma warning disable 1591
namespace OandM
{
    public delegate void AllAcdAgentForGrpEvent(int ResultCode, AllAcdModeDef[] items);
}
