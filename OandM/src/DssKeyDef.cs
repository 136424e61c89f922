/*
 * Plain record pairing an unsigned key number with function number, data and name strings.
 */
#pragma warning disable 1591
namespace OandM
{
    public struct DssKeyDef
    {
        public uint KeyNo;
        public string FunctionNo;
        public string ExpansionData;
        public string FunctionName;
        
    }
}
