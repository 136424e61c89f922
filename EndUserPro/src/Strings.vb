' Supplies user-visible text by key. Each key is looked up first through Localizer, and when
' Localizer has no resource for it, the built-in English text in a shared table is used instead.
' InitDefaults fills that table, and GetString calls it lazily the first time through the shared
' initialized flag. Initialize sets up Localizer before refilling the table. All state is shared,
' so the instance constructor only refills the same table, and setup failures are logged through
' Utils.Log rather than raised.
Imports System.Collections.Specialized
Imports Localization

Public Class Strings

    ''' <summary>
    ''' Each key's value equals its own name, so the same text serves as both the Localizer resource
    ''' name and the defaultStrings key; changing a value breaks both lookups.
    ''' </summary>
    Public Const ABOUT As String = "ABOUT"
    Public Const ALPHA As String = "ALPHA"
    Public Const API_ERROR As String = "API_ERROR"
    Public Const APPLICATION_NAME As String = "APPLICATION_NAME"
    Public Const AUTHORIZATION_ERROR As String = "AUTHORIZATION_ERROR"
    Public Const BETA As String = "BETA"
    Public Const BUTTON As String = "BUTTON"
    Public Const BUTTON_DENIED As String = "BUTTON_DENIED"
    Public Const BUTTON_NUMBER As String = "BUTTON_NUMBER"
    Public Const CALLBACK_ERROR As String = "CALLBACK_ERROR"
    Public Const CONNECTION_LIMIT_EXCEEDED As String = "CONNECTION_LIMIT_EXCEEDED"
    Public Const COPYRIGHT_NOTICE As String = "COPYRIGHT_NOTICE"
    Public Const CYGNUS_ERROR As String = "CYGNUS_ERROR"
    Public Const DAT_FILES As String = "DAT_FILES"
    Public Const DATA_NOT_FOUND As String = "DATA_NOT_FOUND"
    Public Const DOT_DAT As String = "DOT_DAT"
    Public Const EXPANSION_DATA_REQUIRED As String = "EXPANSION_DATA_REQUIRED"
    Public Const EXTENSION As String = "EXTENSION"
    ''' <summary>
    ''' The FN_ keys spell the names of Utils.FunctionEnum members exactly, because Utils.Initialize
    ''' builds lookup keys from those enum names and adds "_ABBR" for the short form. A key that
    ''' drifts from its enum name gets no default text.
    ''' </summary>
    Public Const FN_CALL_FORWARD_ALL As String = "FN_CALL_FORWARD_ALL"
    Public Const FN_CALL_FORWARD_BNA As String = "FN_CALL_FORWARD_BNA"
    Public Const FN_CALL_HISTORY As String = "FN_CALL_HISTORY"
    Public Const FN_DND As String = "FN_DND"
    Public Const FN_DSS As String = "FN_DSS"
    Public Const FN_HEADSET As String = "FN_HEADSET"
    Public Const FN_SPEED_DIAL As String = "FN_SPEED_DIAL"
    Public Const FN_UNASSIGNED As String = "FN_UNASSIGNED"
    Public Const FN_VOICEMAIL As String = "FN_VOICEMAIL"
    Public Const FN_CALL_FORWARD_ALL_ABBR As String = "FN_CALL_FORWARD_ALL_ABBR"
    Public Const FN_CALL_FORWARD_BNA_ABBR As String = "FN_CALL_FORWARD_BNA_ABBR"
    Public Const FN_CALL_HISTORY_ABBR As String = "FN_CALL_HISTORY_ABBR"
    Public Const FN_DND_ABBR As String = "FN_DND_ABBR"
    Public Const FN_DSS_ABBR As String = "FN_DSS_ABBR"
    Public Const FN_HEADSET_ABBR As String = "FN_HEADSET_ABBR"
    Public Const FN_SPEED_DIAL_ABBR As String = "FN_SPEED_DIAL_ABBR"
    Public Const FN_UNASSIGNED_ABBR As String = "FN_UNASSIGNED_ABBR"
    Public Const FN_VOICEMAIL_ABBR As String = "FN_VOICEMAIL_ABBR"
    Public Const FRMMAIN_MNUHLPCNTSCLICK_MSGBOX As String = "FRMMAIN_MNUHLPCNTSCLICK_MSGBOX"
    Public Const FRMSETUP_CHECKVALUES_MSGBOX1a As String = "FRMSETUP_CHECKVALUES_MSGBOX1a"
    Public Const FRMSETUP_CHECKVALUES_MSGBOX1b As String = "FRMSETUP_CHECKVALUES_MSGBOX1b"
    Public Const FRMSETUP_CHECKVALUES_MSGBOX2 As String = "FRMSETUP_CHECKVALUES_MSGBOX2"
    Public Const FRMSETUP_CHECKVALUES_MSGBOX3 As String = "FRMSETUP_CHECKVALUES_MSGBOX3"
    Public Const FRMSETUP_CHECKVALUES_MSGBOX4 As String = "FRMSETUP_CHECKVALUES_MSGBOX4"
    Public Const FRMSETUP_CHECKVALUES_MSGBOX5 As String = "FRMSETUP_CHECKVALUES_MSGBOX5"
    Public Const FUNCTION_CHANGED As String = "FUNCTION_CHANGED"
    Public Const FUNCTION_FAILED As String = "FUNCTION_FAILED"
    Public Const FUNCTION_GETEXTENSIONNAME As String = "FUNCTION_GETEXTENSIONNAME"
    Public Const FUNCTION_GETPROGRAMMABLEKEYS As String = "FUNCTION_GETPROGRAMMABLEKEYS"
    Public Const FUNCTION_REGISTER As String = "FUNCTION_REGISTER"
    Public Const FUNCTION_SETDISPLAYLANGUAGE As String = "FUNCTION_SETDISPLAYLANGUAGE"
    Public Const FUNCTION_SETEXTENSIONNAME As String = "FUNCTION_SETEXTENSIONNAME"
    Public Const FUNCTION_SETPROGRAMMABLEKEYS As String = "FUNCTION_SETPROGRAMMABLEKEYS"
    Public Const FUNCTION_UNKNOWN As String = "FUNCTION_UNKNOWN"
    Public Const INCORRECT_CYGNUS_VERSION As String = "INCORRECT_CYGNUS_VERSION"
    Public Const INCORRECT_DESTINATION As String = "INCORRECT_DESTINATION"
    Public Const INCORRECT_PROTOCOL_VERSION As String = "INCORRECT_PROTOCOL_VERSION"
    Public Const INVALID_PARAMETER As String = "INVALID_PARAMETER"
    ''' <summary>
    ''' The L_ keys match Utils.LanguageEnum member names, so LanguageEnum.ToString() can be passed
    ''' straight to GetString, as Phone does for English.
    ''' </summary>
    Public Const L_DANISH As String = "L_DANISH"
    Public Const L_DUTCH As String = "L_DUTCH"
    Public Const L_ENGLISH As String = "L_ENGLISH"
    Public Const L_FRENCH As String = "L_FRENCH"
    Public Const L_GERMAN As String = "L_GERMAN"
    Public Const L_ITALIAN As String = "L_ITALIAN"
    Public Const L_JAPANESE As String = "L_JAPANESE"
    Public Const L_LATIN_AMERICAN_SPANISH As String = "L_LATIN_AMERICAN_SPANISH"
    Public Const L_NORWEGIAN As String = "L_NORWEGIAN"
    Public Const L_POLISH As String = "L_POLISH"
    Public Const L_PORTUGUESE As String = "L_PORTUGUESE"
    Public Const L_ROMANIAN As String = "L_ROMANIAN"
    Public Const L_RUSSIAN As String = "L_RUSSIAN"
    Public Const L_SPANISH As String = "L_SPANISH"
    Public Const L_SWEDISH As String = "L_SWEDISH"
    Public Const L_TURKISH As String = "L_TURKISH"
    Public Const LANGUAGE As String = "LANGUAGE"
    Public Const LANGUAGE_CHANGED As String = "LANGUAGE_CHANGED"
    Public Const LOGIN_FAILURE As String = "LOGIN_FAILURE"
    Public Const NAME As String = "NAME"
    Public Const NAME_CHANGED As String = "NAME_CHANGED"
    Public Const OFFLINE As String = "OFFLINE"
    Public Const OM_TIMEOUT As String = "OM_TIMEOUT"
    Public Const ONLINE As String = "ONLINE"
    Public Const PARAMETER_OUT_OF_RANGE As String = "PARAMETER_OUT_OF_RANGE"
    Public Const PHONE_TYPE As String = "PHONE_TYPE"
    Public Const PREVIOUS_INSTANCE As String = "PREVIOUS_INSTANCE"
    Public Const SUITE_NAME As String = "SUITE_NAME"
    Public Const TEMPLATE_DIRECTORY As String = "TEMPLATE_DIRECTORY"
    Public Const TEMPLATE_TITLE As String = "TEMPLATE_TITLE"
    Public Const TIMEOUT As String = "TIMEOUT"
    Public Const UNKNOWN_ERROR As String = "UNKNOWN_ERROR"
    Public Const VERSION As String = "VERSION"
    Public Const WITH_ADD_ON_MODULE As String = "WITH_ADD_ON_MODULE"

    ''' <summary>
    ''' Shared fallback table from key to English text. A NameValueCollection returns Nothing for an
    ''' absent key, and GetString relies on its Try block to absorb that.
    ''' </summary>
    Private Shared defaultStrings As NameValueCollection = New NameValueCollection

    ''' <summary>
    ''' Every member is shared, so constructing an instance only rebuilds the shared table; an
    ''' exception is logged, not thrown.
    ''' </summary>
    Public Sub New()
        Try
            InitDefaults()
        Catch ex As Exception
            Log("Strings.New: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the localized text for key, or the default English text when Localizer has no
    ''' resource for it. For example, with no resource for FN_DND the result is "Do Not Disturb". A
    ''' key missing from both sources keeps whatever Localizer.GetString returned.
    ''' </summary>
    Public Shared Function GetString(ByVal key As String) As String
        Dim returnVal As String = key
        ' Lazy setup lets callers such as Phone's field initializer use GetString before anything
        ' has called Initialize.
        If Not initialized Then InitDefaults()
        returnVal = Localizer.GetString(key)
        ' The default table is consulted only when Localizer reports no resource, so a localized
        ' resource always wins over the built-in text.
        If Not Localizer.HasResource(key) Then
            Try
                ' For an absent key the indexer returns Nothing and .Length throws. The empty
                ' Catch swallows that, and an empty default is skipped by the length test; both
                ' cases leave the Localizer result in place.
                If defaultStrings(key).Length > 0 Then returnVal = defaultStrings(key)
            Catch ex As Exception

            End Try
        End If
        Return returnVal
    End Function

    ''' <summary>
    ''' Rebuilds the default table from scratch. New, GetString and Initialize each call it,
    ''' possibly more than once.
    ''' </summary>
    Public Shared Sub InitDefaults()
        Try
            ' Clearing first matters because NameValueCollection.Add on an existing key appends
            ' the value. Without it, a second fill would make defaultStrings("NAME") return "Name:
            ' {0},Name: {0}".
            defaultStrings.Clear()
            ' Numbered placeholders such as {0} are left for callers to fill; ABOUT takes one
            ' value and BUTTON takes three.
            defaultStrings.Add(ABOUT, "About {0}")
            ' ALPHA and BETA carry a space on each side, and OFFLINE and ONLINE a leading space,
            ' so they can be joined straight onto other text.
            defaultStrings.Add(ALPHA, " Alpha ")
            defaultStrings.Add(API_ERROR, "Unable to connect to the telephone system. Please check the settings and the network connections")
            defaultStrings.Add(APPLICATION_NAME, "End User Pro")
            defaultStrings.Add(AUTHORIZATION_ERROR, "Authorization error")
            defaultStrings.Add(BETA, " Beta ")
            defaultStrings.Add(BUTTON, "Button {0}: {1} {2}")
            defaultStrings.Add(BUTTON_DENIED, "This button cannot be programmed by End User Pro.")
            defaultStrings.Add(BUTTON_NUMBER, "Button {0}")
            defaultStrings.Add(CALLBACK_ERROR, "Callback failed to return")
            defaultStrings.Add(CONNECTION_LIMIT_EXCEEDED, "Connection limit exceeded")
            defaultStrings.Add(COPYRIGHT_NOTICE, "Copyright © 2008 TorvoTix Ltd. All rights reserved.")
            defaultStrings.Add(CYGNUS_ERROR, "Internal Cygnus error")
            ' DAT_FILES is in file-dialog filter form, a description and a pattern separated by
            ' '|'. DOT_DAT is the matching extension with its dot.
            defaultStrings.Add(DAT_FILES, "dat files (*.dat)|*.dat")
            defaultStrings.Add(DATA_NOT_FOUND, "Data not found")
            defaultStrings.Add(DOT_DAT, ".dat")
            defaultStrings.Add(EXPANSION_DATA_REQUIRED, "This function requires additional data.")
            defaultStrings.Add(EXTENSION, "Extension: {0}")
            defaultStrings.Add(FN_CALL_FORWARD_ALL, "Call Forwarding All")
            defaultStrings.Add(FN_CALL_FORWARD_BNA, "Call Forwarding Busy/No Answer")
            defaultStrings.Add(FN_CALL_HISTORY, "Call History")
            defaultStrings.Add(FN_DND, "Do Not Disturb")
            defaultStrings.Add(FN_DSS, "DSS/Phone Number")
            defaultStrings.Add(FN_HEADSET, "Headset")
            defaultStrings.Add(FN_SPEED_DIAL, "Speed Dial Number")
            defaultStrings.Add(FN_UNASSIGNED, "Unassigned")
            defaultStrings.Add(FN_VOICEMAIL, "Voice Mail")
            defaultStrings.Add(FN_CALL_FORWARD_ALL_ABBR, "CFA")
            defaultStrings.Add(FN_CALL_FORWARD_BNA_ABBR, "CFBNA")
            defaultStrings.Add(FN_CALL_HISTORY_ABBR, "History")
            defaultStrings.Add(FN_DND_ABBR, "DND")
            defaultStrings.Add(FN_DSS_ABBR, "DSS")
            defaultStrings.Add(FN_HEADSET_ABBR, "Headset")
            defaultStrings.Add(FN_SPEED_DIAL_ABBR, "Speed")
            defaultStrings.Add(FN_UNASSIGNED_ABBR, "Unassigned")
            defaultStrings.Add(FN_VOICEMAIL_ABBR, "VM")
            defaultStrings.Add(FRMMAIN_MNUHLPCNTSCLICK_MSGBOX, "No Help engine found.")
            defaultStrings.Add(FRMSETUP_CHECKVALUES_MSGBOX1a, "Enter the Network Name/IP Address. Do you wish to continue offline?")
            defaultStrings.Add(FRMSETUP_CHECKVALUES_MSGBOX1b, "Unable to resolve address.")
            defaultStrings.Add(FRMSETUP_CHECKVALUES_MSGBOX2, "Enter the O&M Port Number.")
            defaultStrings.Add(FRMSETUP_CHECKVALUES_MSGBOX3, "Enter the O&M User ID.")
            defaultStrings.Add(FRMSETUP_CHECKVALUES_MSGBOX4, "Enter the O&M User Password.")
            defaultStrings.Add(FRMSETUP_CHECKVALUES_MSGBOX5, "Ender the O&M User Extension.")
            defaultStrings.Add(FUNCTION_CHANGED, "Button has been changed.")
            defaultStrings.Add(FUNCTION_FAILED, "{0} returned {1}: {2}.")
            defaultStrings.Add(FUNCTION_GETEXTENSIONNAME, "GetExtensionName")
            defaultStrings.Add(FUNCTION_GETPROGRAMMABLEKEYS, "GetProgrammableKeys")
            defaultStrings.Add(FUNCTION_REGISTER, "Register")
            defaultStrings.Add(FUNCTION_SETDISPLAYLANGUAGE, "SetDisplayLanguage")
            defaultStrings.Add(FUNCTION_SETEXTENSIONNAME, "SetExtensionName")
            defaultStrings.Add(FUNCTION_SETPROGRAMMABLEKEYS, "SetProgrammableKeys")
            defaultStrings.Add(FUNCTION_UNKNOWN, "(unknown function)")
            defaultStrings.Add(INCORRECT_CYGNUS_VERSION, "Incorrect Cygnus version")
            defaultStrings.Add(INCORRECT_DESTINATION, "Incorrect destination")
            defaultStrings.Add(INCORRECT_PROTOCOL_VERSION, "Incorrect protocol version")
            defaultStrings.Add(INVALID_PARAMETER, "Invalid parameter")
            defaultStrings.Add(L_DANISH, "Danish")
            defaultStrings.Add(L_DUTCH, "Dutch")
            defaultStrings.Add(L_ENGLISH, "English")
            defaultStrings.Add(L_FRENCH, "French")
            defaultStrings.Add(L_GERMAN, "German")
            defaultStrings.Add(L_ITALIAN, "Italian")
            defaultStrings.Add(L_JAPANESE, "Japanese")
            defaultStrings.Add(L_LATIN_AMERICAN_SPANISH, "Latin American Spanish")
            defaultStrings.Add(L_NORWEGIAN, "Norwegian")
            defaultStrings.Add(L_POLISH, "Polish")
            defaultStrings.Add(L_PORTUGUESE, "Portuguese")
            defaultStrings.Add(L_ROMANIAN, "Romanian")
            defaultStrings.Add(L_RUSSIAN, "Russian")
            defaultStrings.Add(L_SPANISH, "Spanish")
            defaultStrings.Add(L_SWEDISH, "Swedish")
            defaultStrings.Add(L_TURKISH, "Turkish")
            defaultStrings.Add(LANGUAGE, "Language: {0}")
            defaultStrings.Add(LANGUAGE_CHANGED, "Language has been changed.")
            defaultStrings.Add(LOGIN_FAILURE, "Login failure")
            defaultStrings.Add(NAME, "Name: {0}")
            defaultStrings.Add(NAME_CHANGED, "Extension Name has been changed.")
            defaultStrings.Add(OFFLINE, " (Offline)")
            defaultStrings.Add(OM_TIMEOUT, "The operation failed to complete in a timely manner. State = {0}.")
            defaultStrings.Add(ONLINE, " (Online)")
            defaultStrings.Add(PARAMETER_OUT_OF_RANGE, "Parameter out of range")
            defaultStrings.Add(PHONE_TYPE, "{0} button phone {1}")
            defaultStrings.Add(PREVIOUS_INSTANCE, "{0} is already running.")
            defaultStrings.Add(SUITE_NAME, "Cygnus Application Suite")
            ' The leading backslash lets Utils append this value directly to its user directory
            ' path when it creates the template folder.
            defaultStrings.Add(TEMPLATE_DIRECTORY, "\Button Templates")
            defaultStrings.Add(TEMPLATE_TITLE, "Function Button Template for Extension {0}")
            defaultStrings.Add(TIMEOUT, "Timeout")
            defaultStrings.Add(UNKNOWN_ERROR, "Unknown error")
            ' The trailing space separates the label from whatever text is joined after it.
            defaultStrings.Add(VERSION, "Version: ")
            defaultStrings.Add(WITH_ADD_ON_MODULE, "with add on module")
            ' Set only after every entry was added, so a fill that throws on its first run leaves
            ' the flag False and the next GetString call tries again.
            initialized = True
        Catch ex As Exception
            Log("Strings.InitDefaults: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Points Localizer at the given resource file and directory, then refills the defaults. If
    ''' Localizer.Initialize throws, the refill is skipped and the error is only logged, which
    ''' leaves GetString to fill the table lazily if that has not yet happened.
    ''' </summary>
    Public Shared Sub Initialize(ByVal fileName As String, ByVal dirName As String)
        Try
            Localizer.Initialize(fileName, dirName)
            InitDefaults()
        Catch ex As Exception
            Log("Strings.Initialize: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Public shared flag that GetString reads and InitDefaults sets; nothing in this class sets it
    ''' back to False.
    ''' </summary>
    Public Shared initialized As Boolean = False


End Class
