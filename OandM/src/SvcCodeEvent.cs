/*
 * Callback shape carrying a result code and an array of ServiceCodeDef records.
 */
#pragma warning disable 1591
namespace OandM
{
    public delegate void SvcCodeEvent(int ResultCode, ServiceCodeDef[] codes);
}
