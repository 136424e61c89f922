/*
 * Six-digit identifiers with no zero member; a default(OMFeatureCodes) value matches no named
 * entry.
 */
#pragma warning disable 1591
namespace OandM
{
    /// <summary>
    /// Values fall in the 1110xx, 1111xx and 1112xx ranges and are not contiguous; for example,
    /// 111106 and 111203 are unassigned. Enumerate members with Enum.GetValues rather than by
    /// counting upward, and treat any number not listed here as unknown.
    /// </summary>
    public enum OMFeatureCodes
    {
        NightMode = 111001,
        FwdImmediate = 111101,
        FwdBusy = 111102,
        FwdNoAnswer = 111103,
        FwdBNA = 111104,
        FwdBothRing = 111105,
        FwdFollowMe = 111107,
        Dnd = 111108,
        AnsMsgWaiting = 111109,
        CancelAllMsgWait = 111110,
        CancelMsgWait = 111111,
        CustMsgSet = 111114,
        BackMusic = 111118,
        SetExtName = 111122,
        AdjustRingVol = 111137,
        SetMsgIndication = 111150,
        CancelMsgIndication = 111151,
        SetCampOn = 111204,
        CancelCampOn = 111205,
        StepCall = 111207,
        BargeIn = 111208,
        LastNumberDial = 111212,
        TrunkGroupAccess = 111214,
        SpecTrunkAccess = 111215,
        InternalPage = 111219,
        ExternalPage = 111220,
        AnsInternalPage = 111221,
        AnsExternalPage = 111222,
        AnsSameGrpPage = 111223,
        CombinedPage = 111224,
        GroupPickup = 111225,
        SpecGroupPickup = 111226,
        CallPickup = 111227,
        OtherGrpPickup = 111228,
        DirectPickup = 111229,
        TrunkPickup = 111230,
        Park = 111231,
        Unpark = 111232,
        GroupHold = 111233,
        GroupUnhold = 111234,
        PersonalPark = 111235,
        Doorphone = 111236,
        VoiceOver = 111241
    }
}
