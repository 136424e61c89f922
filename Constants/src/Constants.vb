Imports System
Imports System.Text

Public Class Constants

	' These are read from the localized resources in order to centralize
	' localizable data.
	Public Shared ReadOnly Property COMPANY_NAME() As String
		Get
			Return Strings.GetString(Strings.COMPANY_NAME)
		End Get
	End Property

	Public Shared ReadOnly Property SUITE_NAME() As String
		Get
			Return Strings.GetString(Strings.SUITE_NAME)
		End Get
	End Property

	''' <summary>
	''' Fixed text, not taken from the localized company name.
	''' </summary>
	Public Const CALTETIX_INSTALLER_SUBKEY As String = "Software\CALTETIX\CALTETIXInstaller"
	Public Shared ReadOnly Property END_USER_PRO_BASE_KEY() As String
		Get
			' The path is rebuilt from the localized company name on every read, so a translation
			' changes which registry key is used. With the default name it is
			' "Software\CALTETIX\End User Pro".
			Return "Software\" & COMPANY_NAME & "\End User Pro"
		End Get
	End Property
	Public Shared ReadOnly Property END_USER_PRO_SETTINGS_SUBKEY() As String
		Get
			Return END_USER_PRO_BASE_KEY & "\Settings"
		End Get
	End Property

	Public Const OM_DEST_KEY As String = "OM_DEST_KEY"
	Public Const USERID_KEY As String = "User ID"
	Public Const PASSWORD_KEY As String = "Password"
	Public Const EXTENSION_KEY As String = "Extension"
	Public Const PHONETYPE_KEY As String = "PhoneType"
	Public Const CULTURE_KEY As String = "CULTURE"
	Public Const CPU_IP_KEY As String = "CPUIP"
	Public Const PORT_KEY As String = "Port"
	Public Const ReleaseCandidate As String = " RC 1 "

End Class
