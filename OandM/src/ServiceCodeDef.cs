/*
 * Plain record pairing a program number string with a service code string.
 */
#pragma warning disable 1591
namespace OandM
{
    public struct ServiceCodeDef
    {
        public string ProgNo;
        public string ServiceCode;
    }
}
