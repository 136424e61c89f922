/*
 * Value pair of two unsigned numbers, Mode and ACDGroupNo, used as array elements.
 */
#pragma warning disable 1591
namespace OandM
{
    public struct AcdModeDef
    {
        public uint Mode;
        public uint ACDGroupNo;
    }
}
