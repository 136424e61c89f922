/*
 * Callback shape carrying a result code, a ring group number and IncomingRingGroupDef entries.
 */
#pragma warning disable 1591
namespace OandM
{
    public delegate void AcdIncomingForGrpEvent(int ResultCode, uint ringGrp, IncomingRingGroupDef[] items);
}
