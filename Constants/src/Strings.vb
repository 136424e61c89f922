' Resolves display strings by key, preferring the localizer's resources and falling back to
' built-in defaults held in a shared collection. GetString fills those defaults lazily if
' Initialize or the constructor has not already done so.
Option Explicit On

Imports System
Imports System.Collections.Specialized

Public Class Strings

	Public Shared Sub Initialize(ByVal fileName As String, ByVal dirName As String)
		Try
			Localization.Localizer.Initialize(fileName, dirName)

			InitDefaults()
		Catch e As Exception
		End Try

	End Sub

	Public Shared Sub InitDefaults()
		Try
			' Clearing first matters because Add on an existing key appends a second value instead
			' of replacing it.
			defaultStrings.Clear()

			defaultStrings.Add(Strings.COMPANY_NAME, "CALTETIX")
			defaultStrings.Add(Strings.COPYRIGHT_NOTICE, "Copyright © 2008 Northwind Labs. All rights reserved.")
			defaultStrings.Add(Strings.SUITE_NAME, "Cygnus Application Suite")

			initialized = True
		Catch e As Exception
		End Try
	End Sub

	Public Shared Function GetString(ByVal key As String) As String
		Dim temp As String = key
		If Not initialized Then
			InitDefaults()
		End If


		temp = Localization.Localizer.GetString(key)

		' A missing default makes Item return Nothing, and the caught exception keeps the
		' localizer's result.
		If Not Localization.Localizer.HasResource(key) Then
			Try
				If defaultStrings.Item(key).Length > 0 Then
					temp = defaultStrings.Item(key)
				End If
			Catch e As Exception
			End Try
		End If

		Return temp
	End Function

	Public Sub New()
		InitDefaults()
	End Sub

	Public Const COMPANY_NAME As String = "COMPANY_NAME"
	Public Const SUITE_NAME As String = "SUITE_NAME"
	Public Const COPYRIGHT_NOTICE As String = "COPYRIGHT_NOTICE"

	Shared defaultStrings As New NameValueCollection

	Public Shared initialized As Boolean = False

End Class
