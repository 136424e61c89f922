/*
 * Callback shape carrying a result code and an array of integer trunk values.
 */
#pragma warning disable 1591
namespace OandM
{
    public delegate void TrunkEvent(int ResultCode, int[] trunks);
}
