' Holds the application's shared runtime state: connection settings, the current Phone, the
' button-function table and the logger. Initialize must run first. It localizes the function
' table, creates ThisPhone and the logger, creates the template folder, calls GetPreferences
' (which needs ThisPhone), and then looks for a program for the help file. SavePreferences writes
' the per-user settings back, and CanProgram checks a feature code against the table.
Imports Microsoft.Win32
Imports System.IO

Module Utils

    ''' <summary>
    ''' Column indices into ButtonFunctions: each row holds the name, the code and the abbreviation,
    ''' in that order.
    ''' </summary>
    Friend Const FUNCTION_NAME_IDX As Integer = 0
    Friend Const FUNCTION_CODE_IDX As Integer = 1
    Friend Const FUNCTION_ABBREVIATION_IDX As Integer = 2
    Friend Const DEFAULT_OM_DEST As OM_DEST = OM_DEST.OM_DEST_IPK2
    Public Const DEFAULT_PORT As String = "8010"
    Public Const DEFAULT_PHONE_TYPE As PhoneType = PhoneType.BSSD
    Public Const MAX_BUTTONS As Integer = 40
    Friend Const TIMEOUT As Integer = 100

    Friend culture As String = String.Empty
    Friend currentFile As String = String.Empty
    Friend currentPhone As PhoneType = PhoneType.BSSD
    Friend HelpEngine As String = String.Empty
    Friend IPAddress As String = String.Empty
    Private myLogger As AppLogger.Logger = Nothing
    Friend OM_Destination As OM_DEST = OM_DEST.OM_DEST_IPK2
    Friend Password As String = String.Empty
    Friend Port As String = String.Empty
    Friend RunningOffline As Boolean = False
    Friend ThisPhone As Phone = Nothing
    Friend userDir As String = String.Empty
    Friend UserID As String = String.Empty

    ''' <summary>
    ''' Returns True when featureCode equals the code column of any function row below MAX_FUNCTION.
    ''' For example, "03" matches the FN_DND row and gives True, while "99" matches nothing and
    ''' gives False. An exception is logged and also gives False.
    ''' </summary>
    Friend Function CanProgram(ByVal featureCode As String) As Boolean
        Dim thisAPIEnumNo As Integer
        Dim thisAPIEnumName As String

        Try

            thisAPIEnumNo = 0

            For Each thisAPIEnumName In System.Enum.GetNames(GetType(FunctionEnum))
                thisAPIEnumNo = Convert.ToInt32(System.Enum.Parse(GetType(FunctionEnum), thisAPIEnumName))
                ' MAX_FUNCTION only marks the end of the enum and has no row in ButtonFunctions,
                ' so it is skipped; reading row 9 would go out of range.
                If thisAPIEnumNo < FunctionEnum.MAX_FUNCTION Then
                    If ButtonFunctions(thisAPIEnumNo, FUNCTION_CODE_IDX) = featureCode Then Return True
                End If
            Next

        Catch ex As Exception
            Log("CanProgram: " & ex.Message)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Loads the connection settings from the registry into the module fields. The per-user key is
    ''' read last and uses the machine-wide installer IP address as its default, so a per-user
    ''' address overrides it. ThisPhone must already exist, and Initialize makes sure it does.
    ''' </summary>
    Public Sub GetPreferences()
        Dim key As RegistryKey
        Try
            key = Registry.LocalMachine.OpenSubKey("Software\NEC\NECInstaller")
            If Not key Is Nothing Then
                IPAddress = CType(key.GetValue(Constants.Constants.CPU_IP_KEY, String.Empty), String)
                key.Close()
                key = Nothing
            End If

            key = Registry.LocalMachine.OpenSubKey(Constants.Constants.END_USER_PRO_BASE_KEY)
            If Not key Is Nothing Then
                ' Any stored value other than Japan (1) or UBSD (2) selects BSSD; that includes
                ' BSSD (0) and an unknown number such as 7.
                Select Case CType(key.GetValue(Constants.Constants.PHONETYPE_KEY, PhoneType.BSSD), Integer)
                    Case PhoneType.Japan : currentPhone = PhoneType.Japan
                    Case PhoneType.UBSD : currentPhone = PhoneType.UBSD
                    Case Else
                        currentPhone = PhoneType.BSSD
                End Select
                key.Close()
                key = Nothing
            End If

            key = Registry.CurrentUser.CreateSubKey(Constants.Constants.END_USER_PRO_SETTINGS_SUBKEY)
            If Not key Is Nothing Then
                ThisPhone.Extension = CType(key.GetValue(Constants.Constants.EXTENSION_KEY, String.Empty), String)
                IPAddress = CType(key.GetValue(Constants.Constants.CPU_IP_KEY, IPAddress), String)
                ' Enum.Parse accepts either a member name or its number as text, so both stored
                ' forms map back to OM_DEST.
                OM_Destination = CType([Enum].Parse(GetType(OM_DEST), CType(key.GetValue(Constants.Constants.OM_DEST_KEY, OM_DEST.OM_DEST_IPK2), String)), OM_DEST)
                Password = CType(key.GetValue(Constants.Constants.PASSWORD_KEY, String.Empty), String)
                Port = CType(key.GetValue(Constants.Constants.PORT_KEY, Utils.DEFAULT_PORT), String)
                UserID = CType(key.GetValue(Constants.Constants.USERID_KEY, String.Empty), String)
                key.Close()
            End If

        Catch ex As Exception
            Log("GetPreferences: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters here. The name and abbreviation columns are localized before ThisPhone is
    ''' built, so its buttons copy the localized row 0. GetPreferences runs afterwards because it
    ''' writes ThisPhone.Extension, and any Log call made before the logger exists is dropped.
    ''' </summary>
    Friend Sub Initialize()
        Dim thisAPIEnumNo As Integer
        Dim thisAPIEnumName As String
        Try
            thisAPIEnumNo = 0

            For Each thisAPIEnumName In System.Enum.GetNames(GetType(FunctionEnum))
                thisAPIEnumNo = Convert.ToInt32(System.Enum.Parse(GetType(FunctionEnum), thisAPIEnumName))
                If thisAPIEnumNo < FunctionEnum.MAX_FUNCTION Then
                    ' Each enum name doubles as the Strings key, so FN_DND reads the keys FN_DND
                    ' and FN_DND_ABBR; the code column is left untouched.
                    ButtonFunctions(thisAPIEnumNo, FUNCTION_NAME_IDX) = Strings.GetString(thisAPIEnumName)
                    ButtonFunctions(thisAPIEnumNo, FUNCTION_ABBREVIATION_IDX) = Strings.GetString(thisAPIEnumName & "_ABBR")
                End If
            Next thisAPIEnumName

            ThisPhone = New Phone()

            userDir = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\" & Constants.Constants.COMPANY_NAME & "\" & Strings.GetString(Strings.APPLICATION_NAME)
            myLogger = New AppLogger.Logger(Strings.GetString(Strings.APPLICATION_NAME), userDir)

            If Not Directory.Exists(userDir & Strings.GetString(Strings.TEMPLATE_DIRECTORY)) Then Directory.CreateDirectory(userDir & Strings.GetString(Strings.TEMPLATE_DIRECTORY))

            GetPreferences()

            ' The buffer is pre-filled with 255 spaces because FindExecutable writes its result
            ' into this string; the text is then cut at the first null character, and a buffer
            ' left as it was gives no help engine.
            HelpEngine = New String(" "c, 255)
            ' Find out what app is associated with .CHM files
            FindExecutable(Strings.GetString(Strings.APPLICATION_NAME) & ".chm", My.Computer.FileSystem.CurrentDirectory & "\", HelpEngine)
            ' Appending vbNullChar guarantees that InStr finds a null. When the buffer holds none,
            ' the whole text is kept, and Trim turns 255 untouched spaces into an empty string.
            HelpEngine = Left(HelpEngine, InStr(HelpEngine & vbNullChar, vbNullChar) - 1).Trim()
            If HelpEngine.Length = 0 Then Log("Help engine not found")

        Catch ex As Exception
            Log("Initialize: " & ex.Message)
        End Try
    End Sub

    'Call this to write a log message
    Friend Sub Log(ByVal s As String)
        Try
            Log(s, False)
        Catch ex As Exception
            MsgBox("Log: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes only once Initialize has created myLogger; any earlier message is dropped without
    ''' notice.
    ''' </summary>
    Friend Sub Log(ByVal s As String, ByVal withMsgBox As Boolean)
        Try
            If Not myLogger Is Nothing Then myLogger.Log(s)

        Catch ex As Exception
            MsgBox("Log: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the per-user settings and creates the key if needed. The IP address goes to the
    ''' per-user key only, so on the next GetPreferences it overrides the machine-wide value.
    ''' </summary>
    Public Sub SavePreferences()
        Dim keyCurrentUser As RegistryKey
        Try
            keyCurrentUser = Nothing

            keyCurrentUser = Registry.CurrentUser.CreateSubKey(Constants.Constants.END_USER_PRO_SETTINGS_SUBKEY)
            If Not keyCurrentUser Is Nothing Then
                keyCurrentUser.SetValue(Constants.Constants.CULTURE_KEY, culture)
                keyCurrentUser.SetValue(Constants.Constants.EXTENSION_KEY, ThisPhone.Extension)
                keyCurrentUser.SetValue(Constants.Constants.OM_DEST_KEY, OM_Destination)
                keyCurrentUser.SetValue(Constants.Constants.PASSWORD_KEY, Password)
                keyCurrentUser.SetValue(Constants.Constants.PORT_KEY, Port)
                keyCurrentUser.SetValue(Constants.Constants.CPU_IP_KEY, IPAddress)
                keyCurrentUser.SetValue(Constants.Constants.USERID_KEY, UserID)
                keyCurrentUser.Close()
            End If

        Catch ex As Exception
            Log("SavePreferences: " & ex.Message)
        End Try
    End Sub

#Region " private data definitions "
    Public Enum OM_DEST
        OM_DEST_JP = 1
        OM_DEST_NA = 2
        OM_DEST_GE = 3
        OM_DEST_IPK2 = 4
    End Enum

    Friend Enum PhoneType
        BSSD
        Japan
        UBSD
    End Enum

    Friend Enum FunctionEnum
        FN_UNASSIGNED
        FN_CALL_FORWARD_ALL
        FN_CALL_FORWARD_BNA
        FN_DND
        FN_DSS
        FN_HEADSET
        FN_VOICEMAIL
        FN_SPEED_DIAL
        FN_CALL_HISTORY
        MAX_FUNCTION
    End Enum
    Friend Enum LanguageEnum
        L_JAPANESE
        L_ENGLISH
        L_GERMAN
        L_FRENCH
        L_ITALIAN
        L_SPANISH
        L_DUTCH
        L_PORTUGUESE
        L_NORWEGIAN
        L_DANISH
        L_SWEDISH
        L_TURKISH
        L_LATIN_AMERICAN_SPANISH
        L_ROMANIAN
        L_POLISH
        L_RUSSIAN
        MAX_LANGUAGE
    End Enum

    ''' <summary>
    ''' Rows are indexed by FunctionEnum value, so row order must match the enum. CanProgram
    ''' compares the codes as text, so "3" would not match "03".
    ''' </summary>
    Friend ButtonFunctions(,) As String = {{"Unassigned", "00", "Unassigned"}, _
                                           {"Call Forwarding All", "10", "CFA"}, _
                                           {"Call Forwarding Busy/No Answer", "13", "CFBNA"}, _
                                           {"Do Not Disturb", "03", "DND"}, _
                                           {"DSS/Phone Number", "01", "DSS"}, _
                                           {"Headset", "05", "Headset"}, _
                                           {"Voice Mail", "77", "VM"}, _
                                           {"Speed Dial Number", "27", "Speed"}, _
                                           {"Call History", "08", "History"}}

#End Region

#Region " OS methods "
    Private Declare Function FindExecutable Lib "shell32.dll" Alias "FindExecutableA" _
        (ByVal lpFile As String, ByVal lpDirectory As String, _
        ByVal lpResult As String) As Long

#End Region
End Module
