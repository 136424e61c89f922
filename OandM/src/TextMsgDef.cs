/*
 * Plain record pairing an unsigned text number with its text string.
 */
#pragma warning disable 1591
namespace OandM
{
    public struct TextMsgDef
    {
        public uint TxtNo;
        public string TxtData;
    }
}
