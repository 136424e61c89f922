Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' Each test starts frmMain through the Dialogs helpers; ProgramTest's Dispose disposes the window,
''' closes the log, stops answering message boxes and calls Restore on the registry copies, so a
''' test may change settings and files.
''' </summary>
Public Class MainWindowTests
    Inherits ProgramTest

    <Fact>
    Public Sub Start_WithoutSettings_OpensSetupFirstThenShowsTheOfflinePhone()
        ' With no saved settings Setup opens first, and the only message box is the empty-address
        ' question, which StartOffline answers Yes.
        main = StartOffline(boxes)

        Assert.Equal({"Enter the Network Name/IP Address. Do you wish to continue offline?"}, boxes.Texts)
        Assert.Equal("End User Pro (Offline)", main.Text)
        Assert.IsType(Of PhoneProgram.PhoneBssd)(main.phoneControl)
        ' The offline start shows the 24-key phone: a label tagged 24 exists, none tagged 25.
        Assert.NotNull(KeyLabel(main, 24))
        Assert.Null(KeyLabel(main, 25))
        Assert.Equal("", KeyLabel(main, 1).Text)
        Assert.Contains(" (Offline)", DisplayText())
        ' The display text joins every untagged label with "|", so the offline suffix and the
        ' current short time may sit in any of them.
        Assert.Contains(DateTime.Now.ToShortTimeString(), DisplayText())

        ' A key whose function is not in the table cannot be programmed and shows X.
        Utils.ThisPhone.FunctionButtons(1).FunctionCode = "99"
        ' Switching the view redraws the keys, so the label of key 2 (FunctionButtons index 1, as
        ' the list is zero-based) picks up the unknown code.
        main.mnuView_12Button.PerformClick()
        Assert.Equal("X", KeyLabel(main, 2).Text)
        ' RaiseOn calls the protected Control.OnDoubleClick through reflection, which raises the
        ' event as a real double click would.
        RaiseOn(KeyLabel(main, 2), "OnDoubleClick", EventArgs.Empty)
        Assert.Equal("This button cannot be programmed by End User Pro.", boxes.Texts.Last())
    End Sub

    <Fact>
    Public Sub Setup_OnlineValuesAreSavedAndReadBackAtTheNextStart()
        main = StartOffline(boxes)
        ' Setup is modal, so its handler is armed before the menu click, which returns only after
        ' the handler has pressed OK.
        WhenShown(Of frmSetup)(
            Sub(f)
                f.txtIP.Text = "127.0.0.1"
                f.txtPort.Text = "8010"
                f.txtExtension.Text = "201"
                f.txtPassword.Text = "pw201"
                f.btnOK.PerformClick()
            End Sub)
        main.mnuTools_Setup.PerformClick()

        Assert.Equal("End User Pro", main.Text)
        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey(Constants.Constants.END_USER_PRO_SETTINGS_SUBKEY)
        Assert.Equal("127.0.0.1", key.GetValue("CPUIP"))
        Assert.Equal("201", key.GetValue("User ID"))
        ' Clearing the values in memory first shows that GetPreferences reads them back from the
        ' registry and does not keep the old ones.
        Utils.IPAddress = "" : Utils.Port = "" : Utils.Password = "" : Utils.ThisPhone.Extension = ""
        Utils.GetPreferences()
        Assert.Equal({"127.0.0.1", "8010", "pw201", "201"}, {Utils.IPAddress, Utils.Port, Utils.Password, Utils.ThisPhone.Extension})
    End Sub

    <Fact>
    Public Sub Setup_RefusesEachMissingValueAndFocusesItsField()
        ' The form is shown on its own with ShowDialog, without frmMain, so only Setup's own
        ' checks run.
        Dim setupForm As New frmSetup
        Dim focused As New List(Of String)
        WhenShown(Of frmSetup)(
            Sub(f)
                Dim pressOK As Action = Sub()
                                            f.btnOK.PerformClick()
                                            focused.Add(f.ActiveControl.Name)
                                        End Sub
                ' Each press stops at the first problem left, shows its message and focuses that
                ' field; for example, an address that cannot be resolved gives "Unable to resolve
                ' address." and focus on txtIP.
                f.txtIP.Text = "no.such.host.invalid" : pressOK()
                f.txtIP.Text = "127.0.0.1" : pressOK()
                f.txtPort.Text = "8010" : pressOK()
                f.txtPassword.Text = "pw" : pressOK()
                ' The port box refuses a letter by marking the key press handled, while the
                ' extension box lets a digit through.
                Dim letter As New KeyPressEventArgs("a"c), digit As New KeyPressEventArgs("5"c)
                RaiseOn(f.txtPort, "OnKeyPress", letter)
                RaiseOn(f.txtExtension, "OnKeyPress", digit)
                Assert.True(letter.Handled)
                Assert.False(digit.Handled)
                ' Cancel ends the dialog, which is what lets ShowDialog below return.
                f.btnCancel.PerformClick()
            End Sub)

        ' ShowDialog blocks here, and the timer handler above does all the work while it runs.
        Assert.Equal(DialogResult.Cancel, setupForm.ShowDialog())
        Assert.Equal({"Unable to resolve address.", "Enter the O&M Port Number.", "Enter the O&M User Password.", "Ender the O&M User Extension."}, boxes.Texts)
        Assert.Equal({"txtIP", "txtPort", "txtPassword", "txtExtension"}, focused)
    End Sub

    <Fact>
    Public Sub View_ChangesTheKeysShownAndTheWindowSize()
        main = StartOffline(boxes)
        ' The sizes of the 24-key view are kept to compare with after each switch.
        Dim width24 As Integer = main.Width, height24 As Integer = main.Height

        ' The 6-key view keeps keys 1 to 6 and makes the window shorter.
        main.mnuView_6Button.PerformClick()
        Assert.NotNull(KeyLabel(main, 6))
        Assert.Null(KeyLabel(main, 7))
        Assert.True(main.Height < height24)

        ' The add-on module brings the keys up to 32 and widens the window.
        main.mnuView_AddonModule.PerformClick()
        Assert.NotNull(KeyLabel(main, 32))
        Assert.Null(KeyLabel(main, 33))
        Assert.True(main.Width > width24)
    End Sub

    <Fact>
    Public Sub DoubleClickingAKey_ProgramsItsFunctionAndData()
        main = StartOffline(boxes)
        ' The key starts Unassigned; DND needs no data, so the data box is disabled.
        WhenShown(Of frmButton)(
            Sub(f)
                Assert.Equal("Unassigned", f.cboFunction.Text)
                f.cboFunction.SelectedIndex = Utils.FunctionEnum.FN_DND
                Assert.False(f.txtData.Enabled)
                f.btnOK.PerformClick()
            End Sub)
        ' Double-clicking key 3 opens frmButton modally, and the handler above answers it.
        RaiseOn(KeyLabel(main, 3), "OnDoubleClick", EventArgs.Empty)

        Assert.Equal("DND", KeyLabel(main, 3).Text)
        ' The tooltip, set on mouse enter, gives the function's full name, while the label shows
        ' its short form.
        RaiseOn(KeyLabel(main, 3), "OnMouseEnter", EventArgs.Empty)
        Assert.Equal("Do Not Disturb", main.ToolTip1.GetToolTip(KeyLabel(main, 3)))

        WhenShown(Of frmButton)(
            Sub(f)
                ' Speed dial needs data: the first OK with an empty box shows a message and leaves
                ' the dialog open, and the second OK, with a number, closes it.
                f.cboFunction.SelectedIndex = Utils.FunctionEnum.FN_SPEED_DIAL
                Assert.True(f.txtData.Enabled)
                f.btnOK.PerformClick()
                Assert.True(f.Visible)
                f.txtData.Text = "5551234"
                f.btnOK.PerformClick()
            End Sub)
        RaiseOn(KeyLabel(main, 4), "OnDoubleClick", EventArgs.Empty)

        ' Skip(1) leaves out the offline question answered during the start.
        Assert.Equal({"This function requires additional data."}, boxes.Texts.Skip(1))
        Assert.Equal("Speed", KeyLabel(main, 4).Text)
        ' The data of key 4 is held at index 3 of FunctionButtons.
        Assert.Equal("5551234", Utils.ThisPhone.FunctionButtons(3).ExpansionData)
    End Sub

    <Fact>
    Public Sub ProgramMenu_ChangesTheNameAndTheLanguage()
        main = StartOffline(boxes)
        ' Both dialogs are modal, so each handler is set up before its menu click.
        WhenShown(Of frmName)(
            Sub(f)
                f.txtName.Text = "Alice"
                f.btnOK.PerformClick()
            End Sub)
        main.mnuProgram_ExtensionName.PerformClick()
        WhenShown(Of frmLanguage)(
            Sub(f)
                ' The language list follows LanguageEnum order, so setting the index picks the
                ' language.
                f.cboLanguage.SelectedIndex = Utils.LanguageEnum.L_GERMAN
                f.btnOK.PerformClick()
            End Sub)
        main.mnuProgram_Language.PerformClick()

        Assert.Equal("Alice", Utils.ThisPhone.ExtensionName)
        Assert.Contains("Alice", DisplayText())
        Assert.Equal(Utils.LanguageEnum.L_GERMAN, Utils.ThisPhone.Language)
        Assert.Equal("German", Utils.ThisPhone.LanguageName)
    End Sub

    <Fact>
    Public Sub SaveAndRestore_KeepThePhoneInTheTemplateFolder()
        main = StartOffline(boxes)
        ' ChooseFile types the full path into the file dialog and presses its Save or Open button,
        ' so it has to be armed before each menu click.
        Dim templates As String = Utils.userDir & "\Button Templates"
        Dim saved As String = Path.Combine(templates, Path.GetRandomFileName() & ".dat")
        Utils.ThisPhone.ExtensionName = "Saved"
        ChooseFile(saved)
        main.mnuFile_Save.PerformClick()
        Assert.True(File.Exists(saved))

        main.mnuDebug_Default.PerformClick()
        ' A file that holds no template leaves the phone shown, the file free and a retry open.
        Dim shown As Phone = Utils.ThisPhone
        ' The copy sits beside the saved file, so "x.dat" gives "x.dat.dat"; at first it holds
        ' plain text.
        Dim copy As String = saved & ".dat"
        File.WriteAllText(copy, "not a template")
        ChooseFile(copy)
        main.mnuFile_Restore.PerformClick()
        ' Assert.Same checks that the very same Phone object is still current, not merely an equal
        ' one.
        Assert.Same(shown, Utils.ThisPhone)
        ' Overwriting the copy succeeds only if the failed restore released the file; the retry
        ' then reads the real template.
        File.Copy(saved, copy, True)
        ChooseFile(copy)
        main.mnuFile_Restore.PerformClick()

        Assert.Equal("Saved", Utils.ThisPhone.ExtensionName)
        Assert.Contains("Saved", DisplayText())
        File.Delete(saved)
        File.Delete(copy)
    End Sub

    <Fact>
    Public Sub AboutAndExit()
        main = StartOffline(boxes)
        main.mnuHelp_About.PerformClick()
        Assert.StartsWith("Version: 1.0.0 RC 1 ", boxes.Texts.Last())
        Assert.Contains("Copyright", boxes.Texts.Last())

        main.mnuFile_Exit.PerformClick()
        ' After Exit the window stops being visible only once the message loop has run, so the
        ' test pumps until it is hidden.
        Assert.True(PumpUntil(Function() Not main.Visible))
    End Sub

    <Fact>
    Public Sub DebugMenu_SwitchesThePhoneResetsTheKeysAndHides()
        main = StartOffline(boxes)
        main.mnuDebug_Japan.PerformClick()
        Assert.IsType(Of PhoneProgram.PhoneJapan)(main.phoneControl)
        main.mnuDebug_UBSD.PerformClick()
        Assert.IsType(Of PhoneProgram.PhoneUbsd)(main.phoneControl)
        ' Choosing another phone clears the check on the menu item of the previous one.
        Assert.False(main.mnuDebug_Japan.Checked)
        main.mnuDebug_BSSD.PerformClick()
        Assert.IsType(Of PhoneProgram.PhoneBssd)(main.phoneControl)

        ' Key 1 is given DND by hand; Default then puts code "00" back and blanks its label.
        Utils.ThisPhone.FunctionButtons(0).FunctionAbbr = "DND"
        Utils.ThisPhone.FunctionButtons(0).FunctionCode = "03"
        main.mnuDebug_Default.PerformClick()
        Assert.Equal("00", Utils.ThisPhone.FunctionButtons(0).FunctionCode)
        Assert.Equal("", KeyLabel(main, 1).Text)

        ' The Debug menu is made visible first so that Hide has something to change.
        main.mnuDebug.Visible = True
        main.mnuDebug_Hide.PerformClick()
        Assert.False(main.mnuDebug.Visible)
    End Sub

    <Fact>
    Public Sub Log_WritesTheDayFileUnderTheUserFolder()
        main = StartOffline(boxes)
        Utils.Log("a line from the test")
        ' The path is the user folder, Log, then the program name and the two-digit day, for
        ' example "End User Pro 07.txt".
        Dim logFile As String = Utils.userDir & "\Log\End User Pro " & Now.Day.ToString("00") & ".txt"
        ' The program's logger still holds the file open for appending, so it is read with
        ' ReadWrite sharing; AutoFlush in the logger means the line is already on disk.
        Using reader As New StreamReader(New FileStream(logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Assert.Contains("a line from the test", reader.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub Timeout_NamesTheStateThatTimedOut()
        main = StartOffline(boxes)
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim state As FieldInfo = GetType(frmMain).GetField("currentOM_State", flags)
        ' The state is set through reflection as if a register request were waiting for an answer.
        state.SetValue(main, [Enum].Parse(state.FieldType, "WAIT_REGISTER"))
        Dim tick As MethodInfo = GetType(frmMain).GetMethod("tmrOM_Tick", flags)
        ' Each call stands for one timer tick; a hundred are enough for the form to give up, name
        ' the state in its message and go back to IDLE.
        For i As Integer = 1 To 100
            tick.Invoke(main, New Object() {Nothing, EventArgs.Empty})
        Next

        Assert.Equal("The operation failed to complete in a timely manner. State = WAIT_REGISTER.", boxes.Texts.Last())
        Assert.Equal("IDLE", state.GetValue(main).ToString())
    End Sub

    <Fact>
    Public Sub HelpContents_FindsTheProgramAssociatedWithTheHelpFile()
        main = StartOffline(boxes)
        Assert.Equal("", Utils.HelpEngine)
        main.mnuHelp_Contents.PerformClick()
        ' No help engine is known at the start, so Help Contents only reports that.
        Assert.Equal("No Help engine found.", boxes.Texts.Last())

        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        ' The help file is placed in a new current folder; CloseLog first closes the log that the
        ' earlier Initialize opened, so Initialize can open it again.
        Directory.SetCurrentDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "End User Pro.chm"), "")
        CloseLog()
        Utils.Initialize()
        ' The help file alone does not set HelpEngine.
        Assert.Equal("", Utils.HelpEngine)

        Dim associations As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "associations.txt")
        ' associations.txt in the program folder maps the chm extension to a viewer path, which
        ' Initialize then reports as HelpEngine.
        File.WriteAllText(associations, "chm=/usr/bin/help-viewer" & vbLf)
        Try
            CloseLog()
            Utils.Initialize()
            Assert.Equal("/usr/bin/help-viewer", Utils.HelpEngine)
        Finally
            ' This is in Finally so that later tests see no association, whatever the assert above
            ' did.
            File.WriteAllText(associations, "")
        End Try
    End Sub

    <Fact>
    Public Sub Strings_ComeFromTheProgramFolderAndTheCultureNamed()
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        Dim settings As RegistryKey = Registry.LocalMachine.CreateSubKey(Constants.Constants.END_USER_PRO_SETTINGS_SUBKEY)
        ' The base Strings.txt in the program folder overrides VERSION, the fr file overrides
        ' OFFLINE, and CULTURE under the machine settings key selects fr-FR.
        File.WriteAllLines(Path.Combine(folder, "Strings.txt"), {"VERSION=Ausgabe: "})
        Directory.CreateDirectory(Path.Combine(folder, "fr"))
        File.WriteAllLines(Path.Combine(folder, "fr", "Strings.txt"), {"OFFLINE=  (Hors ligne)"})
        settings.SetValue("CULTURE", "fr-FR")
        Try
            main = StartOffline(boxes)

            Assert.Equal("End User Pro (Hors ligne)", main.Text)
            Assert.Equal("Ausgabe: ", Strings.GetString("VERSION"))
            ' ONLINE is in neither file yet still has its text.
            Assert.Equal(" (Online)", Strings.GetString("ONLINE"))
            ' Loading the text files leaves a Strings.xml in the program folder, which Finally
            ' removes.
            Assert.True(File.Exists(Path.Combine(folder, "Strings.xml")))
        Finally
            settings.DeleteValue("CULTURE")
            settings.Close()
            File.Delete(Path.Combine(folder, "Strings.txt"))
            File.Delete(Path.Combine(folder, "Strings.xml"))
            Directory.Delete(Path.Combine(folder, "fr"), True)
            Threading.Thread.CurrentThread.CurrentUICulture = culture
            Threading.Thread.CurrentThread.CurrentCulture = culture
            ' After the files are gone and the culture is set back, Initialize reloads the texts,
            ' so later tests get the usual ones.
            Strings.Initialize("Strings", folder)
        End Try
    End Sub

    <Fact>
    Public Sub LinksMenu_ListsTheInstalledToolsAndStartsThem()
        Const LINKS As String = "software\CALTETIX\CALTETIXInstaller\Links"
        ' A random prefix names the folder and keeps these entries apart from any other links in
        ' the menu.
        Dim own As String = Path.GetFileNameWithoutExtension(Path.GetRandomFileName())
        Dim folder As String = Path.Combine(Path.GetTempPath(), own)
        Directory.CreateDirectory(folder)
        Dim script As String = Path.Combine(folder, own & "Report.sh")
        ' The script only creates a file named started, which shows that the menu item really ran
        ' it; chmod makes it executable.
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "touch """ & folder & "/started""" & vbLf)
        Process.Start("chmod", "+x """ & script & """").WaitForExit()
        Dim icon As String = Path.Combine(folder, "Report.ico")
        Using stream As New FileStream(icon, FileMode.Create)
            Drawing.SystemIcons.Application.Save(stream)
        End Using
        ' The links that an installer registered stay; ProgramTest removes these again.
        Using report As RegistryKey = Registry.LocalMachine.CreateSubKey(LINKS & "\" & own & "Report"),
              dialer As RegistryKey = Registry.LocalMachine.CreateSubKey(LINKS & "\" & own & "Dialer")
            report.SetValue("Shortcut", script)
            report.SetValue("IconPath", icon)
            ' Dialer has a Shortcut but no IconPath, and its script is never written, yet it still
            ' appears in the menu.
            dialer.SetValue("Shortcut", Path.Combine(folder, own & "Dialer.sh"))
        End Using
        main = StartOffline(boxes)
        ' Only this test's items are kept, sorted by text, so Dialer comes first and Report
        ' second.
        Dim items As ToolStripItem() = main.mnuLinks.DropDownItems.Cast(Of ToolStripItem)().Where(Function(i) i.Text.StartsWith(own)).OrderBy(Function(i) i.Text).ToArray()

        Assert.Equal({own & "Dialer", own & "Report"}, items.Select(Function(i) i.Text))
        ' Report, the item with an IconPath, carries an image.
        Assert.NotNull(items(1).Image)
        items(1).PerformClick()
        Assert.True(PumpUntil(Function() File.Exists(Path.Combine(folder, "started"))))
    End Sub

    <Fact>
    Public Sub Print_PrintsTheTemplateOfThePhoneShown()
        ' Printing writes into a PDF folder in the user profile; the count taken before the start
        ' tells the new file apart.
        Dim printed As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim before As Integer = If(Directory.Exists(printed), Directory.GetFiles(printed, "*.pdf").Length, 0)
        main = StartOffline(boxes)
        Utils.ThisPhone.Extension = "201"
        ' Key 3 (index 2) gets DND so that its name appears in the template.
        Utils.ThisPhone.FunctionButtons(2).FunctionCode = "03"
        Utils.ThisPhone.FunctionButtons(2).FunctionName = "Do Not Disturb"
        ' The print dialog is answered through its accept button.
        WhenShown(Of Form)(Sub(dialog) dialog.AcceptButton.PerformClick(), "DialogForm")
        main.mnuFile_Print.PerformClick()

        ' The printer writes the PDF in steps; its text is read until the template is there.
        Dim template As String = String.Empty, pdf As String = String.Empty
        ' For up to 30 seconds, each poll converts the newest PDF to text with pdftotext and
        ' succeeds once the last key, Button 24, is in it.
        Assert.True(PumpUntil(
            Function()
                If Not Directory.Exists(printed) OrElse Directory.GetFiles(printed, "*.pdf").Length = before Then Return False
                pdf = Directory.GetFiles(printed, "*.pdf").OrderBy(Function(f) File.GetLastWriteTime(f)).Last()
                Dim text As New Process With {.StartInfo = New ProcessStartInfo("pdftotext", """" & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}}
                text.Start()
                template = text.StandardOutput.ReadToEnd()
                Return template.Contains("Button 24:")
            End Function, 30))
        Assert.Contains("24 button phone", template)
        Assert.Contains("Extension: 201", template)
        Assert.Contains("Button 3: Do Not Disturb", template)
        Assert.Contains("Button 24:", template)
        File.Delete(pdf)
    End Sub

End Class
