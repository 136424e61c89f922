/*
 * Bridges managed code to the native maintenance library through P/Invoke, and turns each request
 * into an asynchronous round trip. A public Get or Set method passes one of the delegate fields
 * built in the constructor to the matching import, then returns the library's immediate status.
 * Set methods that carry lists first pack the managed definitions into one unmanaged block of
 * fixed-size items, and free that block once the import returns. Each result comes back later
 * through a private Proc callback. The callback walks the native items at a fixed stride, decodes
 * the text fields, and raises the matching public event. Every set request, registration included,
 * reports through the one SetCallback and OnSetResult, so handlers tell operations apart by the
 * function id.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Collections.Generic;

namespace OandM
{
    /// <summary>
    /// Wraps the native maintenance library. Every Get and Set call only starts a request. The int
    /// it returns is the library's immediate status, and the data arrives later through one of the
    /// private callbacks, which raises the matching public event.
    /// </summary>
    public class OMLib
    {
        #region Constants

        /// <summary>
        /// Result code for success. The callbacks decode item arrays only when the code equals this
        /// value. Any other code is logged in hex, and the event is still raised with an empty
        /// array.
        /// </summary>
        public const int OM_OK = 1;
        public const int OM_PORT_DEFAULT = 0;

        /// <summary>
        /// Upper bounds for item counts and index ranges. Nothing in this class checks arrays
        /// against them before a call.
        /// </summary>
        public const int OM_MAX_FUNCKEY = 48;
        public const int OM_MAX_TEXTNO = 20;
        public const int OM_MAX_DSSCONSOLENO = 32;
        public const int OM_MAX_DSSKEY = 60;
        public const int OM_MAX_ACDOPRMODE = 8;
        public const int OM_MAX_ACDGRPNO = 64;
        public const int OM_MAX_OPRMODE = 8;
        public const int OM_MAX_OPRGRPNO = 32;
        public const int OM_MAX_EXTNO = 512;
        public const int OM_MAX_TRANSMODE = 5;
        public const int OM_MAX_FOLLOWMENO = 511;
        public const int OM_MAX_TRUNKNO = 200;
        public const int OM_MAX_VIRTUALEXTNO = 256;
        public const int OM_MAX_INCOMIGGRP = 100;
        public const int OM_MAX_PER_GREETINGMSG = 8;
        public const int OM_MAX_SYSABRV_BINNO = 1999;
        public const int OM_MAX_TRUNKGRPNO = 100;
        public const int OM_MAX_STABRV_BINNO = 20;
        public const int OM_MAX_TELBOOKGRPNO = 20;
        public const int OM_MAX_TELBOOKNO = 100;
        public const int OM_MAX_TELBOOKMEMORY = 300;

        /// <summary>
        /// Fixed byte widths of the text fields in the native structures. They are used as
        /// SizeConst values and as the sizes of the buffers filled before marshalling. The widths
        /// are in bytes, not characters, because the text is encoded as UTF-8.
        /// </summary>
        public const int OM_STR_FUNCNO = 4;
        /// <summary>
        /// Together with OM_STR_FUNCNO and OM_STR_FUNCNAME, this width fixes the layout of
        /// FunctionItem and DSSKeyItem. Changing any of the three changes the 161-byte stride used
        /// both when packing keys for the library and when unpacking them in ProgKeyProc and
        /// DssKeyProc.
        /// </summary>
        public const int OM_STR_FUNCEXDATA = 25;
        public const int OM_STR_FUNCNAME = 128;
        public const int OM_STR_PROGNO = 9;
        public const int OM_STR_SERVICECODE = 9; 
        /// <summary>
        /// Sets the width of TxtMsgItem.TxtData. SetTextMessages allocates exactly this many bytes
        /// per message, and TextMsgProc reads the same width back, so the value governs the
        /// 101-byte item on both the send and the receive paths.
        /// </summary>
        public const int OM_STR_TXTDATA = 97;
        /// <summary>
        /// Register passes the user id and password as plain strings, so neither this width nor the
        /// password width is applied to them anywhere in this class.
        /// </summary>
        public const int OM_STR_CYGNUS_USERID = 11;
        public const int OM_STR_CYGNUS_PASSWORD = 9;
        public const int OM_STR_TRUNKNO = 4;
        /// <summary>
        /// The extension field is 9 bytes wide. This width is also the stride used to step through
        /// the extension lists returned by the library.
        /// </summary>
        public const int OM_STR_EXTNO = 9;
        /// <summary>
        /// Widths of the two name fields in ExtNameItem, read by AllExtNameProc. SetExtensionName
        /// sends its name as a string and shortens it to 6 characters itself, not to this width.
        /// </summary>
        public const int OM_STR_EXTNAME = 49;
        public const int OM_STR_EXTMBNAME = 49;
        public const int OM_STR_IPADDR = 64;
        public const int OM_STR_PORTNO = 64;
        public const int OM_STR_ABRV_DIALDATA = 37;
        public const int OM_STR_ABRV_DIALNAME = 13;
        public const int OM_STR_ABRV_DISTNO = 37;
        public const int OM_STR_TELBOOK_DIALDATA = 37;
        public const int OM_STR_TELBOOK_DIALNAME = 13;
        public const int OM_STR_TELBOOKNAME = 7;
        public const int OM_STR_TELBOOKGRPNAME = 13;

        /// <summary>
        /// Function identifiers for the library's operations, grouped in tens, with get and set
        /// pairs ending in 1 and 2. The Set callback receives a function id alongside its result
        /// code.
        /// </summary>
        public const int OM_REGISTCYGNUSDATA = 11;
        public const int OM_GETSERVICECODELIST = 21;
        public const int OM_GETTRUNKNODEVCAPS = 31;
        public const int OM_GETEXTNODEVCAPS = 41;
        public const int OM_GETVIRTUALEXTNODEVCAPS = 51;
        public const int OM_GETEXTENSIONNAME = 61;
        /// <summary>
        /// OnSetResult receives whatever function id the library passes. No code in this class
        /// compares that id against these constants, so matching an id to a request is left to the
        /// handler.
        /// </summary>
        public const int OM_SETEXTENSIONNAME = 62;
        public const int OM_GETPROGRAMMABLEFUNCTIONKEY = 71;
        public const int OM_SETPROGRAMMABLEFUNCTIONKEY = 72;
        public const int OM_GETTEXTMESSAGESSETUP = 81;
        public const int OM_SETTEXTMESSAGESSETUP = 82;
        public const int OM_GETDSSKEYASSIGNMENT = 91;
        public const int OM_SETDSSKEYASSIGNMENT = 92;
        public const int OM_GETACDAGENTEXTFORACDGRP = 101;
        public const int OM_SETACDAGENTEXTFORACDGRP = 102;
        public const int OM_GETINCOMINGGRPFORACDGRP = 111;
        public const int OM_SETINCOMINGGRPFORACDGRP = 112;
        public const int OM_GETPERSONALGREETINGMESSAGE = 121;
        public const int OM_SETPERSONALGREETINGMESSAGE = 122;
        public const int OM_GETNIGHTMODESWITCHING = 131;
        public const int OM_SETNIGHTMODESWITCHING = 132;
        public const int OM_GETCALLFORWARD = 141;
        public const int OM_SETCALLFORWARD = 142;
        public const int OM_GETFOLLOWME = 151;
        public const int OM_SETFOLLOWME = 152;
        public const int OM_GETDONOTDISTURB = 161;
        public const int OM_SETDONOTDISTURB = 162;
        public const int OM_GETMYTEXTMESSAGES = 171;
        public const int OM_SETMYTEXTMESSAGES = 172;
        /// <summary>
        /// Display language has a set id only. This class has no matching get wrapper, import or
        /// callback for it.
        /// </summary>
        public const int OM_SETDISPLAYLANGUAGE = 192;
        #endregion

        /// <summary>
        /// Passed to Register as the uint destination value.
        /// </summary>
        public enum OMDestination
        {
            /// <summary>
            /// Register takes a uint, so callers cast a member before passing it. For example,
            /// (uint)OMDestination.General passes 3.
            /// </summary>
            Japan = 1,
            NorthAmerica=2,
            General=3,
            IPK2=4
        }

        /// <summary>
        /// The values match the 1 and 0 that SetFollowMe sends for its enable flag. SetFollowMe
        /// takes a bool, though, and builds that number itself without using this enum.
        /// </summary>
        public enum OMState
        {
            Off = 0,
            On = 1
        }

        #region Structures

        /// <summary>
        /// Pack = 1 in these structures means no padding between fields. Marshal.SizeOf therefore
        /// gives the exact sum of the field widths. For example, ExtNameItem is 9 + 49 + 49 = 107
        /// bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential,Pack=1,CharSet=CharSet.Ansi)]
        public struct ExtString
        {
            /// <summary>
            /// A single 9-byte extension number in an inline array.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_EXTNO)]
            public byte[] Data;
        };
        /// <summary>
        /// Layout of one entry in the list delivered to AllExtNameProc. Fields are read in
        /// declaration order, so reordering them would shift every decoded name and number.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Ansi)]
        public struct ExtNameItem
        {
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_EXTNO)]
            public byte[] ExtNo;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_EXTNAME)]
            public byte[] Name;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_EXTMBNAME)]
            public byte[] NameFullChar;
        }
        /// <summary>
        /// Packed size is 4 + 4 + 25 + 128 = 161 bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Ansi)]
        public struct FunctionItem
        {
            /// <summary>
            /// Four-byte unsigned value at offset 0. The text fields follow at offsets 4 (function
            /// number), 8 (expansion data) and 33 (function name), and the name runs to byte 160.
            /// </summary>
            public uint ButtonNo;
           [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_FUNCNO)]
            public byte[] FunctionNo;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_FUNCEXDATA)]
            public byte[] ExpansionData;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_FUNCNAME)]
            public byte[] FunctionName;
        }
        /// <summary>
        /// Packed size is 4 + 97 = 101 bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Ansi)]
        public struct TxtMsgItem
        {
            /// <summary>
            /// The message number sits at offset 0, and the text field occupies bytes 4 through 100
            /// with no padding between them.
            /// </summary>
            public uint TxtNo;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_TXTDATA)]
            public byte[] TxtData;
        }
        /// <summary>
        /// Same field widths as FunctionItem, so the packed size is also 161 bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Ansi)]
        public struct DSSKeyItem
        {
            /// <summary>
            /// Same offset as FunctionItem.ButtonNo. SetDssKeys fills it from ButtonDef.ButtonNo,
            /// and DssKeyProc copies it back into ButtonNo, so callers use one definition type for
            /// both kinds of key.
            /// </summary>
            public uint KeyNo;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_FUNCNO)]
            public byte[] FunctionNo;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_FUNCEXDATA)]
            public byte[] ExpansionData;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_FUNCNAME)]
            public byte[] FunctionName;
        }
        /// <summary>
        /// The flags array holds OM_MAX_ACDGRPNO / 4 = 16 uints, or 64 bytes. With the 9-byte
        /// extension number and Pack = 1, each item is 73 bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Ansi)]
        public struct ExtACDOprModeItem
        {
            /// <summary>
            /// Occupies bytes 0 through 8. Because of Pack = 1, the flags array begins at the
            /// unaligned offset 9 and fills bytes 9 through 72.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_EXTNO)]
            public byte[] ExtNo;
            /// <summary>
            /// The flags are passed to callers exactly as received. The bit meaning inside each
            /// uint is left to the consumer.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_MAX_ACDGRPNO / 4)]
            public uint[] flags;
        }
        /// <summary>
        /// Two uints, 8 bytes per item. Pack = 4 adds no padding here.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack=4, CharSet = CharSet.Ansi)]
        public struct ACDOprModeItem
        {
            /// <summary>
            /// Mode comes first and ACDGroupNo second. The setter and the callback copy these
            /// values by name, so the field order here is the only thing deciding the order the
            /// library sees.
            /// </summary>
            public uint Mode;
            public uint ACDGroupNo;
        }
        /// <summary>
        /// Default packing. Four uints give 16 bytes with no padding.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
        public struct IncACDOprModeItem
        {
            /// <summary>
            /// Offsets are 0, 4, 8 and 12. SetIncomingRingAssignments and AcdIncomingForGrpProc
            /// copy all four fields by name, in both directions.
            /// </summary>
            public uint Mode;
            public uint ACDGroupNo;
            public uint NightAnnouncement;
            public uint PriorityData;
        }
        /// <summary>
        /// Two uints, 8 bytes per item.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
        public struct OprModeGroupItem
        {
            /// <summary>
            /// SetNightModeSwitching fills OprMode from OpModeDef.Mode and OprGrpNo from
            /// OpModeDef.GroupNo, and NightModeProc maps them back the same way.
            /// </summary>
            public uint OprMode;
            public uint OprGrpNo;
        }
        /// <summary>
        /// Packed size is 9 + 4 = 13 bytes. Because of Pack = 1, TransContents starts at offset 9
        /// with no alignment padding.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack=1,CharSet = CharSet.Ansi)]
        public struct ForwardItem
        {
            /// <summary>
            /// Holds the forwarding target as zero-padded UTF-8 text. SetCallForward clears all 9
            /// bytes before copying each number in.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_EXTNO)]
            public byte[] TransNo;
            /// <summary>
            /// Filled from ForwardDef.Condition when sending, and copied back into Condition by
            /// ForwardProc.
            /// </summary>
            public uint TransContents;
        }
        /// <summary>
        /// Packed size is 9 + 9 = 18 bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Ansi)]
        public struct ServiceCodeListItem
        {
            /// <summary>
            /// ProgNo fills bytes 0 through 8 and ServiceCode bytes 9 through 17. Both are decoded
            /// with GetString, so trailing zero padding is dropped.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_PROGNO)]
            public byte[] ProgNo;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = OM_STR_SERVICECODE)]
            public byte[] ServiceCode;
        }
        #endregion
        #region Dll Imports
        /// <summary>
        /// Registration passes the Set callback. Its outcome therefore arrives through OnSetResult,
        /// like any other set operation.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint="OM_RegistCygnusData")]
        public static extern int OM_RegistCygnusData
        (SetCallback cbFunc, String IPaddress, String PortNo, bool IPv6flag, uint Destination, String UserID, String Password);

        /// <summary>
        /// Neither these imports nor the callback delegates declare a calling convention, so both
        /// sides use the platform default. The library name is unqualified, so the runtime finds it
        /// by its normal search rules.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint="OM_GetServiceCodeList")]
        public static extern int OM_GetServiceCodeList(SvcCodeCallback cbFunc);

        /// <summary>
        /// Takes only a callback. The trunk numbers arrive later in TrunksProc as a count of
        /// consecutive 4-byte ints.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint = "OM_GetTrunkNoDevCaps")]
        public static extern int OM_GetTrunkNoDevCaps(TrunkCallback cbFunc);

        /// <summary>
        /// The extension list arrives in ExtensionsProc as consecutive 9-byte text slots.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint = "OM_GetExtNoDevCaps")]
        public static extern int OM_GetExtNoDevCaps(ExtensionCallback cbFunc);

        [DllImport("CygnusOM", EntryPoint = "OM_GetVirtualExtNoDevCaps")]
        public static extern int OM_GetVirtualExtNoDevCaps(VirtualExtCallback cbFunc);

        /// <summary>
        /// The string parameters marked LPStr are marshalled as ANSI, null-terminated strings.
        /// SizeConst has no effect on LPStr, so the length is not limited here.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint = "OM_SetDisplayLanguage")]
        public static extern int OM_SetDisplayLanguage
        (SetCallback cbFunc, [MarshalAs(UnmanagedType.LPStr,SizeConst=9)]String ExtNo, uint LanguageType);

        /// <summary>
        /// No request argument is sent. The names arrive in AllExtNameProc as an array of 107-byte
        /// ExtNameItem entries.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint = "OM_GetAllExtensionName")]
        public static extern int OM_GetAllExtensionName(AllExtNameCallback cbFunc);

        /// <summary>
        /// The single result arrives in ExtNameProc as three strings, which the runtime converts
        /// from native text into managed strings.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint = "OM_GetExtensionName")]
        public static extern int OM_GetExtensionName(ExtNameCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)]String ExtNo);

        [DllImport("CygnusOM", EntryPoint = "OM_SetExtensionName")]
        public static extern int OM_SetExtensionName
        (SetCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)]String ExtNo,[MarshalAs(UnmanagedType.LPStr, SizeConst = 49)] String Name, [MarshalAs(UnmanagedType.LPStr, SizeConst = 49)] String NameFullChar);

        [DllImport("CygnusOM", EntryPoint = "OM_GetProgrammableFunctionKey")]
        public static extern int OM_GetProgrammableFunctionKey(ProgKeyCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)] String ExtNo);

        /// <summary>
        /// aryFunctionItem must point to ItemNum FunctionItem entries laid end to end at 161 bytes
        /// each, which is the block SetProgrammableKeys builds.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint = "OM_SetProgrammableFunctionKey")]
        public static extern int OM_SetProgrammableFunctionKey
        (SetCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)]String ExtNo, IntPtr aryFunctionItem, uint ItemNum);

        [DllImport("CygnusOM", EntryPoint = "OM_GetTextMessagesSetup")]
        public static extern int OM_GetTextMessagesSetup(TextMsgCallback cbFunc);
  
        /// <summary>
        /// aryTxtMsgItem must point to ItemNum TxtMsgItem entries of 101 bytes each, laid end to
        /// end.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint = "OM_SetTextMessagesSetup")]
        public static extern int OM_SetTextMessagesSetup(SetCallback cbFunc, IntPtr aryTxtMsgItem, uint ItemNum);

        [DllImport("CygnusOM", EntryPoint = "OM_GetDSSKeyAssignment")]
        public static extern int OM_GetDSSKeyAssignment(DssKeyCallback cbFunc, uint DSSConsoleNo);
  
        /// <summary>
        /// DSSConsoleNo is unsigned. The public wrappers convert from int with Convert.ToUInt32,
        /// which throws for negative values before this import is reached.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint = "OM_SetDSSKeyAssignment")]
        public static extern int OM_SetDSSKeyAssignment(SetCallback cbFunc, uint DSSConsoleNo, IntPtr aryDSSKeyItem, uint ItemNum);
  
        [DllImport("CygnusOM", EntryPoint = "OM_GetAllACDAgentExtForACDGrp")]
        public static extern int OM_GetAllACDAgentExtForACDGrp(AllAcdAgentForGrpCallback cbFunc);

        [DllImport("CygnusOM", EntryPoint = "OM_GetACDAgentExtForACDGrp")]
        public static extern int OM_GetACDAgentExtForACDGrp(AcdAgentForGrpCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)] String ExtNo);

        [DllImport("CygnusOM", EntryPoint = "OM_SetACDAgentExtForACDGrp")]
        public static extern int OM_SetACDAgentExtForACDGrp(SetCallback cbFunc, [MarshalAs(UnmanagedType.LPStr, SizeConst = 9)]String ExtNo, IntPtr aryMyACDOperationModeItem, uint ItemNum);

        /// <summary>
        /// The ring group number sent here comes back as the ringGrp argument of
        /// AcdIncomingForGrpProc.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint = "OM_GetIncomingGrpForACDGrp")]
        public static extern int OM_GetIncomingGrpForACDGrp(AcdIncomingForGrpCallback cbFunc, uint IncomingRingGroupNo);

        [DllImport("CygnusOM", EntryPoint = "OM_SetIncomingGrpForACDGrp")]
        public static extern int OM_SetIncomingGrpForACDGrp
        (SetCallback cbFunc, uint IncomingRingGroupNo, IntPtr aryACDOperationModeItem, uint ItemNum);

        [DllImport("CygnusOM", EntryPoint = "OM_GetPersonalGreetingMessage")]
        public static extern int OM_GetPersonalGreetingMessage
        (PersonalGreetCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)] String ExtNo);

        [DllImport("CygnusOM", EntryPoint = "OM_SetPersonalGreetingMessage")]
        public static extern int OM_SetPersonalGreetingMessage
        (SetCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)] String ExtNo, uint Msg);

        [DllImport("CygnusOM", EntryPoint = "OM_GetNightModeSwitching")]
        public static extern int OM_GetNightModeSwitching(NightModeCallback cbFunc);

        [DllImport("CygnusOM", EntryPoint = "OM_SetNightModeSwitching")]
        public static extern int OM_SetNightModeSwitching(SetCallback cbFunc, IntPtr aryOperationModeGroupItem, uint ItemNum);

        [DllImport("CygnusOM", EntryPoint = "OM_GetCallForward")]
        public static extern int OM_GetCallForward(ForwardCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)] String ExtNo);

        /// <summary>
        /// aryForwardItem must point to ItemNum ForwardItem entries of 13 bytes each.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint = "OM_SetCallForward")]
        public static extern int OM_SetCallForward
        (SetCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)] String ExtNo, IntPtr aryForwardItem, uint ItemNum);

        [DllImport("CygnusOM", EntryPoint = "OM_GetFollowMe")]
        public static extern int OM_GetFollowMe
        (FollowMeCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)] String ExtNo);

        /// <summary>
        /// aryFollowMeNo is not a structure array. It points to ItemNum 9-byte text slots laid end
        /// to end, and OnOff carries 1 or 0.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint = "OM_SetFollowMe", CharSet=CharSet.Ansi)]
        public static extern int OM_SetFollowMe
        (SetCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)] String ExtNo, uint OnOff, IntPtr aryFollowMeNo, uint ItemNum);

        [DllImport("CygnusOM", EntryPoint = "OM_GetDoNotDisturb")]
        public static extern int OM_GetDoNotDisturb
        (DndCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)] String ExtNo);

        [DllImport("CygnusOM", EntryPoint = "OM_SetDoNotDisturb")]
        public static extern int OM_SetDoNotDisturb(SetCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)] String ExtNo, uint DisturbMode);

        [DllImport("CygnusOM", EntryPoint = "OM_GetMyTextMessages", CharSet=CharSet.Ansi)]
        public static extern int OM_GetMyTextMessages
        (MyTextMsgCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)] String ExtNo);

        /// <summary>
        /// AddData is passed exactly as the caller supplies it. Nothing in SetMyTextMessage checks
        /// its length.
        /// </summary>
        [DllImport("CygnusOM", EntryPoint = "OM_SetMyTextMessages")]
        public static extern int OM_SetMyTextMessages
        (SetCallback cbFunc,[MarshalAs(UnmanagedType.LPStr, SizeConst = 9)] String ExtNo, uint MsgNo,[MarshalAs(UnmanagedType.LPStr, SizeConst = 81)] String AddData);
        #endregion
        #region Data
        /// <summary>
        /// Each event is raised from inside a native callback. Handlers therefore run on whatever
        /// thread the library uses to call back.
        /// </summary>
        public event SvcCodeEvent         OnServiceCodeResult;
        public event TrunkEvent           OnTrunkResult;
        public event ExtensionEvent       OnExtensionResult;
        public event VirtualExtEvent      OnVirtualExtResult;
        public event AllExtNameEvent      OnAllExtensionNameResult;
        public event ExtNameEvent         OnExtensionNameResult;
        public event ProgKeyEvent         OnProgramKeyResult;
        public event TextMsgEvent         OnTextMsgResult;
        public event DssKeyEvent          OnDssKeyResult;
        /// <summary>
        /// A single event serves every set operation and registration. If several sets are
        /// outstanding at once, the function id is the only value that separates their results.
        /// </summary>
        public event SetResultEvent       OnSetResult;
        public event AllAcdAgentForGrpEvent     OnAllAgentGroupResult;
        public event AcdAgentForGrpEvent        OnAgentGroupResult;
        public event AcdIncomingForGrpEvent     OnIncomingRingGrpResult;
        public event PersonalGreetEvent   OnPersonalGreetingResult;
        public event NightModeEvent       OnNightModeResult;
        public event ForwardEvent         OnForwardResult;
        public event FollowMeEvent        OnFollowMeResult;
        public event DndEvent             OnDndResult;
        public event MyTextMsgEvent       OnMyTextMsgResult;

        /// <summary>
        /// The native side keeps these delegates as function pointers. Each one is stored in a
        /// field so the garbage collector does not reclaim it while the library may still call it.
        /// This holds only as long as the OMLib instance stays reachable.
        /// </summary>
        public delegate void SetCallback(int ResultCode, int FunctionId);
        /// <summary>
        /// Bound to SetResultProc and passed with every set request and with Register.
        /// </summary>
        private SetCallback mySetCallback;
        public delegate void SvcCodeCallback(int ResultCode, IntPtr codes, uint count);
        private SvcCodeCallback mySvcCodeCallback;
        public delegate void TrunkCallback(int ResultCode, IntPtr trunks, uint count);
        private TrunkCallback myTrunkCallback;
        public delegate void ExtensionCallback(int ResultCode, IntPtr extNo, uint count);
        private ExtensionCallback myExtCallback;
        public delegate void VirtualExtCallback(int ResultCode, IntPtr extNo, uint count);
        private VirtualExtCallback myVirtualCallback;
        public delegate void AllExtNameCallback(int ResultCode, IntPtr items, uint count);
        private AllExtNameCallback myAllExtNameCallback;
        /// <summary>
        /// The native side passes three text values. The runtime turns them into managed strings
        /// before ExtNameProc runs, so the handler never sees the native pointers.
        /// </summary>
        public delegate void ExtNameCallback(int ResultCode, String extNo,String name,String nameWide);
        private ExtNameCallback myExtNameCallback;
        public delegate void ProgKeyCallback(int ResultCode, String extNo, IntPtr keys, uint count);
        private ProgKeyCallback myProgKeyCallback;
        public delegate void TextMsgCallback(int ResultCode, IntPtr items, uint count);
        private TextMsgCallback myGetTextCallback;
        public delegate void DssKeyCallback(int ResultCode, uint dssNo, IntPtr items, uint count);
        private DssKeyCallback myDssCallback;
        public delegate void AllAcdAgentForGrpCallback(int ResultCode, IntPtr items, uint count);
        private AllAcdAgentForGrpCallback myAllAcdGroupCallback;
        public delegate void AcdAgentForGrpCallback(int ResultCode, String ext, IntPtr items, uint count);
        private AcdAgentForGrpCallback myAcdGroupCallback;
        public delegate void AcdIncomingForGrpCallback(int ResultCode, uint ringGrp, IntPtr items, uint count);
        private AcdIncomingForGrpCallback myAcdIncomingCallback;
        /// <summary>
        /// msgNo arrives as a signed int, although SetMyTextMessage sends the message number as a
        /// uint.
        /// </summary>
        public delegate void MyTextMsgCallback(int ResultCode, String ext, int msgNo, String addData);
        private MyTextMsgCallback myGetMyTextCallback;
        public delegate void DndCallback(int ResultCode, String ext, int mode);
        private DndCallback myDndCallback;
        public delegate void FollowMeCallback(int ResultCode, String ext, IntPtr numbers, uint count);
        private FollowMeCallback myFollowMeCallback;
        public delegate void ForwardCallback(int ResultCode, String ext, IntPtr fwdItems, uint count);
        private ForwardCallback myFwdCallback;
        public delegate void NightModeCallback(int ResultCode, IntPtr modes, uint count);
        private NightModeCallback myNightCallback;
        public delegate void PersonalGreetCallback(int ResultCode, String ext, int msg);
        private PersonalGreetCallback myGreetCallback;

        /// <summary>
        /// Creates every callback delegate once and reuses it for every call. Passing a temporary
        /// delegate instead could let it be collected before the library calls back.
        /// </summary>
        public OMLib()
        {
            // Each Proc method below is bound exactly once here. Adding a new request type means
            // adding a delegate type, a field, a binding in this constructor and a public event.
            mySetCallback = new SetCallback(SetResultProc);
            mySvcCodeCallback = new SvcCodeCallback(SvcCodesProc);
            myTrunkCallback = new TrunkCallback(TrunksProc);
            myExtCallback = new ExtensionCallback(ExtensionsProc);
            myVirtualCallback = new VirtualExtCallback(VirtualExtProc);
            myAllExtNameCallback = new AllExtNameCallback(AllExtNameProc);
            myExtNameCallback = new ExtNameCallback(ExtNameProc);
            myProgKeyCallback = new ProgKeyCallback(ProgKeyProc);
            myGetTextCallback = new TextMsgCallback(TextMsgProc);
            myDssCallback = new DssKeyCallback(DssKeyProc);
            myAllAcdGroupCallback = new AllAcdAgentForGrpCallback(AllAcdAgentForGrpProc);
            myAcdGroupCallback = new AcdAgentForGrpCallback(AcdAgentForGrpProc);
            myAcdIncomingCallback = new AcdIncomingForGrpCallback(AcdIncomingForGrpProc);
            myGetMyTextCallback = new MyTextMsgCallback(MyTextMsgProc);
            myDndCallback = new DndCallback(DndProc);
            myFollowMeCallback = new FollowMeCallback(FollowMeProc);
            myFwdCallback = new ForwardCallback(ForwardProc);
            myNightCallback = new NightModeCallback(NightModeProc);
            myGreetCallback = new PersonalGreetCallback(PersonalGreetProc);
        }
        #endregion
        #region Main Functions

        /// <summary>
        /// Only this method and GetServiceCodes catch exceptions from the native call. Both return
        /// 900 in that case. The other wrappers let exceptions such as DllNotFoundException reach
        /// the caller.
        /// </summary>
        public int Register(String IPAddress, String port, bool ipV6, uint dest, String user, String password)
        {
            try
            {
                // ipV6 is a bool, which P/Invoke marshals by default as a 4-byte BOOL, where
                // nonzero means true. The strings have no MarshalAs and use the default ANSI
                // marshalling of DllImport.
                return OM_RegistCygnusData(mySetCallback, IPAddress, port, ipV6, dest, user, password);
            }
            catch (Exception ex)
            {
                Log("Register Error: " + ex.Message);
            }
            // Reached only when the native call threw, because a normal return leaves the method
            // inside the try block.
            return (int)OMErrorCodes.ApiInside;
        }
        public int GetServiceCodes()
        {
            try
            {
                // Returns the immediate status only. The list itself arrives in SvcCodesProc and
                // is raised as OnServiceCodeResult.
                return OM_GetServiceCodeList(mySvcCodeCallback);
            }
            catch (Exception ex)
            {
                Log("GetServiceCodes Error: " + ex.Message);
            }
            return (int)OMErrorCodes.ApiInside;
        }
        public int GetTrunkDefinitions()
        {
            // The trunk list arrives later in TrunksProc and is raised as OnTrunkResult.
            return OM_GetTrunkNoDevCaps(myTrunkCallback);
        }
        public int GetExtensionDefinitions()
        {
            return OM_GetExtNoDevCaps(myExtCallback);
        }
        public int GetVirtualExtensions()
        {
            // Virtual extensions are decoded as UTF-8 in VirtualExtProc, unlike the ANSI decoding
            // of the plain extension list.
            return OM_GetVirtualExtNoDevCaps(myVirtualCallback);
        }
        public int GetAllExtensionName()
        {
            return OM_GetAllExtensionName(myAllExtNameCallback);
        }
        public int GetExtensionName(String ext)
        {
            // The extension text is sent unchanged. Nothing here checks it against the 9-byte
            // extension width.
            return OM_GetExtensionName(myExtNameCallback, ext);
        }
        /// <summary>
        /// Names longer than 6 characters are cut to their first 6 before sending. For example,
        /// "Reception" becomes "Recept". The full-character name is always sent empty. A null name
        /// throws inside the try block, is logged, and leaves 900 as the result.
        /// </summary>
        public int SetExtensionName(String extNo, String name)
        {
            // Preset so that the catch path still returns a code. It is overwritten only when the
            // native call actually returns.
            int rc = (int)OMErrorCodes.ApiInside;
            try
            {
                // Length counts UTF-16 code units, so the cut is by characters and not by bytes of
                // the marshalled ANSI string.
                if (name.Length > 6)
                {
                    name = name.Substring(0, 6);
                }
                rc = OM_SetExtensionName(mySetCallback, extNo, name, String.Empty);
            }
            catch (Exception ex)
            {
                Log("SetExtensionName Error: " + ex.Message);
            }
            return rc;

        }
        public int GetProgrammableKeys(String extNo)
        {
            return OM_GetProgrammableFunctionKey(myProgKeyCallback, extNo);
        }
        /// <summary>
        /// Packs the keys into one unmanaged block of 161 bytes per key, back to back, and passes
        /// the block with its count. The block is freed right after the call returns, so the
        /// library must copy the data before returning. An empty array allocates zero bytes and
        /// sends a count of 0.
        /// </summary>
        public int SetProgrammableKeys(String extNo, ButtonDef[] keys)
        {
            FunctionItem item = new FunctionItem();
            IntPtr data;
            IntPtr ptr;
            Byte[] nameData;
            Byte[] expData;
            Byte[] numData;

            // size is 161 here. Three keys therefore need 483 bytes, written at offsets 0, 161 and
            // 322.
            int size =Marshal.SizeOf(item);
            // A null keys array throws at keys.Length, before any memory is allocated. An
            // allocation failure throws before the try block, so the finally never runs for a
            // block that does not exist.
            ptr = Marshal.AllocHGlobal(size * keys.Length);
            data = ptr;
            uint count = Convert.ToUInt32(keys.Length);
            // The three byte buffers are allocated once and reused for every key. They are cleared
            // on each pass so a shorter value does not keep bytes from the previous key.
            item.ExpansionData = new Byte[OM_STR_FUNCEXDATA];
            item.FunctionName = new Byte[OM_STR_FUNCNAME];
            item.FunctionNo = new Byte[OM_STR_FUNCNO];
            int rc;
            try
            {
                for (int loop = 0; loop < keys.Length; loop++)
                {
                    // ButtonNo is written straight through. Only the three text fields need
                    // encoding and clearing.
                    item.ButtonNo = keys[loop].ButtonNo;
                    Array.Clear(item.FunctionName, 0, item.FunctionName.Length);
                    Array.Clear(item.ExpansionData, 0, item.ExpansionData.Length);
                    Array.Clear(item.FunctionNo, 0, item.FunctionNo.Length);
                    if (!String.IsNullOrEmpty(keys[loop].FunctionName))
                    {
                        // The UTF-8 bytes must fit the field width (128, 25 and 4 bytes). A longer
                        // value makes CopyTo throw ArgumentException, and that exception is not caught
                        // here. Null or empty strings leave the field all zero.
                        nameData = Encoding.UTF8.GetBytes(keys[loop].FunctionName);
                        nameData.CopyTo(item.FunctionName, 0);
                    }
                    // Same rule for the expansion data, which takes at most 25 UTF-8 bytes. If a
                    // copy throws, the finally still releases the block, and the library is never
                    // called.
                    if (!String.IsNullOrEmpty(keys[loop].ExpansionData))
                    {
                        expData = Encoding.UTF8.GetBytes(keys[loop].ExpansionData);
                        expData.CopyTo(item.ExpansionData, 0);
                    }
                    // A 4-character number such as "F123" fills all four bytes and leaves no
                    // terminating zero. GetString on the receive side handles that, because it
                    // trims only trailing zeros.
                    if (!String.IsNullOrEmpty(keys[loop].FunctionNo))
                    {
                        numData = Encoding.UTF8.GetBytes(keys[loop].FunctionNo);
                        numData.CopyTo(item.FunctionNo, 0);
                    }
                    // Copies the current field values, including the three inline arrays, into the
                    // block. The item is reused, so this copy is the only place each key's values
                    // persist.
                    Marshal.StructureToPtr(item, data, true);
                    // Steps the write pointer by one packed item.
                    data = new IntPtr(data.ToInt64() + size);
                }
                // Called only after every key has been written, so count always matches the number
                // of items in the block.
                rc = OM_SetProgrammableFunctionKey(mySetCallback, extNo, ptr, count);
            }
            finally
            {
                // Runs on both success and failure, so the block is released before the method
                // returns in every case.
                Marshal.FreeHGlobal(ptr);
            }
            return rc;
        }
        public int GetTextMessages()
        {
            return OM_GetTextMessagesSetup(myGetTextCallback);
        }
        /// <summary>
        /// Unlike the key setters, this method catches exceptions. If a message's UTF-8 text
        /// exceeds 97 bytes, or TxtData is null, the error is logged and 0 is returned without
        /// calling the library.
        /// </summary>
        public int SetTextMessages(TextMsgDef[] msgs)
        {
            int rc = 0;
            Byte[] textData;
            // Starts as IntPtr.Zero so the finally can run even if allocation never happened.
            // FreeHGlobal does nothing when given IntPtr.Zero.
            IntPtr ptr = IntPtr.Zero;
            try
            {
                TxtMsgItem item = new TxtMsgItem();
                IntPtr data;
                int size = Marshal.SizeOf(item);
                // The block holds 101 bytes per message, written back to back.
                ptr = Marshal.AllocHGlobal(size * msgs.Length);
                data = ptr;
                uint count = Convert.ToUInt32(msgs.Length);
                for (int loop = 0; loop < msgs.Length; loop++)
                {
                    item.TxtNo = msgs[loop].TxtNo;
                    // A new 97-byte array for each message, so no bytes from an earlier message
                    // carry over into this one.
                    item.TxtData = new byte[OM_STR_TXTDATA];
                    Array.Clear(item.TxtData, 0, item.TxtData.Length);
                    // A text of exactly 97 UTF-8 bytes fills the field with no trailing zero.
                    // TextMsgProc still decodes it fully, because GetString trims only padding.
                    textData = Encoding.UTF8.GetBytes(msgs[loop].TxtData);
                    textData.CopyTo(item.TxtData, 0);
                    Marshal.StructureToPtr(item, data, true);
                    data = new IntPtr(data.ToInt64() + size);
                }
                // Reached only if every message was packed. Any exception skips this call, and the
                // catch logs it.
                rc = OM_SetTextMessagesSetup(mySetCallback, ptr, count);
            }
            catch (Exception ex)
            {
                Log("SetTextMessages Error: " + ex.Message);
            }
            finally
            {
                Marshal.FreeHGlobal(ptr);
            }
            return rc;
        }
        public int GetDssKeys(int dssNo)
        {
            // Convert.ToUInt32 throws OverflowException for a negative dssNo, so such a value
            // never reaches the library.
            return OM_GetDSSKeyAssignment(myDssCallback, Convert.ToUInt32(dssNo));
        }
        /// <summary>
        /// Uses the same packing as SetProgrammableKeys, but with the DSS console number and KeyNo
        /// taken from ButtonDef.ButtonNo.
        /// </summary>
        public int SetDssKeys(int dssNo, ButtonDef[] keys)
        {
            DSSKeyItem item = new DSSKeyItem();
            IntPtr data;
            IntPtr ptr;
            Byte[] nameData;
            Byte[] expData;
            Byte[] numData;

            // Same 161-byte stride as SetProgrammableKeys, because DSSKeyItem has the same field
            // widths.
            int size = Marshal.SizeOf(item);
            ptr = Marshal.AllocHGlobal(size * keys.Length);
            data = ptr;
            uint count = Convert.ToUInt32(keys.Length);
            item.ExpansionData = new Byte[OM_STR_FUNCEXDATA];
            item.FunctionName = new Byte[OM_STR_FUNCNAME];
            item.FunctionNo = new Byte[OM_STR_FUNCNO];
            int rc;
            try
            {
                for (int loop = 0; loop < keys.Length; loop++)
                {
                    // The reused item's KeyNo is overwritten on each pass, and the three text
                    // arrays are cleared just below.
                    item.KeyNo = keys[loop].ButtonNo;
                    Array.Clear(item.FunctionName, 0, item.FunctionName.Length);
                    Array.Clear(item.ExpansionData, 0, item.ExpansionData.Length);
                    Array.Clear(item.FunctionNo, 0, item.FunctionNo.Length);
                    if (!String.IsNullOrEmpty(keys[loop].FunctionName))
                    {
                        nameData = Encoding.UTF8.GetBytes(keys[loop].FunctionName);
                        nameData.CopyTo(item.FunctionName, 0);
                    }
                    if (!String.IsNullOrEmpty(keys[loop].ExpansionData))
                    {
                        expData = Encoding.UTF8.GetBytes(keys[loop].ExpansionData);
                        expData.CopyTo(item.ExpansionData, 0);
                    }
                    if (!String.IsNullOrEmpty(keys[loop].FunctionNo))
                    {
                        numData = Encoding.UTF8.GetBytes(keys[loop].FunctionNo);
                        numData.CopyTo(item.FunctionNo, 0);
                    }
                    Marshal.StructureToPtr(item, data, true);
                    data = new IntPtr(data.ToInt64() + size);
                }
                // The console number is converted only after packing. A negative dssNo therefore
                // throws here, inside the try, and the finally still frees the block.
                rc = OM_SetDSSKeyAssignment(mySetCallback, Convert.ToUInt32(dssNo), ptr, count);
            }
            finally
            {
                Marshal.FreeHGlobal(ptr);
            }
            return rc;
        }
        public int GetAllAcdGroupAssignments()
        {
            return OM_GetAllACDAgentExtForACDGrp(myAllAcdGroupCallback);
        }
        public int GetAcdGroupAssignments(String ext)
        {
            // The extension number sent here comes back in AcdAgentForGrpProc and is forwarded
            // with the result.
            return OM_GetACDAgentExtForACDGrp(myAcdGroupCallback, ext);
        }
        /// <summary>
        /// Each item is 8 bytes: Mode followed by the ACD group number, matching the order of
        /// ACDOprModeItem's fields.
        /// </summary>
        public int SetAcdGroupAssignments(String ext, AcdModeDef[] modes)
        {
            ACDOprModeItem item = new ACDOprModeItem();
            IntPtr data;
            IntPtr ptr;

            // size is 8. Two modes occupy 16 bytes, at offsets 0 and 8.
            int size = Marshal.SizeOf(item);
            ptr = Marshal.AllocHGlobal(size * modes.Length);
            data = ptr;
            uint count = Convert.ToUInt32(modes.Length);
            for (int loop = 0; loop < modes.Length; loop++)
            {
                // Every field of the reused item is overwritten on each pass, so unlike the key
                // setters no clearing step is needed.
                item.ACDGroupNo = modes[loop].ACDGroupNo;
                item.Mode = modes[loop].Mode;
                Marshal.StructureToPtr(item, data, true);
                data = new IntPtr(data.ToInt64() + size);
            }
            int rc = OM_SetACDAgentExtForACDGrp(mySetCallback, ext, ptr, count);
            // The library must have read the block by the time the call returns, because it is
            // freed immediately afterwards.
            Marshal.FreeHGlobal(ptr);
            return rc;
        }
        public int GetIncomingRingAssignments(int ringGroup)
        {
            // A negative ring group makes Convert.ToUInt32 throw before the library is called.
            return OM_GetIncomingGrpForACDGrp(myAcdIncomingCallback, Convert.ToUInt32(ringGroup));
        }
        /// <summary>
        /// Each item is 16 bytes, in the order Mode, ACDGroupNo, NightAnnouncement, PriorityData.
        /// </summary>
        public int SetIncomingRingAssignments(int ringGroup, IncomingRingGroupDef[] modes)
        {
            IncACDOprModeItem item = new IncACDOprModeItem();
            IntPtr data;
            IntPtr ptr;

            // size is 16. Three groups take 48 bytes, at offsets 0, 16 and 32.
            int size = Marshal.SizeOf(item);
            ptr = Marshal.AllocHGlobal(size * modes.Length);
            data = ptr;
            uint count = Convert.ToUInt32(modes.Length);
            for (int loop = 0; loop < modes.Length; loop++)
            {
                item.ACDGroupNo = modes[loop].ACDGroupNo;
                item.Mode = modes[loop].Mode;
                item.NightAnnouncement = modes[loop].NightAnnouncement;
                item.PriorityData = modes[loop].PriorityData;
                Marshal.StructureToPtr(item, data, true);
                data = new IntPtr(data.ToInt64() + size);
            }
            // The ring group is converted here, after the block has been filled.
            int rc = OM_SetIncomingGrpForACDGrp(mySetCallback, Convert.ToUInt32(ringGroup), ptr, count);
            Marshal.FreeHGlobal(ptr);
            return rc;
        }
        public int GetPersonalGreetingMessage(String ext)
        {
            return OM_GetPersonalGreetingMessage(myGreetCallback, ext);
        }
        public int SetPersonalGreetingMessage(String ext, uint msgNo)
        {
            return OM_SetPersonalGreetingMessage(mySetCallback, ext, msgNo);
        }
        public int GetNightModeSwitching()
        {
            return OM_GetNightModeSwitching(myNightCallback);
        }
        public int SetNightModeSwitching(OpModeDef[] modes)
        {
            OprModeGroupItem item = new OprModeGroupItem();
            IntPtr data;
            IntPtr ptr;

            // size is 8, with OprMode at offset 0 and OprGrpNo at offset 4 of each item.
            int size = Marshal.SizeOf(item);
            ptr = Marshal.AllocHGlobal(size * modes.Length);
            data = ptr;
            uint count = Convert.ToUInt32(modes.Length);
            for (int loop = 0; loop < modes.Length; loop++)
            {
                item.OprMode = modes[loop].Mode;
                item.OprGrpNo = modes[loop].GroupNo;
                Marshal.StructureToPtr(item, data, true);
                data = new IntPtr(data.ToInt64() + size);
            }
            int rc = OM_SetNightModeSwitching(mySetCallback, ptr, count);
            Marshal.FreeHGlobal(ptr);
            return rc;
        }
        public int GetCallForward(String ext)
        {
            return OM_GetCallForward(myFwdCallback, ext);
        }
        /// <summary>
        /// Each forward entry is 13 bytes. The number's UTF-8 bytes must fit in 9 bytes, or CopyTo
        /// throws. A null Number throws from GetBytes.
        /// </summary>
        public int SetCallForward(String ext, ForwardDef[] modes)
        {
            ForwardItem item = new ForwardItem();
            IntPtr data;
            IntPtr ptr;

            // size is 13. Two forward entries take 26 bytes, and the second starts at offset 13.
            int size = Marshal.SizeOf(item);
            ptr = Marshal.AllocHGlobal(size * modes.Length);
            data = ptr;
            uint count = Convert.ToUInt32(modes.Length);
            // One 9-byte buffer is shared by every entry, so it is cleared on each pass before the
            // next number is copied in.
            item.TransNo = new Byte[OM_STR_EXTNO];
            Byte[] numData;
            int rc;
            try
            {
                for (int loop = 0; loop < modes.Length; loop++)
                {
                    item.TransContents = modes[loop].Condition;
                    Array.Clear(item.TransNo, 0, OM_STR_EXTNO);
                    // For example, a number of "2001" encodes to 4 bytes and leaves 5 zero bytes
                    // of padding in the slot.
                    numData = Encoding.UTF8.GetBytes(modes[loop].Number);
                    numData.CopyTo(item.TransNo, 0);
                    Marshal.StructureToPtr(item, data, true);
                    data = new IntPtr(data.ToInt64() + size);
                }
                rc = OM_SetCallForward(mySetCallback, ext, ptr, count);
            }
            finally
            {
                Marshal.FreeHGlobal(ptr);
            }
            return rc;
        }
        public int GetFollowMe(String ext)
        {
            return OM_GetFollowMe(myFollowMeCallback, ext);
        }
        /// <summary>
        /// The enable flag is sent as 1 for on and 0 for off. Each number is written into a slot
        /// of OM_STR_EXTNO (9) bytes, back to back.
        /// </summary>
        public int SetFollowMe(String ext,bool enable, String[] numbers)
        {
            IntPtr data;
            IntPtr ptr;

            // The slot width is used directly as the stride. For ExtString it equals
            // Marshal.SizeOf, which is also 9.
            int size = OM_STR_EXTNO;
            // Three numbers need 27 bytes, written at offsets 0, 9 and 18.
            ptr = Marshal.AllocHGlobal(size * numbers.Length);
            ExtString item = new ExtString();
            item.Data=new Byte[OM_STR_EXTNO];
            data = ptr;
            uint onOff = 0;
            if (enable) onOff = 1;
            uint count = Convert.ToUInt32(numbers.Length);
            Byte[] numData;
            int rc;
            try
            {
                for (int loop = 0; loop < numbers.Length; loop++)
                {
                    Array.Clear(item.Data, 0, item.Data.Length);
                    // A null entry in numbers throws here. The finally then frees the block, and
                    // the exception reaches the caller.
                    numData = Encoding.UTF8.GetBytes(numbers[loop]);
                    numData.CopyTo(item.Data, 0);
                    // Writes exactly the 9 bytes of the slot, because ExtString holds only the
                    // inline array.
                    Marshal.StructureToPtr(item, data, true);
                    data = new IntPtr(data.ToInt64() + size);
                }
                rc = OM_SetFollowMe(mySetCallback, ext, onOff,ptr, count);
            }
            finally
            {
                Marshal.FreeHGlobal(ptr);
            }
            return rc;
        }
        public int GetDoNotDisturb(String ext)
        {
            return OM_GetDoNotDisturb(myDndCallback, ext);
        }
        public int SetDoNotDisturb(String ext, uint dndMode)
        {
            // The mode value is passed through unchanged. DndProc later reports the mode the
            // library returns.
            return OM_SetDoNotDisturb(mySetCallback, ext, dndMode);
        }
        public int GetMyTextMessage(String ext)
        {
            return OM_GetMyTextMessages(myGetMyTextCallback, ext);
        }
        public int SetMyTextMessage(String ext, uint msgNo, String addData)
        {
            // The additional data is marshalled as an ANSI string. The result arrives in
            // MyTextMsgProc.
            return OM_SetMyTextMessages(mySetCallback, ext, msgNo, addData);
        }
        public int SetDisplayLanguage(String ext, uint LanguageType)
        {
            return OM_SetDisplayLanguage(mySetCallback, ext, LanguageType);
        }
        #endregion
        #region Events
        #region Helpers
        /// <summary>
        /// Converts a fixed-width, zero-padded field to a string. Only trailing zero bytes are
        /// dropped, so a zero byte in the middle is kept. An all-zero field gives String.Empty. For
        /// example, the bytes '2','0','1',0,0,0,0,0,0 become "201".
        /// </summary>
        string GetString(Byte[] data)
        {
            // Stays empty when every byte is zero, so callers never see a string made of null
            // characters.
            string rc = String.Empty;
            int length = data.Length;
            // The length > 0 test stops the scan at the start of an all-zero field, so data[-1] is
            // never read. A null array throws at data.Length, and each caller runs inside its
            // callback's try block, where that exception is logged.
            while (length>0 && data[length - 1] == 0)
            {
                length--;
            }
            if (length > 0)
            {
                rc = Encoding.UTF8.GetString(data, 0, length);
            }
            return rc;
        }
        #endregion
        /// <summary>
        /// Exceptions thrown by OnSetResult handlers are swallowed, so none propagate back into the
        /// native caller.
        /// </summary>
        private void SetResultProc(int rc, int funcId)
        {
            // Unlike the other callbacks, this one logs nothing, so a failing OnSetResult handler
            // goes unnoticed.
            try
            {
                if (OnSetResult != null)
                {
                    OnSetResult(rc, funcId);
                }
            }
            catch
            { }
        }

        /// <summary>
        /// Reads count packed 18-byte items starting at items. The pointer is moved by
        /// Marshal.SizeOf, which equals the packed size because of Pack = 1.
        /// </summary>
        private void SvcCodesProc(int rc, IntPtr items, uint count)
        {
            // If decoding throws partway through, the event is not raised at all, because the
            // raise sits inside the same try block as the loop.
            List<ServiceCodeDef> codes=new List<ServiceCodeDef>();
            try
            {
                if (rc == OM_OK)
                {
                    ServiceCodeListItem item = new ServiceCodeListItem();
                    IntPtr ptr = items;

                    int size = Marshal.SizeOf(item);
                    for (int loop = 0; loop<count; loop++)
                    {
                        // Copies 18 bytes into a new structure, with fresh ProgNo and ServiceCode
                        // arrays on each pass.
                        item = (ServiceCodeListItem)Marshal.PtrToStructure(ptr, typeof(ServiceCodeListItem));
                        ServiceCodeDef def = new ServiceCodeDef();
                        def.ProgNo = GetString(item.ProgNo);
                        def.ServiceCode = GetString(item.ServiceCode);
                        codes.Add(def);
                        // For a count of 3, entries are read at offsets 0, 18 and 36.
                        ptr = new IntPtr(ptr.ToInt64() + size);
                    }
                }
                else
                {
                    // The code is written in hexadecimal, so a result of 255 logs as ff.
                    Log("GetServiceCodes Result = " + Convert.ToString(rc, 16));
                }
                if (OnServiceCodeResult != null)
                {
                    // ToArray hands the handler its own array, separate from the list built here.
                    OnServiceCodeResult(rc, codes.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("SvcCode Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        /// <summary>
        /// Trunks arrive as consecutive 4-byte ints. The array is sized from count before the
        /// result code is checked, so a failed call with a nonzero count still delivers that many
        /// zeros.
        /// </summary>
        private void TrunksProc(int rc, IntPtr trunks, uint count)
        {
            int[] trnks = new int[count];
            trnks.Initialize();

            try
            {
                if (rc == OM_OK)
                {

                    IntPtr data = trunks;
                    for (int loop = 0; loop < count; loop++)
                    {
                        // Each trunk is read as a 4-byte int. For a count of 3 the reads are at
                        // offsets 0, 4 and 8.
                        trnks[loop] = Marshal.ReadInt32(data);
                        data = new IntPtr(data.ToInt64() + 4);
                    }
                }
                else
                {
                    Log("GetTrunkDefs Result = " + Convert.ToString(rc, 16));
                }
                if (OnTrunkResult != null)
                {
                    OnTrunkResult(rc, trnks);
                }
            }
            catch (Exception ex)
            {
                Log("Trunks Result Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        /// <summary>
        /// Extensions arrive as consecutive 9-byte, null-terminated ANSI slots. Each read stops at
        /// the first zero, and the next entry starts 9 bytes later. Empty slots are left out, so
        /// the event array can be shorter than count.
        /// </summary>
        private void ExtensionsProc(int rc, IntPtr extNo, uint count)
        {
            List<string> exts = new List<string>();
            try
            {
                if (rc == OM_OK)
                {
                    String ext = String.Empty;
                    IntPtr data = extNo;
                    for (int loop = 0; loop < count; loop++)
                    {
                        // Stops at the first zero byte in the slot. A slot holding "101" followed
                        // by zeros reads as "101", and a slot whose first byte is zero reads as
                        // empty and is skipped.
                        ext = Marshal.PtrToStringAnsi(data);
                        if (!String.IsNullOrEmpty(ext))
                        {
                            exts.Add(ext);
                        }
                        // The step is the fixed slot width, whatever the length of the string just
                        // read.
                        data = new IntPtr(data.ToInt64() + OM_STR_EXTNO);
                    }
                }
                else
                {
                    Log("GetExtensions Result = " + Convert.ToString(rc, 16));
                }
                if (OnExtensionResult != null)
                {
                    OnExtensionResult(rc, exts.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("GetExtensions Result Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        /// <summary>
        /// Same 9-byte stride as the extension list, but each slot is decoded as UTF-8 through
        /// GetString instead of ANSI.
        /// </summary>
        private void VirtualExtProc(int rc, IntPtr extNo, uint count)
        {
            List<string> exts = new List<string>();
            try
            {
                if (rc == OM_OK)
                {
                    String ext = String.Empty;
                    ExtString item = new ExtString();
                    IntPtr data = extNo;
                    for (int loop = 0; loop < count; loop++)
                    {
                        item = (ExtString)Marshal.PtrToStructure(data, typeof(ExtString));
                        // A zero byte in the middle of a slot would end the ANSI read in
                        // ExtensionsProc. Here it is kept, because GetString trims only trailing
                        // zeros.
                        ext = GetString(item.Data);
                        if (!String.IsNullOrEmpty(ext))
                        {
                            exts.Add(ext);
                        }
                        data = new IntPtr(data.ToInt64() + OM_STR_EXTNO);
                    }
                }
                else
                {
                    Log("GetVirtualExtensions Result = " + Convert.ToString(rc, 16));
                }
                if (OnVirtualExtResult != null)
                {
                    OnVirtualExtResult(rc, exts.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("GetVirtualExtensions Result Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        /// <summary>
        /// Each item is 107 bytes. All three text fields are decoded with GetString, so trailing
        /// zero padding is removed.
        /// </summary>
        private void AllExtNameProc(int rc, IntPtr items, uint count)
        {
            List<AllExtNamesDef> names = new List<AllExtNamesDef>();
            try
            {
                if (rc == OM_OK)
                {
                    AllExtNamesDef def;
                    ExtNameItem item = new ExtNameItem();
                    IntPtr data = items;
                    // size is 107. For a count of 3, entries are read at offsets 0, 107 and 214.
                    int size = Marshal.SizeOf(item);
                    for (int loop = 0; loop < count; loop++)
                    {
                        item = (ExtNameItem)Marshal.PtrToStructure(data, typeof(ExtNameItem));
                        def = new AllExtNamesDef();
                        def.ExtNo = GetString(item.ExtNo);
                        def.Name = GetString(item.Name);
                        def.NameFullChar = GetString(item.NameFullChar);
                        names.Add(def);
                        data = new IntPtr(data.ToInt64() + size);
                    }
                }
                else
                {
                    Log("GetAllExtName Result = " + Convert.ToString(rc, 16));
                }
                if (OnAllExtensionNameResult != null)
                {
                    OnAllExtensionNameResult(rc, names.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("GetExtName Result Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        /// <summary>
        /// The wide name from the library is not forwarded. Only the extension number and the name
        /// reach OnExtensionNameResult, and they are forwarded whatever the result code.
        /// </summary>
        private void ExtNameProc(int rc, String extNo, String extName, String nameWide)
        {
            // The result code is not checked here. Handlers must check rc themselves before
            // relying on the two strings.
            try
            {
                if (OnExtensionNameResult != null)
                {
                    OnExtensionNameResult(rc, extNo, extName);
                }
            }
            catch (Exception ex)
            {
                Log("GetExtName Result Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        private void ProgKeyProc(int rc, String ext, IntPtr items, uint count)
        {
            List<ButtonDef> keys = new List<ButtonDef>();
            try
            {
                if (rc == OM_OK)
                {
                    ButtonDef def;
                    FunctionItem item = new FunctionItem();
                    IntPtr data = items;
                    // The stride is the packed size of 161 bytes that SetProgrammableKeys writes.
                    int size = Marshal.SizeOf(item);
                    for (int loop = 0; loop< count; loop++)
                    {
                        item = (FunctionItem)Marshal.PtrToStructure(data, typeof(FunctionItem));
                        def = new ButtonDef();
                        def.ButtonNo = item.ButtonNo;
                        // FunctionName is decoded as UTF-8, which matches how SetProgrammableKeys
                        // encodes it, so non-ASCII names survive a round trip.
                        def.FunctionName = GetString(item.FunctionName);
                        def.FunctionNo = GetString(item.FunctionNo);
                        def.ExpansionData = GetString(item.ExpansionData);
                        keys.Add(def);
                        data = new IntPtr(data.ToInt64() + size);
                    }
                }
                else
                {
                    Log("GetProgKeys Result = " + Convert.ToString(rc, 16));
                }
                if (OnProgramKeyResult != null)
                {
                    // The extension argument is forwarded on failure as well, so handlers can tie
                    // an error to the extension they asked about.
                    OnProgramKeyResult(rc, ext, keys.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("GetProgKey Error: " + ex.Message);
                Log(ex.StackTrace);
            }

        }
        private void TextMsgProc(int rc, IntPtr items, uint count)
        {
            List<TextMsgDef> texts = new List<TextMsgDef>();
            try
            {
                if (rc == OM_OK)
                {
                    TextMsgDef def;
                    TxtMsgItem item = new TxtMsgItem();
                    IntPtr data = items;
                    // The stride is the packed size of 101 bytes that SetTextMessages writes.
                    int size = Marshal.SizeOf(item);
                    for (int loop = 0; loop < count; loop++)
                    {
                        item = (TxtMsgItem)Marshal.PtrToStructure(data, typeof(TxtMsgItem));
                        def = new TextMsgDef();
                        def.TxtNo = item.TxtNo;
                        // Text that filled all 97 bytes is returned whole, because only trailing
                        // zeros are trimmed.
                        def.TxtData = GetString(item.TxtData);
                        texts.Add(def);
                        data = new IntPtr(data.ToInt64() + size);
                    }
                }
                else
                {
                    Log("GetTextMessages Result = " + Convert.ToString(rc, 16));
                }
                if (OnTextMsgResult != null)
                {
                    OnTextMsgResult(rc, texts.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("GetTextMessasges Error: " + ex.Message);
                Log(ex.StackTrace);
            }

        }
        private void DssKeyProc(int rc, uint dssNo, IntPtr items, uint count)
        {
            List<ButtonDef> keys = new List<ButtonDef>();
            try
            {
                if (rc == OM_OK)
                {
                    ButtonDef def;
                    DSSKeyItem item = new DSSKeyItem();
                    IntPtr data = items;
                    // The stride here is the unrounded packed size of 161 bytes.
                    int size = Marshal.SizeOf(item);
                    for (int loop = 0; loop < count; loop++)
                    {
                        item = (DSSKeyItem)Marshal.PtrToStructure(data, typeof(DSSKeyItem));
                        def = new ButtonDef();
                        // KeyNo goes back into ButtonDef.ButtonNo, the same field SetDssKeys read
                        // it from.
                        def.ButtonNo = item.KeyNo;
                        def.FunctionName = GetString(item.FunctionName);
                        def.FunctionNo = GetString(item.FunctionNo);
                        def.ExpansionData = GetString(item.ExpansionData);
                        keys.Add(def);
                        data = new IntPtr(data.ToInt64() + size);
                    }
                }
                else
                {
                    Log("GetDssKeys Result = " + Convert.ToString(rc, 16));
                }
                if (OnDssKeyResult != null)
                {
                    // dssNo is the console number reported by the library in this callback, not a
                    // value kept from the request.
                    OnDssKeyResult(rc, dssNo, keys.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("GetDssKey Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        private void AllAcdAgentForGrpProc(int rc, IntPtr items, uint count)
        {
            List<AllAcdModeDef> agents = new List<AllAcdModeDef>();
            try
            {
                if (rc == OM_OK)
                {
                    AllAcdModeDef def;
                    ExtACDOprModeItem item = new ExtACDOprModeItem();
                    IntPtr data = items;
                    // size is 73. For a count of 2, entries are read at offsets 0 and 73.
                    int size = Marshal.SizeOf(item);
                    for (int loop = 0; loop < count; loop++)
                    {
                        item = (ExtACDOprModeItem)Marshal.PtrToStructure(data, typeof(ExtACDOprModeItem));
                        def = new AllAcdModeDef();
                        // The 9-byte extension field is trimmed of trailing zeros. The flags are
                        // decoded on the next line.
                        def.ExtNo = GetString(item.ExtNo);
                        // The flags array is handed over as read, without copying or decoding.
                        def.flags = item.flags;
                        agents.Add(def);
                        data = new IntPtr(data.ToInt64() + size);
                    }
                }
                else
                {
                    Log("AllAcdAgentsForGroup Result = " + Convert.ToString(rc, 16));
                }
                if (OnAllAgentGroupResult != null)
                {
                    OnAllAgentGroupResult(rc, agents.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("AllAcdAgentForGroup Error: " + ex.Message);
                Log(ex.StackTrace);
            }

        }
        /// <summary>
        /// The extension number is passed to the event on both success and failure.
        /// </summary>
        private void AcdAgentForGrpProc(int rc,String extNo, IntPtr items, uint count)
        {
            List<AcdModeDef> agents = new List<AcdModeDef>();
            try
            {
                if (rc == OM_OK)
                {
                    AcdModeDef def;
                    ACDOprModeItem item = new ACDOprModeItem();
                    IntPtr data = items;
                    // size is 8. Each item supplies Mode and then ACDGroupNo.
                    int size = Marshal.SizeOf(item);
                    for (int loop = 0; loop < count; loop++)
                    {
                        item = (ACDOprModeItem)Marshal.PtrToStructure(data, typeof(ACDOprModeItem));
                        def = new AcdModeDef();
                        def.ACDGroupNo = item.ACDGroupNo;
                        def.Mode = item.Mode;
                        agents.Add(def);
                        data = new IntPtr(data.ToInt64() + size);
                    }
                }
                else
                {
                    Log("AcdAgentsForGroup Result = " + Convert.ToString(rc, 16));
                }
                if (OnAgentGroupResult != null)
                {
                    OnAgentGroupResult(rc, extNo, agents.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("AcdAgentForGroup Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        /// <summary>
        /// The ring group number from the callback is forwarded so handlers can tell which group a
        /// result belongs to.
        /// </summary>
        private void AcdIncomingForGrpProc(int rc, uint ringGrp, IntPtr items, uint count)
        {
            List<IncomingRingGroupDef> rings = new List<IncomingRingGroupDef>();
            try
            {
                if (rc == OM_OK)
                {
                    IncomingRingGroupDef def;
                    IncACDOprModeItem item = new IncACDOprModeItem();
                    IntPtr data = items;
                    // size is 16. For a count of 3, entries are read at offsets 0, 16 and 32.
                    int size = Marshal.SizeOf(item);
                    for (int loop = 0; loop < count; loop++)
                    {
                        item = (IncACDOprModeItem)Marshal.PtrToStructure(data, typeof(IncACDOprModeItem));
                        def = new IncomingRingGroupDef();
                        def.ACDGroupNo = item.ACDGroupNo;
                        def.Mode = item.Mode;
                        def.NightAnnouncement = item.NightAnnouncement;
                        def.PriorityData = item.PriorityData;
                        rings.Add(def);
                        data = new IntPtr(data.ToInt64() + size);
                    }
                }
                else
                {
                    Log("AcdIncomingForGroup Result = " + Convert.ToString(rc, 16));
                }
                if (OnIncomingRingGrpResult != null)
                {
                    OnIncomingRingGrpResult(rc, ringGrp, rings.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("AcdIncomingForGroup Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        /// <summary>
        /// The extension is forwarded only on success. On failure the event carries String.Empty,
        /// together with whatever msg value the library supplied.
        /// </summary>
        private void PersonalGreetProc(int rc, String extNo, int msg)
        {
            // Stays empty unless the result code equals OM_OK.
            String ext=String.Empty;
            try
            {
                if (rc == OM_OK)
                {
                    ext = extNo;
                }
                else
                {
                    Log("Personal Greeting Result = " + Convert.ToString(rc, 16));
                }
                if (OnPersonalGreetingResult != null)
                {
                    OnPersonalGreetingResult(rc, ext, msg);
                }
            }
            catch (Exception ex)
            {
                Log("PersonalGreeting Result Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        private void NightModeProc(int rc, IntPtr modes, uint count)
        {
            List<OpModeDef> opModes = new List<OpModeDef>();
            try
            {
                if (rc == OM_OK)
                {
                    OpModeDef def;
                    OprModeGroupItem item = new OprModeGroupItem();
                    IntPtr data = modes;
                    // size is 8. For a count of 2, entries are read at offsets 0 and 8.
                    int size = Marshal.SizeOf(item);
                    for (int loop = 0; loop < count; loop++)
                    {
                        item = (OprModeGroupItem)Marshal.PtrToStructure(data, typeof(OprModeGroupItem));
                        def = new OpModeDef();
                        def.GroupNo = item.OprGrpNo;
                        def.Mode = item.OprMode;
                        opModes.Add(def);
                        data = new IntPtr(data.ToInt64() + size);
                    }
                }
                else
                {
                    Log("NightMode Result = " + Convert.ToString(rc, 16));
                }
                if (OnNightModeResult != null)
                {
                    OnNightModeResult(rc, opModes.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("NightMode Error: " + ex.Message);
                Log(ex.StackTrace);
            }

        }
        private void ForwardProc(int rc, String ext, IntPtr fwdItems, uint count)
        {
            List<ForwardDef> fwds = new List<ForwardDef>();
            try
            {
                if (rc == OM_OK)
                {
                    ForwardDef def;
                    ForwardItem item = new ForwardItem();
                    IntPtr data = fwdItems;
                    // size is 13. Because of Pack = 1, the condition of each entry is read from
                    // the unaligned offset 9 within it.
                    int size = Marshal.SizeOf(item);
                    for (int loop = 0; loop < count; loop++)
                    {
                        item = (ForwardItem)Marshal.PtrToStructure(data, typeof(ForwardItem));
                        def = new ForwardDef();
                        def.Condition = item.TransContents;
                        // Trailing zero padding is trimmed, so a number stored as "2001" with five
                        // zero bytes comes back as "2001".
                        def.Number = GetString(item.TransNo);
                        fwds.Add(def);
                        data = new IntPtr(data.ToInt64() + size);
                    }
                }
                else
                {
                    Log("Forward Result = " + Convert.ToString(rc, 16));
                }
                if (OnForwardResult != null)
                {
                    // The extension is forwarded whatever the result code, unlike
                    // PersonalGreetProc.
                    OnForwardResult(rc, ext, fwds.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("Forward Error: " + ex.Message);
                Log(ex.StackTrace);
            }

        }
        /// <summary>
        /// Each entry is read as ANSI text from a slot of OM_STR_EXTNO (9) bytes, as in the extension
        /// list. Every string read, including an empty one, is added to the result.
        /// </summary>
        private void FollowMeProc(int rc, String extNo, IntPtr numbers, uint count)
        {
            List<String> fms = new List<string>();
            try
            {
                if (rc == OM_OK)
                {
                    String num;
                    int size = OM_STR_EXTNO;
                    IntPtr data = numbers;
                    for (int loop = 0; loop < count; loop++)
                    {
                        // Reads up to the first zero in the slot. For a count of 2, the slots
                        // start at offsets 0 and 9.
                        num = Marshal.PtrToStringAnsi(data);
                        fms.Add(num);
                        data = new IntPtr(data.ToInt64() + size);
                    }
                }
                else
                {
                    Log("FollowMe Result = " + Convert.ToString(rc, 16));
                }
                if (OnFollowMeResult != null)
                {
                    // The extension number is passed on failure as well, along with an empty list.
                    OnFollowMeResult(rc, extNo, fms.ToArray());
                }
            }
            catch (Exception ex)
            {
                Log("FollowMe Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        /// <summary>
        /// The mode is forwarded unchanged even when the result code signals a failure.
        /// </summary>
        private void DndProc(int rc, String ext, int mode)
        {
            try
            {
                // The code is only logged here. The mode argument is still handed to handlers, who
                // must check rc before using it.
                if (rc != OM_OK)
                {
                    Log("Dnd Result = " + Convert.ToString(rc, 16));
                }
                if (OnDndResult != null)
                {
                    OnDndResult(rc, ext, mode);
                }
            }
            catch (Exception ex)
            {
                Log("Dnd Result Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        private void MyTextMsgProc(int rc, String extNo, int msgNo, String addData)
        {
            try
            {
                // As in DndProc, a failure is only logged. The message number and additional data
                // still reach the handler unchanged.
                if (rc != OM_OK)
                {
                    Log("MyTestMsg Result = " + Convert.ToString(rc, 16));
                }
                if (OnMyTextMsgResult != null)
                {
                    OnMyTextMsgResult(rc, extNo, msgNo, addData);
                }
            }
            catch (Exception ex)
            {
                Log("MyTextMsg Result Error: " + ex.Message);
                Log(ex.StackTrace);
            }
        }
        #endregion
        /// <summary>
        /// All diagnostics go to the console only.
        /// </summary>
        private void Log(string msg)
        {
            // Every diagnostic line in the class passes through here, so sending the output
            // somewhere else needs a change in this method only.
            Console.WriteLine(msg);
        }
    }
}
