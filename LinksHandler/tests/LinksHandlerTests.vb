Imports System.IO
Imports Microsoft.Win32

Public Class LinksHandlerTests

    <Fact>
    Public Sub MenuItemConstructor_AddsOneItemPerLinkButTheCallerAndRepeats()
        Const LINKS As String = "software\CALTETIX\CALTETIXInstaller\Links"
        ' Subkeys and file names of its own, so that the links an installer registered neither
        ' change what the test sees nor get lost.
        Dim own As String = Path.GetFileNameWithoutExtension(Path.GetRandomFileName())
        ' The whole vendor key is copied before any write. Restore in Finally puts it back and
        ' deletes the test's subkeys, even when an assertion fails.
        Dim machine As New RegistryCopy(Registry.LocalMachine, "software\CALTETIX")
        ' Each pair is a subkey suffix and its Shortcut value. Caller is the caller, Again repeats
        ' Report's file name in another folder, and Empty has no shortcut, so only Dialer and
        ' Report may remain.
        For Each link As String() In {({"Report", own & "Report.sh"}), ({"Caller", own & "Caller.sh"}),
                                      ({"Again", "other/" & own & "Report.sh"}), ({"Empty", ""}), ({"Dialer", """" & own & "Dialer.sh"""})}
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(LINKS & "\" & own & link(0))
                key.SetValue("Shortcut", link(1))
            End Using
        Next
        Try
            Dim top As New MenuItem()
            Dim handler As New LinksHandler(top, own & "Caller")
            Dim items As MenuItem() = top.MenuItems.Cast(Of MenuItem)().Where(Function(m) m.Text.StartsWith(own)).ToArray()

            Assert.Equal({own & "Dialer", own & "Report"}, items.Select(Function(m) m.Text).OrderBy(Function(t) t))
            ' The Tag keeps the Shortcut string exactly, quotes included.
            Assert.Equal("""" & own & "Dialer.sh""", items.First(Function(m) m.Text = own & "Dialer").Tag)
        Finally
            machine.Restore()
        End Try
    End Sub

End Class
