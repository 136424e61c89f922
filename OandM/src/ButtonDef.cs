/*
 * Plain record pairing an unsigned button number with function number, data and name strings.
 */
#pragma warning disable 1591
namespace OandM
{
    public struct ButtonDef
    {
        public uint ButtonNo;
        public string FunctionNo;
        public string ExpansionData;
        public string FunctionName;
    }
}
