Imports System.IO
Imports Microsoft.Win32

Public Class LinksHandlerTests

    <Fact>
    Public Sub MenuItemConstructor_AddsOneItemPerLinkButTheCallerAndRepeats()
        Const LINKS As String = "software\CALTETIX\CALTETIXInstaller\Links"
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Registry.LocalMachine.DeleteSubKeyTree(LINKS, False)
        For Each link As String() In {({"Report", folder & "/Report.sh"}), ({"Caller", folder & "/Caller.sh"}),
                                      ({"Again", folder & "/other/Report.sh"}), ({"Empty", ""}), ({"Dialer", """" & folder & "/Dialer.sh"""})}
            Registry.LocalMachine.CreateSubKey(LINKS & "\" & link(0)).SetValue("Shortcut", link(1))
        Next
        Try
            Dim top As New MenuItem()
            Dim handler As New LinksHandler(top, "Caller")

            Assert.Equal({"Dialer", "Report"}, top.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text).OrderBy(Function(t) t))
            Assert.Equal("""" & folder & "/Dialer.sh""", top.MenuItems.Cast(Of MenuItem)().First(Function(m) m.Text = "Dialer").Tag)
        Finally
            Registry.LocalMachine.DeleteSubKeyTree(LINKS, False)
        End Try
    End Sub

End Class
