/*
 * A ladder from None (0) through High (1) to Low (7).
 */
#pragma warning disable 1591
namespace OandM
{
    /// <summary>
    /// Smaller nonzero values rank higher; for example, Level2 (2) outranks Level6 (6).
    /// </summary>
    public enum OMPriority
    {
        None = 0,
        High = 1,
        Level2 = 2,
        Level3 = 3,
        Level4 = 4,
        Level5 = 5,
        Level6 = 6,
        Low = 7
    }
}
