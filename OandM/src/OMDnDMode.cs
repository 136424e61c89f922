/*
 * Values 1, 2 and 4 are distinct bits, so they can be combined; All is 7 (1|2|4), and AllCancel is
 * 0, meaning no bits are set.
 */
#pragma warning disable 1591
namespace OandM
{
    public enum OMDnDMode
    {
		AllCancel = 0,
        Incoming = 1,
        OutsideLine = 2,
        Transfer = 4,
        All = 7
    }
}
