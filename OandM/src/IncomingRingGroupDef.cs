/*
 * Plain record of four unsigned fields: mode, group, night announcement and priority data.
 */
#pragma warning disable 1591
namespace OandM
{
    public struct IncomingRingGroupDef
    {
        public uint Mode;
        public uint ACDGroupNo;
        public uint NightAnnouncement;
        public uint PriorityData;
    }
}
