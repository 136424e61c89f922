Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' The jobs that go online, through the CygnusOM stand-in on this machine.
''' </summary>
Public Class OnlineTests
    Inherits ProgramTest

    <Fact>
    Public Sub Start_RegistersAndDownloadsTheNameAndKeys()
        ' StartOnline saves settings for the local server on port 8010 with extension 201 and
        ' password 1234, then waits until the exchange is IDLE.
        StartOnline(boxes, "1234", main)

        ' No message box at all: registration and download both went through.
        Assert.Empty(boxes.Texts)
        Assert.Contains("201 Front", DisplayText())
        Assert.Contains(" (Online)", DisplayText())
        ' The labels of keys 1 to 9 come from the keys downloaded from the copied data file; key 9
        ' stays blank.
        Assert.Equal({"X", "X", "DND", "DSS", "CFA", "Speed", "VM", "History", ""}, Enumerable.Range(1, 9).Select(Function(n) KeyLabel(main, n).Text))
        ' Key 4 is DSS, and its data 202 is held at index 3.
        Assert.Equal("202", Utils.ThisPhone.FunctionButtons(3).ExpansionData)
    End Sub

    <Fact>
    Public Sub ProgrammingAKey_ChangesItOnTheTelephoneSystem()
        Dim data As String = StartOnline(boxes, "1234", main)
        WhenShown(Of frmButton)(
            Sub(f)
                f.cboFunction.SelectedIndex = Utils.FunctionEnum.FN_DSS
                f.txtData.Text = "203"
                f.btnOK.PerformClick()
            End Sub)
        RaiseOn(KeyLabel(main, 9), "OnDoubleClick", EventArgs.Empty)
        ' Programming starts a new exchange, so the test waits for IDLE again before it reads the
        ' file.
        WaitIdle(main)

        Assert.Equal({"Button has been changed."}, boxes.Texts)
        ' The data file now holds a key line with extension 201, key 9, 01 and the data 203.
        Assert.Contains("key|201|9|01|203|", File.ReadAllLines(data))
        Assert.Equal("DSS", KeyLabel(main, 9).Text)
    End Sub

    <Fact>
    Public Sub NameAndLanguage_ChangeOnTheTelephoneSystem()
        Dim data As String = StartOnline(boxes, "1234", main)
        WhenShown(Of frmName)(
            Sub(f)
                f.txtName.Text = "Reception"
                f.btnOK.PerformClick()
            End Sub)
        main.mnuProgram_ExtensionName.PerformClick()
        ' WaitIdle after each change lets its exchange finish before the next dialog opens, so the
        ' two messages come in order.
        WaitIdle(main)
        WhenShown(Of frmLanguage)(
            Sub(f)
                f.cboLanguage.SelectedIndex = Utils.LanguageEnum.L_GERMAN
                f.btnOK.PerformClick()
            End Sub)
        main.mnuProgram_Language.PerformClick()
        WaitIdle(main)

        Assert.Equal({"Extension Name has been changed.", "Language has been changed."}, boxes.Texts)
        ' The name is stored as "Recept", the first six letters of "Reception", both in the data
        ' file and on the display.
        Assert.Contains("ext|201|1234|Recept||2|0|0|0||0", File.ReadAllLines(data))
        Assert.Contains("201 Recept", DisplayText())
    End Sub

    <Fact>
    Public Sub Restore_UploadsTheNameAndKeys()
        Dim data As String = StartOnline(boxes, "1234", main)
        ' Restore reads a Phone serialized with BinaryFormatter; key 12 (index 11) gets code 10,
        ' and the other keys keep a new Phone's values.
        Dim saved As New Phone With {.Extension = "201", .ExtensionName = "Saved"}
        saved.FunctionButtons(11).FunctionCode = "10"
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".dat")
        Using stream As New FileStream(file, FileMode.Create)
            Call New BinaryFormatter().Serialize(stream, saved)
        End Using
        ChooseFile(file)
        main.mnuFile_Restore.PerformClick()
        WaitIdle(main)

        Dim lines As String() = IO.File.ReadAllLines(data)
        ' Restore uploads the name and the keys, among them key 12 with code 10 and key 3 with 00,
        ' which the display then shows as CFA and blank.
        Assert.Contains("ext|201|1234|Saved||1|0|0|0||0", lines)
        Assert.Contains("key|201|12|10||", lines)
        Assert.Contains("key|201|3|00||", lines)
        Assert.Empty(boxes.Texts)
        Assert.Contains("201 Saved", DisplayText())
        Assert.Equal("CFA", KeyLabel(main, 12).Text)
        Assert.Equal("", KeyLabel(main, 3).Text)
    End Sub

    <Fact>
    Public Sub WrongPassword_GoesOffline_AndRefreshDownloadsAgainOnceOnline()
        StartOnline(boxes, "wrong", main)
        ' With a wrong password registration fails, the error is shown, and the phone goes
        ' offline.
        Assert.Equal({"Register returned 202: Login failure."}, boxes.Texts)
        Assert.Contains(" (Offline)", DisplayText())
        ' The first window and its log are closed before the second start in the same test.
        main.Dispose()
        CloseLog()

        Dim data As String = StartOnline(boxes, "1234", main)
        ' The name is changed in the data file only, so "Lobby" can reach the display only through
        ' a new download.
        IO.File.WriteAllText(data, IO.File.ReadAllText(data).Replace("ext|201|1234|Front|", "ext|201|1234|Lobby|"))
        main.mnuDebug_Refresh.PerformClick()
        WaitIdle(main)
        Assert.Contains("201 Lobby", DisplayText())

        ' The system refuses the keys: the phone goes offline.
        main.OnProgramKeyResult(200, "201", New OandM.ButtonDef() {})
        Assert.Equal("GetProgrammableKeys returned 200: Data not found.", boxes.Texts.Last())
        Assert.Contains(" (Offline)", DisplayText())
    End Sub

End Class
