/*
 * Plain record pairing a destination number string with an unsigned condition value.
 */
#pragma warning disable 1591
namespace OandM
{
    public struct ForwardDef 
    {
        public string Number;
        public uint Condition;
    }
}
