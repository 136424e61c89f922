Imports Microsoft.Win32

''' <summary>
''' A registry key's values and subkeys as they were when the copy was made. Restore puts them back
''' and removes what was added since, so that a test leaves the registry as it found it.
''' </summary>
Friend Class RegistryCopy

    Private ReadOnly hive As RegistryKey
    Private ReadOnly name As String
    Private ReadOnly existed As Boolean
    Private ReadOnly values As New Dictionary(Of String, Tuple(Of Object, RegistryValueKind))
    Private ReadOnly subkeys As New Dictionary(Of String, RegistryCopy)(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(ByVal hive As RegistryKey, ByVal name As String)
        Me.hive = hive
        Me.name = name
        Using key As RegistryKey = hive.OpenSubKey(name)
            existed = key IsNot Nothing
            If Not existed Then Return
            For Each valueName As String In key.GetValueNames()
                values(valueName) = Tuple.Create(key.GetValue(valueName, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames), key.GetValueKind(valueName))
            Next
            For Each subkey As String In key.GetSubKeyNames()
                subkeys(subkey) = New RegistryCopy(hive, name & "\" & subkey)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Each key is closed here, as Mono writes a key's file only when it is closed or flushed.
    ''' </summary>
    Friend Sub Restore()
        If Not existed Then
            hive.DeleteSubKeyTree(name, False)
            Return
        End If
        Using key As RegistryKey = hive.CreateSubKey(name)
            For Each subkey As String In key.GetSubKeyNames().Where(Function(s) Not subkeys.ContainsKey(s))
                key.DeleteSubKeyTree(subkey)
            Next
            For Each valueName As String In key.GetValueNames()
                key.DeleteValue(valueName)
            Next
            For Each value As KeyValuePair(Of String, Tuple(Of Object, RegistryValueKind)) In values
                key.SetValue(value.Key, value.Value.Item1, value.Value.Item2)
            Next
        End Using
        For Each subkey As RegistryCopy In subkeys.Values
            subkey.Restore()
        Next
    End Sub

End Class
