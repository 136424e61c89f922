/*
 * Sequential values from 0 to 5. Unlike OMDnDMode, they are single choices, not combinable bits.
 */
#pragma warning disable 1591
namespace OandM
{
    public enum OMForwardMode
    {
        AllCancel = 0,
        Immediate = 1,
        Busy = 2,
        NoAnswer = 3,
        BusyNoAnswer = 4,
        BothRing = 5
    }
}
