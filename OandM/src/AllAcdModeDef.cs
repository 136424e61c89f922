/*
 * Pairs an extension number string with an array of unsigned flag values.
 */
#pragma warning disable 1591
namespace OandM
{
    public struct AllAcdModeDef
    {
        public string ExtNo;
        public uint[] flags;
    }
}
