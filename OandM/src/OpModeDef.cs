/*
 * Value pair of two unsigned numbers, Mode and GroupNo, used as array elements.
 */
#pragma warning disable 1591
namespace OandM
{
    public struct OpModeDef
    {
        public uint Mode;
        public uint GroupNo;
    }
}
