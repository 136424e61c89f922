Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' A modal dialog blocks the test until it closes, so a test first starts a timer that answers it.
''' </summary>
Friend Module Dialogs

    ''' <summary>
    ''' Once a form of type T (and of the type name given, for one that the library keeps to itself)
    ''' is shown, it is handed to answer.
    ''' </summary>
    Friend Sub WhenShown(Of T As Form)(ByVal answer As Action(Of T), Optional ByVal typeName As String = Nothing)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim shown As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso (typeName Is Nothing OrElse f.GetType().Name = typeName))
                If shown IsNot Nothing Then
                    timer.Stop()
                    answer(shown)
                End If
            End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Runs the message loop until done says so, for at most the seconds given.
    ''' </summary>
    Friend Function PumpUntil(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 10) As Boolean
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not done() AndAlso DateTime.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return done()
    End Function

    Friend Function KeyLabel(ByVal main As frmMain, ByVal buttonNumber As Integer) As Control
        Return main.phoneControl.Controls.Cast(Of Control)().FirstOrDefault(Function(c) Equals(c.Tag, buttonNumber))
    End Function

    Friend Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    Friend Sub ChooseFile(ByVal fileName As String)
        WhenShown(Of Form)(
            Sub(dialog)
                Dim controls As IEnumerable(Of Control) = Descendants(dialog).ToList()
                controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                controls.OfType(Of Button)().First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
            End Sub, "DialogForm")
    End Sub

    ''' <summary>
    ''' Closes the day's log file that Utils.Initialize opened, as the next start opens it again, and
    ''' drops the logger.
    ''' </summary>
    Friend Sub CloseLog()
        Dim field As FieldInfo = GetType(Utils).GetField("myLogger", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim logger As AppLogger.Logger = CType(field.GetValue(Nothing), AppLogger.Logger)
        If logger IsNot Nothing Then logger.Close()
        field.SetValue(Nothing, Nothing)
    End Sub

    Friend Sub RaiseOn(ByVal target As Control, ByVal method As String, ByVal args As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {args})
    End Sub

    ''' <summary>
    ''' Starts the program as a new user would: no saved settings, so Setup opens first, and an
    ''' empty address answered Yes goes offline.
    ''' </summary>
    Friend Function StartOffline(ByVal boxes As MessageBoxes) As frmMain
        Registry.CurrentUser.DeleteSubKeyTree(Constants.Constants.END_USER_PRO_SETTINGS_SUBKEY, False)
        ' GetPreferences keeps an address that an earlier start read when none is saved.
        Utils.IPAddress = String.Empty
        Dim main As New frmMain
        boxes.Answer = DialogResult.Yes
        WhenShown(Of frmSetup)(Sub(f) f.btnOK.PerformClick())
        main.Show()
        boxes.Answer = DialogResult.OK
        Return main
    End Function

    ''' <summary>
    ''' Starts the program with saved settings that point at the CygnusOM stand-in on this machine,
    ''' working on a copy of its data, and waits until the download has ended. Returns the copy.
    ''' </summary>
    Friend Function StartOnline(ByVal boxes As MessageBoxes, ByVal password As String, ByRef main As frmMain) As String
        Dim data As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cygnus.txt"), data)
        Environment.SetEnvironmentVariable("CYGNUS_OM_DATA", data)
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey(Constants.Constants.END_USER_PRO_SETTINGS_SUBKEY)
        For Each setting As String() In {({"CPUIP", "127.0.0.1"}), ({"Port", "8010"}), ({"Extension", "201"}), ({"User ID", "201"}), ({"Password", password}), ({"OM_DEST_KEY", "4"})}
            key.SetValue(setting(0), setting(1))
        Next
        key.Close()
        Utils.RunningOffline = False
        main = New frmMain
        main.Show()
        WaitIdle(main)
        Return data
    End Function

    ''' <summary>
    ''' Runs the message loop until frmMain's exchange with the telephone system has ended.
    ''' </summary>
    Friend Sub WaitIdle(ByVal main As frmMain)
        Dim state As FieldInfo = GetType(frmMain).GetField("currentOM_State", BindingFlags.NonPublic Or BindingFlags.Instance)
        Assert.True(PumpUntil(Function() state.GetValue(main).ToString() = "IDLE" AndAlso Not main.tmrOM.Enabled))
    End Sub

End Module

''' <summary>
''' While it lives, answers every message box shown with Answer and keeps its text.
''' </summary>
Friend Class MessageBoxes
    Implements IDisposable

    Friend ReadOnly Texts As New List(Of String)
    Friend Answer As DialogResult = DialogResult.OK
    Private ReadOnly timer As New Timer With {.Interval = 50}

    Friend Sub New()
        AddHandler timer.Tick, AddressOf AnswerShown
        timer.Start()
    End Sub

    Private Sub AnswerShown(ByVal sender As Object, ByVal e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If box.GetType().Name = "MessageBoxForm" AndAlso box.Visible Then
                Texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                box.DialogResult = Answer
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub

End Class

''' <summary>
''' A test of the program's main window: the window it starts and the message boxes it answers.
''' </summary>
Public MustInherit Class ProgramTest
    Implements IDisposable

    Friend ReadOnly boxes As New MessageBoxes()
    Friend main As frmMain
    Private ReadOnly registryCopies As RegistryCopy() = {New RegistryCopy(Registry.CurrentUser, "Software\CALTETIX"), New RegistryCopy(Registry.LocalMachine, "Software\CALTETIX")}

    Public Sub Dispose() Implements IDisposable.Dispose
        If main IsNot Nothing Then main.Dispose()
        CloseLog()
        boxes.Dispose()
        For Each copy As RegistryCopy In registryCopies
            copy.Restore()
        Next
    End Sub

    Friend Function DisplayText() As String
        Return String.Join("|", main.phoneControl.Controls.Cast(Of Control)().Where(Function(c) c.Tag Is Nothing).Select(Function(c) c.Text))
    End Function

End Class
