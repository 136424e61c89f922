Option Explicit On
Option Strict On

Imports System
Imports System.Globalization
Imports System.Threading
Imports System.IO
Imports System.IO.Path
Imports System.Text
Imports Microsoft.Win32
Imports Microsoft.Win32.Registry
Imports System.Reflection.Assembly
Imports System.Math
Imports EndUserPro.Utils

Imports PhoneProgram.PhoneBssd
Imports PhoneProgram.PhoneUbsd
Imports PhoneProgram.PhoneJapan
Imports PhoneProgram.IPhoneControl
Imports LinksHandler

Imports Constants.Constants

Imports OandM


Imports System.Diagnostics
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports System.Drawing.Printing

''' <summary>
''' Main window that draws an on-screen phone, lets the user reassign its programmable keys, name
''' and display language, and keeps them in step with the server through the OMLib object. Every
''' server exchange is a step in a small state machine. A menu or callback sets currentOM_State and
''' restarts tmrOM. The next tick issues the request and moves to a WAIT_ state. An OMLib event then
''' advances, finishes or aborts the chain.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Request states such as REGISTER, SET_NAME and UPLOAD_FUNCTIONS make the next tmrOM tick
    ''' issue an OMLib call. Each WAIT_ state holds the machine until the matching OMLib event
    ''' arrives. IDLE means no request is pending.
    ''' </summary>
    Private Enum OM_STATES
        IDLE
        REGISTER
        REQUEST_NAME
        REQUEST_FUNCTIONS
        SET_FUNCTION
        SET_LANGUAGE
        SET_NAME
        UPLOAD_FUNCTIONS
        UPLOAD_LANGUAGE
        UPLOAD_NAME
        WAIT_FUNCTIONS
        WAIT_NAME
        WAIT_REGISTER
        WAIT_SET_FUNCTION
        WAIT_SET_LANGUAGE
        WAIT_SET_NAME
        WAIT_UPLOAD_FUNCTIONS
        WAIT_UPLOAD_LANGUAGE
        WAIT_UPLOAD_NAME
    End Enum

    ''' <summary>
    ''' Half the difference between the outer and client widths. It is recomputed in LoadPhoneImage,
    ''' so it stays correct after the form is resized.
    ''' </summary>
    Dim borderWidth As Integer = 0
    ''' <summary>
    ''' Key count of the drawn phone, one of 6, 12 or 24 as chosen in the View menu. It is passed to
    ''' each phone control constructor and bounds the printed key list.
    ''' </summary>
    Dim buttonCount As Integer = 24
    ''' <summary>
    ''' Shared by tmrOM_Tick and the three OMLib callbacks. Writers stop tmrOM before changing it
    ''' and start it again afterwards, so a tick never runs half-way through a change.
    ''' </summary>
    Dim currentOM_State As frmMain.OM_STATES = frmMain.OM_STATES.IDLE
    ''' <summary>
    ''' Horizontal DPI read once at load. LoadPhoneImage uses it to decide whether to widen the
    ''' phone image.
    ''' </summary>
    Dim dpi As Integer = 0
    Dim LinksHandler As LinksHandler.LinksHandler = Nothing
    ''' <summary>
    ''' Cursor captured when the form is constructed. It is put back whenever a wait ends or times
    ''' out.
    ''' </summary>
    Dim myCursor As Windows.Forms.Cursor = Me.Cursor
    Dim myHeight As Integer = 0
    ''' <summary>
    ''' Title saved at load so HandleSetup can add or remove the offline suffix without stacking it.
    ''' </summary>
    Dim myTitle As String = String.Empty
    Dim myWidth As Integer = 0
    ''' <summary>
    ''' Created in frmMain_Load, where its three result events are wired to this form. Every tmrOM
    ''' request goes through it.
    ''' </summary>
    Friend om As OandM.OMLib = Nothing
    ''' <summary>
    ''' Replaced on every LoadPhoneImage call. It is always one of the three phone classes and is
    ''' cast to IPhoneControl for drawing. It is Nothing until the first load, which is why callers
    ''' test it first.
    ''' </summary>
    Friend phoneControl As System.Windows.Forms.Control = Nothing
    Dim titlebarHeight As Integer = 0
    ''' <summary>
    ''' Mirrors the View add-on check mark. It is passed to the phone control constructors and adds
    ''' the extra key lines when printing.
    ''' </summary>
    Dim withAddOnModule As Boolean = False

    ''' <summary>
    ''' Startup. It fixes the working directory, applies the stored culture and refuses a second
    ''' instance. It then sizes the form, asks for connection data if any is missing and creates the
    ''' OMLib object. Finally it either starts the register-then-download chain or draws the phone
    ''' offline.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try


            ' Points the working directory at the executable's folder.
            ' My.Computer.FileSystem.CurrentDirectory then resolves there, both for
            ' Strings.Initialize below and for the help file path in mnuHelp_Contents_Click.
            System.IO.Directory.SetCurrentDirectory(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location))

            Dim rkApp As RegistryKey = Nothing

            ' read resource for future use
            Strings.Initialize("Strings", My.Computer.FileSystem.CurrentDirectory)


            ' get Culture
            rkApp = Registry.LocalMachine.OpenSubKey(Constants.Constants.END_USER_PRO_SETTINGS_SUBKEY)
            ' If the settings key does not exist, Utils.culture keeps whatever value it already
            ' had.
            If Not rkApp Is Nothing Then
                ' GetValue returns the empty-string default when the value is missing. The culture
                ' step below is then skipped.
                Utils.culture = CType(rkApp.GetValue(CULTURE_KEY, String.Empty), String)
                rkApp.Close()
            End If

            ' An empty culture name leaves the thread on the operating system's culture.
            If Not Utils.culture = String.Empty Then
                Dim ci As CultureInfo
                ' GetCultureInfo throws for an unknown culture name. The empty Catch lets a bad
                ' registry value fall back to the default culture instead of aborting startup.
                Try
                    ci = CultureInfo.GetCultureInfo(Utils.culture)
                    If Not ci Is Nothing Then
                        System.Threading.Thread.CurrentThread.CurrentCulture = ci
                        System.Threading.Thread.CurrentThread.CurrentUICulture = ci
                    End If

                Catch ex As Exception
                End Try
            End If

            ' single instance
            Dim CurrentModule As String = Process.GetCurrentProcess.MainModule.ModuleName
            ' GetProcessesByName expects the name without ".exe", so the extension is stripped
            ' from the main module's file name.
            Dim Process_Name As String = System.IO.Path.GetFileNameWithoutExtension(CurrentModule)
            ' Obtain all processes whose main module filename matches current main module filename.
            Dim procs As Process() = Process.GetProcessesByName(Process_Name)
            ' The returned list includes this process. A count above one therefore means another
            ' copy is running. End stops this one at once, without running form closing events.
            If procs.Length > 1 Then
                ' Display message.
                MessageBox.Show(String.Format(Strings.GetString(Strings.PREVIOUS_INSTANCE), Strings.GetString(Strings.APPLICATION_NAME)), Strings.GetString(Strings.APPLICATION_NAME), MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Close the process.
                End
            End If

            ' Hide debug menu
            Me.mnuDebug.Visible = False

            ' save Title
            Me.myTitle = Me.Text

            ' init Utils
            Utils.Initialize()

            ' Set phone radio buttons
            Select Case Utils.currentPhone
                ' The debug radio items mirror Utils.currentPhone. Any value other than Japan or
                ' UBSD is shown as BSSD, matching the Case Else in LoadPhoneImage.
                Case Utils.PhoneType.Japan
                    Me.mnuDebug_Japan.Checked = True
                Case Utils.PhoneType.UBSD
                    Me.mnuDebug_UBSD.Checked = True
                Case Else
                    ' BSSD
                    Me.mnuDebug_BSSD.Checked = True
            End Select

            ' Links Handler
            Me.LinksHandler = New LinksHandler.LinksHandler(Me.mnuLinks, Strings.GetString(Strings.APPLICATION_NAME))

            ' Get border width and titlebar height
            Me.borderWidth = CInt(((Me.Width - Me.ClientSize.Width) / 2))
            ' Example: Width 816 with ClientSize.Width 800 gives borderWidth 8. Height 639 with
            ' ClientSize.Height 600 then gives titlebarHeight 639 - (600 + 16) = 23.
            Me.titlebarHeight = Me.Height - (Me.ClientSize.Height + (Me.borderWidth * 2))

            ' Get DPI
            Dim formGraphics As Graphics = Me.CreateGraphics
            ' CreateGraphics returns a device context that must be released, hence the Dispose
            ' right after reading DpiX.
            Me.dpi = CInt(formGraphics.DpiX)
            formGraphics.Dispose()

            ' If any connection data is missing, process setup
            If IPAddress = String.Empty Or Port = String.Empty Or userID = String.Empty Or Password = String.Empty Or ThisPhone.Extension = String.Empty Then
                ' If any one of the five connection values is empty, the setup dialog is shown
                ' before the OMLib object exists.
                Me.HandleSetup()
            End If

            ' Instance and OM lib
            Me.om = New OandM.OMLib
            ' Set results (register, set name, set keys, set language) all arrive through
            ' MySetCallback. Name and key downloads have their own handlers below.
            AddHandler Me.om.OnSetResult, AddressOf Me.MySetCallback
            AddHandler Me.om.OnExtensionNameResult, AddressOf Me.OnExtensionNameResult
            AddHandler Me.om.OnProgramKeyResult, AddressOf Me.OnProgramKeyResult


            ' Load phone image
            Me.LoadPhoneImage()


            ' Attempt to go online (register first)
            If Not Utils.RunningOffline Then
                ' The usual start pattern: stop the timer, choose the request state, start the
                ' timer. The first tick after the interval then calls Register.
                Me.tmrOM.Stop()
                Me.currentOM_State = OM_STATES.REGISTER
                Me.tmrOM.Start()
            Else
                ' When offline, RefreshPhone only rebuilds and relabels the phone from local data.
                Me.RefreshPhone()
            End If

        Catch ex As Exception
            ' Any failure here is only logged, so the form can still open with whatever steps had
            ' completed.
            Utils.Log("frmMain_Load: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+Alt+right-click on the menu bar reveals the hidden debug menu. The phone is reloaded
    ''' because LoadPhoneImage sizes the form from the debug menu's bounds.
    ''' </summary>
    Private Sub MenuStrip1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuStrip1.MouseUp

        Try
            ' show debug menu ( ctrl-alt right click )
            If e.Button = Windows.Forms.MouseButtons.Right And (Control.ModifierKeys And Keys.Alt) = Keys.Alt And (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                Me.mnuDebug.Visible = True
                Me.LoadPhoneImage()
                Me.UpdatePhoneControl()
            End If

        Catch ex As Exception
            Utils.Log("MenuStrip1_MouseUp: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' The three phone-type handlers always set the check marks. They rebuild the phone only when
    ''' the type actually changes, so picking the current type again costs nothing.
    ''' </summary>
    Private Sub mnuDebug_BSSD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDebug_BSSD.Click
        Try

            ' Set phone type
            Me.mnuDebug_BSSD.Checked = True
            Me.mnuDebug_Japan.Checked = False
            Me.mnuDebug_UBSD.Checked = False

            If Not Utils.currentPhone = Utils.PhoneType.BSSD Then
                Utils.currentPhone = Utils.PhoneType.BSSD
                Me.LoadPhoneImage()
                Me.UpdatePhoneControl()
            End If

        Catch ex As Exception
            Utils.Log("mnuDebug_BSSD_Click: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Resets the phone to a new Phone but keeps the extension number, which also becomes the
    ''' displayed name. Nothing is sent to the server; only the drawing is refreshed.
    ''' </summary>
    Private Sub mnuDebug_Default_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDebug_Default.Click

        Try
            Dim extension As String = Utils.ThisPhone.Extension

            Utils.ThisPhone = New Phone
            Utils.ThisPhone.Extension = extension
            Utils.ThisPhone.ExtensionName = extension

            Me.UpdatePhoneControl()

        Catch ex As Exception
            Utils.Log("mnuDebug_Default_Click: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Hiding the debug menu changes the menu width used for form sizing, so the phone is reloaded
    ''' as well.
    ''' </summary>
    Private Sub mnuDebug_Hide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDebug_Hide.Click

        Try
            ' Hide debug menu
            Me.mnuDebug.Visible = False
            Me.LoadPhoneImage()
            Me.UpdatePhoneControl()

        Catch ex As Exception
            Utils.Log("mnuDebug_Hide_Click: " & ex.Message)

        End Try

    End Sub

    Private Sub mnuDebug_Japan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDebug_Japan.Click
        Try

            ' Set phone type
            Me.mnuDebug_BSSD.Checked = False
            Me.mnuDebug_Japan.Checked = True
            Me.mnuDebug_UBSD.Checked = False

            If Not Utils.currentPhone = Utils.PhoneType.Japan Then
                Utils.currentPhone = Utils.PhoneType.Japan
                Me.LoadPhoneImage()
                Me.UpdatePhoneControl()
            End If

        Catch ex As Exception
            Utils.Log("mnuDebug_Japan_Click: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Online, this restarts the full name-and-keys download. Offline, it only redraws.
    ''' </summary>
    Private Sub mnuDebug_Refresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDebug_Refresh.Click

        Try
            ' Request refresh
            Me.RefreshPhone()

        Catch ex As Exception
            Utils.Log("mnuDebug_Refresh_Click: " & ex.Message)

        End Try

    End Sub

    Private Sub mnuDebug_UBSD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDebug_UBSD.Click
        Try

            ' Set phone type
            Me.mnuDebug_BSSD.Checked = False
            Me.mnuDebug_Japan.Checked = False
            Me.mnuDebug_UBSD.Checked = True

            If Not Utils.currentPhone = Utils.PhoneType.UBSD Then
                Utils.currentPhone = Utils.PhoneType.UBSD
                Me.LoadPhoneImage()
                Me.UpdatePhoneControl()
            End If

        Catch ex As Exception
            Utils.Log("mnuDebug_UBSD_Click: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Application.Exit closes all forms and lets their closing events run.
    ''' </summary>
    Private Sub mnuFile_Exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFile_Exit.Click

        Try
            Application.Exit()

        Catch ex As Exception
            Utils.Log("mnuFile_Exit_Click: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Printing is a single page. printableTemplate_PrintPage does all the drawing once the user
    ''' confirms the print dialog.
    ''' </summary>
    Private Sub mnuFile_Print_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFile_Print.Click

        Try
            Dim printDoc As New PrintDocument
            AddHandler printDoc.PrintPage, AddressOf printableTemplate_PrintPage
            Dim printDialog As New PrintDialog
            printDialog.Document = printDoc
            If printDialog.ShowDialog() = DialogResult.OK Then
                ' The document name shown in the print queue is the TEMPLATE_TITLE resource
                ' formatted with the extension number.
                Dim docName As String = String.Format(Strings.GetString(Strings.TEMPLATE_TITLE), Utils.ThisPhone.Extension)
                printDoc.DocumentName = docName
                printDoc.Print()
            End If

        Catch ex As Exception
            Utils.Log("mnuFile_Print_Click: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Loads a saved key template and makes it the current phone. Online, it pushes the template to
    ''' the server: UPLOAD_NAME, then on success UPLOAD_FUNCTIONS, then a full refresh. Offline, it
    ''' only redraws.
    ''' </summary>
    Private Sub mnuFile_Restore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFile_Restore.Click

        Try
            Dim ofd As New OpenFileDialog
            ofd.InitialDirectory = Utils.userDir & Strings.GetString(Strings.TEMPLATE_DIRECTORY)
            ofd.DefaultExt = Strings.GetString(Strings.DOT_DAT)
            ofd.Filter = Strings.GetString(Strings.DAT_FILES)
            ofd.RestoreDirectory = True
            Dim dres As DialogResult = ofd.ShowDialog(Me)
            If dres = Windows.Forms.DialogResult.OK Then
                ' Choosing the file that was last saved or restored is ignored, so reselecting it
                ' neither reloads nor re-uploads.
                If Not Utils.currentFile = ofd.FileName Then
                    Dim formatter As BinaryFormatter = New BinaryFormatter()
                    ' The binder limits which types the file may produce. Any other type raises
                    ' SerializationException, which is caught and logged below.
                    formatter.Binder = New TemplateBinder()
                    ' FileMode.Open throws if the file has vanished. The error is logged and the
                    ' current phone is left as it was.
                    Using stream As FileStream = New FileStream(ofd.FileName, FileMode.Open)
                        ' If the root object is not a Phone, CType throws before the assignment,
                        ' so ThisPhone is only replaced on a successful read.
                        Utils.ThisPhone = CType(formatter.Deserialize(stream), Phone)
                    End Using
                    ' Recorded only after a successful read, so a failed restore can be retried
                    ' with the same file.
                    Utils.currentFile = ofd.FileName

                    If Not Utils.RunningOffline Then
                        Me.tmrOM.Stop()
                        Me.currentOM_State = OM_STATES.UPLOAD_NAME
                        Me.tmrOM.Start()
                    Else
                        Me.RefreshPhone()
                    End If


                End If

            End If

        Catch ex As Exception
            Utils.Log("mnuFile_Restore_Click: " & ex.Message)

        End Try


    End Sub

    ''' <summary>
    ''' Serializes the whole current Phone to a template file, suggesting the extension number as
    ''' the file name.
    ''' </summary>
    Private Sub mnuFile_Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFile_Save.Click

        Try
            Dim sfd As New SaveFileDialog
            sfd.InitialDirectory = Utils.userDir & Strings.GetString(Strings.TEMPLATE_DIRECTORY)
            sfd.FileName = Utils.ThisPhone.Extension
            sfd.DefaultExt = Strings.GetString(Strings.DOT_DAT)
            sfd.Filter = Strings.GetString(Strings.DAT_FILES)
            sfd.RestoreDirectory = True
            Dim dres As DialogResult = sfd.ShowDialog(Me)
            If dres = Windows.Forms.DialogResult.OK Then
                Dim formatter As BinaryFormatter = New BinaryFormatter()
                ' FileMode.Create overwrites an existing file of the same name.
                Using stream As FileStream = New FileStream(sfd.FileName, FileMode.Create)
                    formatter.Serialize(stream, Utils.ThisPhone)
                End Using
                ' Remembering the path makes a later Restore of this same file a no-op.
                Utils.currentFile = sfd.FileName
            End If

        Catch ex As Exception
            Utils.Log("mnuFile_Save_Click: " & ex.Message)

        End Try

    End Sub

    Private Sub mnuHelp_About_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp_About.Click

        Try
            MsgBox(Strings.GetString(Strings.VERSION) & Application.ProductVersion & ReleaseCandidate & vbCrLf & Strings.GetString(Strings.COPYRIGHT_NOTICE), MsgBoxStyle.Information, String.Format(Strings.GetString(Strings.ABOUT), Strings.GetString(Strings.APPLICATION_NAME)))

        Catch ex As Exception
            Utils.Log("mnuHelp_About_Click: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Opens the compiled help file through the configured help program. If no help program is
    ''' configured, an explanatory message is shown instead.
    ''' </summary>
    Private Sub mnuHelp_Contents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp_Contents.Click
        Try
            If Utils.HelpEngine.Length = 0 Then

                MessageBox.Show(Strings.GetString(Strings.FRMMAIN_MNUHLPCNTSCLICK_MSGBOX), Strings.GetString(Strings.APPLICATION_NAME), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Else

                ' The command line is the help program followed by a quoted path: the working
                ' directory set at load, then the application name with ".chm". The quotes keep
                ' paths that contain spaces together.
                Shell(Utils.HelpEngine & " """ & My.Computer.FileSystem.CurrentDirectory & "\" & Strings.GetString(Strings.APPLICATION_NAME) & ".chm""", AppWinStyle.MaximizedFocus)

            End If

        Catch ex As Exception
            Utils.Log("mnuHelp_Contents_Click: " & ex.Message)

        End Try
    End Sub


    ''' <summary>
    ''' Edits the extension's display name. The drawing changes at once. Online, SET_NAME is queued,
    ''' and its success callback shows a confirmation and re-downloads from the server.
    ''' </summary>
    Private Sub mnuProgram_ExtensionName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProgram_ExtensionName.Click

        Try
            Dim nameForm As New frmName
            nameForm.ExtensionName = Utils.ThisPhone.ExtensionName
            Dim dres As DialogResult = nameForm.ShowDialog

            If (dres = Windows.Forms.DialogResult.OK) Then
                If Not (Utils.ThisPhone.ExtensionName = nameForm.ExtensionName) Then
                    Utils.ThisPhone.ExtensionName = nameForm.ExtensionName
                    If Not Me.phoneControl Is Nothing Then
                        ' The phone drawing is updated before the server confirms. A failed set
                        ' therefore leaves the new name on screen.
                        CType(Me.phoneControl, PhoneProgram.IPhoneControl).SetName(Utils.ThisPhone.Extension, Utils.ThisPhone.ExtensionName)
                    End If
                    If Not Utils.RunningOffline Then
                        Me.tmrOM.Stop()
                        Me.currentOM_State = OM_STATES.SET_NAME
                        Me.tmrOM.Start()
                    Else
                        Me.RefreshPhone()
                    End If
                End If
            End If
            ' Forms shown with ShowDialog are not disposed when closed, so the dialog is disposed
            ' explicitly.
            nameForm.Dispose()

        Catch ex As Exception
            Utils.Log("mnuProgram_ExtensionName_Click: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Changes the phone's display language. The readable LanguageName comes from the string
    ''' resource keyed by the enum member's name.
    ''' </summary>
    Private Sub mnuProgram_Language_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProgram_Language.Click

        Try
            Dim LanguageForm As New frmLanguage
            LanguageForm.Language = Utils.ThisPhone.Language

            Dim res As DialogResult = LanguageForm.ShowDialog()
            If res = Windows.Forms.DialogResult.OK Then
                If Not Utils.ThisPhone.Language = LanguageForm.Language Then
                    Utils.ThisPhone.Language = LanguageForm.Language
                    ' LanguageForm.Language.ToString() gives the member name, which is used
                    ' directly as a resource key. The printout's language line depends on this
                    ' lookup.
                    Utils.ThisPhone.LanguageName = Strings.GetString(LanguageForm.Language.ToString())
                    If Not Utils.RunningOffline Then
                        Me.tmrOM.Stop()
                        Me.currentOM_State = OM_STATES.SET_LANGUAGE
                        Me.tmrOM.Start()
                    Else
                        Me.RefreshPhone()
                    End If
                End If
            End If
            LanguageForm.Dispose()

        Catch ex As Exception
            Utils.Log("mnuProgram_Language_Click: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Lets the user change connection data or switch to offline at any time, using the same dialog
    ''' as first start.
    ''' </summary>
    Private Sub mnuTools_Setup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTools_Setup.Click

        Try
            ' set setup
            Me.HandleSetup()

        Catch ex As Exception
            Utils.Log("mnuTools_Setup_Click: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' The three key-count handlers follow one pattern: set the check marks, and rebuild the phone
    ''' only when the count changes. Rebuilding creates a control with the new count and relabels
    ''' it.
    ''' </summary>
    Private Sub mnuView_12Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView_12Button.Click

        Try

            '  set checks
            Me.mnuView_12Button.Checked = True
            Me.mnuView_24Button.Checked = False
            Me.mnuView_6Button.Checked = False

            ' set buttons number
            If Not Me.buttonCount = 12 Then
                Me.buttonCount = 12
                Me.LoadPhoneImage()
                Me.UpdatePhoneControl()
            End If

        Catch ex As Exception
            Utils.Log("mnuView_12Button_Click: " & ex.Message)

        End Try

    End Sub

    Private Sub mnuView_24Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView_24Button.Click

        Try

            '  set checks
            Me.mnuView_12Button.Checked = False
            Me.mnuView_24Button.Checked = True
            Me.mnuView_6Button.Checked = False

            ' set buttons number
            If Not Me.buttonCount = 24 Then
                Me.buttonCount = 24
                Me.LoadPhoneImage()
                Me.UpdatePhoneControl()
            End If

        Catch ex As Exception
            Utils.Log("mnuView_24Button_Click: " & ex.Message)

        End Try

    End Sub

    Private Sub mnuView_6Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView_6Button.Click

        Try
            '  set checks
            Me.mnuView_12Button.Checked = False
            Me.mnuView_24Button.Checked = False
            Me.mnuView_6Button.Checked = True

            ' set buttons number
            If Not Me.buttonCount = 6 Then
                Me.buttonCount = 6
                Me.LoadPhoneImage()
                Me.UpdatePhoneControl()
            End If

        Catch ex As Exception
            Utils.Log("mnuView_6Button_Click: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Toggles the add-on module. The phone control is rebuilt because its constructor takes the
    ''' add-on flag.
    ''' </summary>
    Private Sub mnuView_AddonModule_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView_AddonModule.Click

        Try

            ' toggle checkmark
            Me.mnuView_AddonModule.Checked = Not Me.mnuView_AddonModule.Checked

            ' get setting
            Me.withAddOnModule = Me.mnuView_AddonModule.Checked

            ' load phone and update
            Me.LoadPhoneImage()
            Me.UpdatePhoneControl()

        Catch ex As Exception
            Utils.Log("mnuView_AddonModule_Click: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' One-shot timer: it stops itself, restores a white background, and rebuilds and relabels the
    ''' phone.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            Me.Timer1.Stop()
            Me.BackColor = Color.White
            Me.LoadPhoneImage()
            Me.UpdatePhoneControl()

        Catch ex As Exception
            Utils.Log("Timer1_Tick: " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the clock shown on the phone display on every tick, once a phone control exists.
    ''' </summary>
    Private Sub tmrClock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrClock.Tick
        Try
            If Not Me.phoneControl Is Nothing Then
                CType(Me.phoneControl, PhoneProgram.IPhoneControl).SetTime()
            End If

        Catch ex As Exception
            Utils.Log("tmrClock_Tick: " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Drives the OMLib exchange. Each request state makes one call. On success the state moves to
    ''' its WAIT_ state and the timer restarts. On failure the state returns to IDLE after a
    ''' message. Only the register, name and key-download waits count ticks and time out.
    ''' </summary>
    Private Sub tmrOM_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrOM.Tick
        ' Static, so it keeps its value between ticks. Every state that starts a wait resets it to
        ' zero, so each wait starts a fresh count.
        Static loopCount As Integer = 0

        Try
            ' Stopping first keeps the timer quiet while a blocking MsgBox or OMLib call runs.
            ' Every branch that needs another tick starts the timer again itself.
            Me.tmrOM.Stop()
            Dim rc As Integer = 1
            Dim MsgTxt As String = String.Empty

            Select Case Me.currentOM_State
                Case OM_STATES.REGISTER
                    ' Register sends the stored address, port, destination and credentials. The
                    ' third argument is always False here.
                    rc = Me.om.Register(Utils.IPAddress, Utils.Port, False, CUInt(Utils.OM_Destination), Utils.UserID, Utils.Password)

                    ' A failed register goes back to IDLE and, through AbortDownload, marks the
                    ' program offline, so later edits stay local.
                    If Not rc = OMLib.OM_OK Then
                        Me.currentOM_State = OM_STATES.IDLE
                        MsgTxt = FormatErrorMsg(Strings.FUNCTION_REGISTER, rc)
                        MsgBox(MsgTxt)
                        Utils.Log(MsgTxt)
                        Me.AbortDownload()
                    Else
                        ' set wait cursor
                        Me.Cursor = Cursors.WaitCursor

                        ' The timeout counter restarts for this wait. MySetCallback's
                        ' WAIT_REGISTER branch then starts the download through RefreshPhone.
                        loopCount = 0
                        Me.currentOM_State = OM_STATES.WAIT_REGISTER
                        Me.tmrOM.Start()
                    End If

                Case OM_STATES.REQUEST_FUNCTIONS
                    ' The key list arrives through OnProgramKeyResult, which ends the download
                    ' chain.
                    rc = Me.om.GetProgrammableKeys(Utils.ThisPhone.Extension)

                    If Not rc = OMLib.OM_OK Then
                        Me.currentOM_State = OM_STATES.IDLE
                        MsgTxt = FormatErrorMsg(Strings.FUNCTION_GETPROGRAMMABLEKEYS, rc)
                        MsgBox(MsgTxt)
                        Utils.Log(MsgTxt)
                        Me.AbortDownload()
                    Else
                        ' set wait cursor
                        Me.Cursor = Cursors.WaitCursor

                        loopCount = 0
                        Me.currentOM_State = OM_STATES.WAIT_FUNCTIONS
                        Me.tmrOM.Start()
                    End If

                Case OM_STATES.REQUEST_NAME
                    ' The name arrives through OnExtensionNameResult, which chains on to
                    ' REQUEST_FUNCTIONS.
                    rc = Me.om.GetExtensionName(Utils.ThisPhone.Extension)

                    If Not rc = OMLib.OM_OK Then
                        Me.currentOM_State = OM_STATES.IDLE
                        MsgTxt = FormatErrorMsg(Strings.FUNCTION_GETEXTENSIONNAME, rc)
                        MsgBox(MsgTxt)
                        Utils.Log(MsgTxt)
                        Me.AbortDownload()
                    Else
                        ' set wait cursor
                        Me.Cursor = Cursors.WaitCursor

                        loopCount = 0
                        Me.currentOM_State = OM_STATES.WAIT_NAME
                        Me.tmrOM.Start()
                    End If

                Case OM_STATES.SET_FUNCTION
                    ' Only the key just edited is sent, as a one-element array. CurrentButton is
                    ' 1-based, so button 5 reads FunctionButtons(4).
                    Dim bDefs(0) As ButtonDef
                    Dim bDef As New ButtonDef
                    bDef.ButtonNo = CUInt(Utils.ThisPhone.FunctionButtons(Utils.ThisPhone.CurrentButton - 1).ButtonNumber)
                    bDef.FunctionNo = Utils.ThisPhone.FunctionButtons(Utils.ThisPhone.CurrentButton - 1).FunctionCode
                    bDef.ExpansionData = Utils.ThisPhone.FunctionButtons(Utils.ThisPhone.CurrentButton - 1).ExpansionData
                    ' An empty FunctionName is sent, so only the button number, function code and
                    ' expansion data describe the key.
                    bDef.FunctionName = String.Empty
                    bDefs(0) = bDef
                    rc = Me.om.SetProgrammableKeys(Utils.ThisPhone.Extension, bDefs)

                    ' A failed single-key or language or name set only returns to IDLE.
                    ' RunningOffline is left unchanged, unlike register or download failures.
                    If Not rc = OMLib.OM_OK Then
                        Me.currentOM_State = OM_STATES.IDLE
                        MsgTxt = FormatErrorMsg(Strings.FUNCTION_SETPROGRAMMABLEKEYS, rc)
                        MsgBox(MsgTxt)
                        Utils.Log(MsgTxt)
                    Else
                        ' set wait cursor
                        Me.Cursor = Cursors.WaitCursor

                        loopCount = 0
                        Me.currentOM_State = OM_STATES.WAIT_SET_FUNCTION
                        Me.tmrOM.Start()
                    End If

                Case OM_STATES.SET_LANGUAGE
                    ' The language enum's numeric value is what the server receives.
                    rc = Me.om.SetDisplayLanguage(Utils.ThisPhone.Extension, CUInt(Utils.ThisPhone.Language))

                    If Not rc = OMLib.OM_OK Then
                        Me.currentOM_State = OM_STATES.IDLE
                        MsgTxt = FormatErrorMsg(Strings.FUNCTION_SETDISPLAYLANGUAGE, rc)
                        MsgBox(MsgTxt)
                        Utils.Log(MsgTxt)
                    Else
                        ' set wait cursor
                        Me.Cursor = Cursors.WaitCursor

                        loopCount = 0
                        Me.currentOM_State = OM_STATES.WAIT_SET_LANGUAGE
                        Me.tmrOM.Start()
                    End If

                Case OM_STATES.SET_NAME
                    ' Same call as UPLOAD_NAME. The two differ only in the wait state they enter,
                    ' which decides what MySetCallback does next.
                    rc = Me.om.SetExtensionName(Utils.ThisPhone.Extension, Utils.ThisPhone.ExtensionName)

                    If Not rc = OMLib.OM_OK Then
                        Me.currentOM_State = OM_STATES.IDLE
                        MsgTxt = FormatErrorMsg(Strings.FUNCTION_SETEXTENSIONNAME, rc)
                        MsgBox(MsgTxt)
                        Utils.Log(MsgTxt)
                    Else

                        ' set wait cursor
                        Me.Cursor = Cursors.WaitCursor

                        loopCount = 0
                        Me.currentOM_State = OM_STATES.WAIT_SET_NAME
                        Me.tmrOM.Start()
                    End If

                ' Sends every programmable key at once. The first pass counts them so the array
                ' can be sized exactly. The second pass fills it in button order.
                Case OM_STATES.UPLOAD_FUNCTIONS
                    ' count programmable functions
                    Dim fidx As Integer = 0
                    Dim ncnt As Integer = 0
                    For fidx = 1 To Utils.MAX_BUTTONS
                        If Utils.ThisPhone.FunctionButtons(fidx - 1).Programmable = True Then
                            ncnt = ncnt + 1
                        End If
                    Next

                    ' upload if functions exist
                    If (ncnt > 0) Then
                        ' VB array bounds are inclusive, so bDefs(ncnt - 1) holds ncnt entries.
                        ' Example: if only buttons 2, 5 and 9 are programmable, they land in
                        ' bDefs(0), bDefs(1) and bDefs(2).
                        Dim bDefs(ncnt - 1) As ButtonDef
                        ncnt = 0
                        For fidx = 1 To Utils.MAX_BUTTONS
                            If Utils.ThisPhone.FunctionButtons(fidx - 1).Programmable Then
                                Dim bDef As New ButtonDef
                                bDef.ButtonNo = CUInt(Utils.ThisPhone.FunctionButtons(fidx - 1).ButtonNumber)
                                bDef.FunctionNo = Utils.ThisPhone.FunctionButtons(fidx - 1).FunctionCode
                                bDef.ExpansionData = Utils.ThisPhone.FunctionButtons(fidx - 1).ExpansionData
                                bDef.FunctionName = String.Empty
                                bDefs(ncnt) = bDef
                                ncnt = ncnt + 1
                            End If
                        Next
                        rc = Me.om.SetProgrammableKeys(Utils.ThisPhone.Extension, bDefs)

                        If Not rc = OMLib.OM_OK Then
                            Me.currentOM_State = OM_STATES.IDLE
                            MsgTxt = FormatErrorMsg(Strings.FUNCTION_SETPROGRAMMABLEKEYS, rc)
                            MsgBox(MsgTxt)
                            Utils.Log(MsgTxt)
                        Else
                            ' set wait cursor
                            Me.Cursor = Cursors.WaitCursor

                            loopCount = 0
                            Me.currentOM_State = OM_STATES.WAIT_UPLOAD_FUNCTIONS
                            Me.tmrOM.Start()
                        End If
                    Else
                        Me.currentOM_State = OM_STATES.IDLE
                    End If

                ' First step of a restore. MySetCallback's WAIT_UPLOAD_NAME branch starts
                ' UPLOAD_FUNCTIONS once the name is accepted.
                Case OM_STATES.UPLOAD_NAME
                    rc = Me.om.SetExtensionName(Utils.ThisPhone.Extension, Utils.ThisPhone.ExtensionName)

                    If Not rc = OMLib.OM_OK Then
                        Me.currentOM_State = OM_STATES.IDLE
                        MsgTxt = FormatErrorMsg(Strings.FUNCTION_SETEXTENSIONNAME, rc)
                        MsgBox(MsgTxt)
                        Utils.Log(MsgTxt)
                    Else

                        ' set wait cursor
                        Me.Cursor = Cursors.WaitCursor

                        loopCount = 0
                        Me.currentOM_State = OM_STATES.WAIT_UPLOAD_NAME
                        Me.tmrOM.Start()
                    End If

                ' Only these three waits are counted. In the other WAIT_ states a tick just leaves
                ' the timer stopped until the callback arrives.
                Case OM_STATES.WAIT_FUNCTIONS, OM_STATES.WAIT_NAME, OM_STATES.WAIT_REGISTER
                    loopCount = loopCount + 1

                    ' The limit is counted in ticks, so the real wait is Utils.TIMEOUT times the
                    ' tmrOM interval. On timeout the cursor is restored and the program goes
                    ' offline.
                    If loopCount = Utils.TIMEOUT Then
                        loopCount = 0
                        ' The message is built before the state is reset, so it names the state
                        ' that timed out.
                        MsgTxt = String.Format(Strings.GetString(Strings.OM_TIMEOUT), Me.currentOM_State.ToString)
                        Me.currentOM_State = OM_STATES.IDLE
                        Me.Cursor = Me.myCursor
                        MsgBox(MsgTxt)
                        Utils.Log(MsgTxt)
                        Me.AbortDownload()
                    Else
                        Me.tmrOM.Start()
                    End If

            End Select


        Catch ex As Exception
            Utils.Log("tmrOM_Tick: " & ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Handles OnSetResult for register and every set call. It reports failures by function id and
    ''' moves a successful chain to its next step according to the current wait state.
    ''' </summary>
    Friend Sub MySetCallback(ByVal rc As Integer, ByVal funcId As Integer)
        Try
            ' InvokeRequired required compares the thread ID of the
            ' calling thread to the thread ID of the creating thread.
            ' If these threads are different, it returns true.
            If Me.InvokeRequired Then
                ' OMLib may raise the event on another thread. Invoke re-enters this method on the
                ' UI thread with the same arguments, so the form and timer are only touched there.
                Dim d As New OandM.OMLib.SetCallback(AddressOf MySetCallback)
                Me.Invoke(d, New Object() {rc, funcId})
            Else
                Me.tmrOM.Stop()
                ' restore cursor
                Me.Cursor = Me.myCursor

                Dim funcName As String = String.Empty
                Dim logFunctionId As Boolean = False
                Dim MsgTxt As String

                If Not rc = OMLib.OM_OK Then

                    ' Maps the function id OMLib reports to the resource key of that function's
                    ' name. An unrecognised id gets a generic name, and the raw id is logged as
                    ' well.
                    Select Case funcId
                        Case 11
                            funcName = Strings.FUNCTION_REGISTER
                        Case 61
                            funcName = Strings.FUNCTION_GETEXTENSIONNAME
                        Case 62
                            funcName = Strings.FUNCTION_SETEXTENSIONNAME
                        Case 71
                            funcName = Strings.FUNCTION_GETPROGRAMMABLEKEYS
                        Case 72
                            funcName = Strings.FUNCTION_SETPROGRAMMABLEKEYS
                        Case 192
                            funcName = Strings.FUNCTION_SETDISPLAYLANGUAGE
                        Case Else
                            funcName = Strings.FUNCTION_UNKNOWN
                            logFunctionId = True
                    End Select

                    MsgTxt = FormatErrorMsg(funcName, rc)
                    MsgBox(MsgTxt)
                    Utils.Log(MsgTxt)
                    If (logFunctionId) Then
                        Utils.Log("function id = " & funcId)
                    End If

                    ' error termination functions - reset state
                    Select Case Me.currentOM_State
                        ' Only a failed name download or register drops to offline. Other failures
                        ' just end in IDLE.
                        Case OM_STATES.WAIT_NAME, OM_STATES.WAIT_REGISTER
                            Me.AbortDownload()
                    End Select

                    Me.currentOM_State = OM_STATES.IDLE
                Else

                    ' process success responses
                    Select Case Me.currentOM_State
                        ' After a name wait succeeds, only the drawing is updated. The state stays
                        ' WAIT_NAME and the timer stays stopped.
                        Case OM_STATES.WAIT_NAME
                            If Not Me.phoneControl Is Nothing Then
                                CType(Me.phoneControl, PhoneProgram.IPhoneControl).SetName(Utils.ThisPhone.Extension, Utils.ThisPhone.ExtensionName)
                            End If
                        Case OM_STATES.WAIT_REGISTER
                            ' RefreshPhone sets the state to REQUEST_NAME itself, starting the
                            ' download after registration.
                            Me.RefreshPhone()
                        Case OM_STATES.WAIT_SET_FUNCTION
                            MsgBox(Strings.GetString(Strings.FUNCTION_CHANGED))
                            Me.currentOM_State = OM_STATES.IDLE
                            ' Re-downloading after a key change makes the drawing show what the
                            ' server now holds.
                            Me.RefreshPhone()
                        Case OM_STATES.WAIT_SET_LANGUAGE
                            MsgBox(Strings.GetString(Strings.LANGUAGE_CHANGED))
                            Me.currentOM_State = OM_STATES.IDLE
                        Case OM_STATES.WAIT_SET_NAME
                            MsgBox(Strings.GetString(Strings.NAME_CHANGED))
                            Me.currentOM_State = OM_STATES.IDLE
                            Me.RefreshPhone()
                        Case OM_STATES.WAIT_UPLOAD_NAME
                            ' Name upload done. The keys are uploaded next, on the next tick.
                            Me.currentOM_State = OM_STATES.UPLOAD_FUNCTIONS
                            Me.tmrOM.Start()
                        Case OM_STATES.WAIT_UPLOAD_FUNCTIONS
                            Me.currentOM_State = OM_STATES.IDLE
                            Me.RefreshPhone()
                        Case Else
                            Me.currentOM_State = OM_STATES.IDLE
                    End Select
                End If

            End If
        Catch ex As Exception
            Utils.Log("MySetCallback: " & ex.Message)

        End Try
    End Sub


    ''' <summary>
    ''' Receives a downloaded extension name. On success it stores the name, shows it and moves
    ''' straight to REQUEST_FUNCTIONS. On failure it reports and returns with the timer stopped.
    ''' </summary>
    Friend Sub OnExtensionNameResult(ByVal rc As Integer, ByVal extNo As String, ByVal name As String)
        Try
            ' InvokeRequired required compares the thread ID of the
            ' calling thread to the thread ID of the creating thread.
            ' If these threads are different, it returns true.
            If Me.InvokeRequired Then
                ' ExtNameEvent matches this method's signature, which lets Invoke call it back on
                ' the UI thread.
                Dim d As New OandM.ExtNameEvent(AddressOf OnExtensionNameResult)
                Me.Invoke(d, New Object() {rc, extNo, name})
            Else
                Me.tmrOM.Stop()
                ' restore cursor
                Me.Cursor = Me.myCursor

                If Not rc = OMLib.OM_OK Then
                    Dim msgTxt As String = FormatErrorMsg(Strings.FUNCTION_GETEXTENSIONNAME, rc)
                    MsgBox(msgTxt)
                    Utils.Log(msgTxt)
                    Exit Sub
                End If

                ' The server's name replaces the local one unconditionally.
                Utils.ThisPhone.ExtensionName = name
                If Not Me.phoneControl Is Nothing Then
                    CType(Me.phoneControl, PhoneProgram.IPhoneControl).SetName(Utils.ThisPhone.Extension, Utils.ThisPhone.ExtensionName)
                End If
                Me.currentOM_State = OM_STATES.REQUEST_FUNCTIONS
                Me.tmrOM.Start()
            End If


        Catch ex As Exception
            Utils.Log("OnExtensionNameResult: " & ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Last step of a download. It copies the received key definitions into the phone, matching
    ''' each function code against ButtonFunctions to fill in name and abbreviation, then clears the
    ''' offline flag on success.
    ''' </summary>
    Friend Sub OnProgramKeyResult(ByVal rc As Integer, ByVal extNo As String, ByVal keys() As ButtonDef)
        Try
            ' InvokeRequired required compares the thread ID of the
            ' calling thread to the thread ID of the creating thread.
            ' If these threads are different, it returns true.
            If Me.InvokeRequired Then
                Dim d As New OandM.ProgKeyEvent(AddressOf OnProgramKeyResult)
                Me.Invoke(d, New Object() {rc, extNo, keys})
            Else
                Me.tmrOM.Stop()
                ' The state becomes IDLE before anything else, so the chain ends whether or not
                ' the result is good.
                Me.currentOM_State = OM_STATES.IDLE
                ' restore cursor
                Me.Cursor = Me.myCursor

                If Not rc = OMLib.OM_OK Then
                    Dim msgTxt As String = FormatErrorMsg(Strings.FUNCTION_GETPROGRAMMABLEKEYS, rc)
                    MsgBox(msgTxt)
                    Utils.Log(msgTxt)
                    Me.AbortDownload()
                Else
                    ' The i-th received definition goes into FunctionButtons(i - 1) by position;
                    ' its ButtonNo is not read. Definitions beyond MAX_BUTTONS are dropped by the
                    ' check inside the loop.
                    Dim i As Integer = 0
                    Dim j As Integer = 0
                    Dim fname As String

                    'iterate through button defs
                    For i = 1 To keys.Length

                        ' sanity check button idx
                        If (i > Utils.MAX_BUTTONS) Then
                            Exit For
                        End If

                        ' get function idx
                        For Each fname In [Enum].GetNames(GetType(Utils.FunctionEnum))
                            ' GetNames lists the members in order of value. j stops at the first
                            ' member whose table row has this function code. With no match, j
                            ' keeps the value of the last member parsed, which is why the code is
                            ' compared again before the table is used.
                            j = CType([Enum].Parse(GetType(Utils.FunctionEnum), fname), Integer)
                            ' Members at or above MAX_FUNCTION have no row in ButtonFunctions, so
                            ' they are skipped.
                            If (j < FunctionEnum.MAX_FUNCTION) Then
                                If (ButtonFunctions(j, FUNCTION_CODE_IDX) = keys(i - 1).FunctionNo) Then
                                    Exit For
                                End If
                            End If
                        Next

                        ' load data
                        Utils.ThisPhone.FunctionButtons(i - 1).FunctionCode = keys(i - 1).FunctionNo
                        ' When the server sends no name, the name and abbreviation come from the
                        ' local table. When it does send a name, that name is kept and the
                        ' abbreviation is left as it was.
                        If keys(i - 1).FunctionName = String.Empty Then
                            If (j < FunctionEnum.MAX_FUNCTION) Then
                                If ButtonFunctions(j, FUNCTION_CODE_IDX) = keys(i - 1).FunctionNo Then
                                    Utils.ThisPhone.FunctionButtons(i - 1).FunctionName = ButtonFunctions(j, FUNCTION_NAME_IDX)
                                    Utils.ThisPhone.FunctionButtons(i - 1).FunctionAbbr = ButtonFunctions(j, FUNCTION_ABBREVIATION_IDX)
                                End If

                            End If
                        Else
                            ' set locally
                            Utils.ThisPhone.FunctionButtons(i - 1).FunctionName = keys(i - 1).FunctionName

                        End If

                        ' handle extension fields
                        Select Case j
                            ' Only DSS and speed-dial keys keep expansion data from the server.
                            ' Every other function has it cleared.
                            Case FunctionEnum.FN_DSS, FunctionEnum.FN_SPEED_DIAL
                                ' copy expansion data from phone
                                Utils.ThisPhone.FunctionButtons(i - 1).ExpansionData = keys(i - 1).ExpansionData
                            Case Else
                                Utils.ThisPhone.FunctionButtons(i - 1).ExpansionData = String.Empty
                        End Select
                    Next

                End If

                ' clear offline state once the keys have arrived
                If rc = OMLib.OM_OK Then Utils.RunningOffline = False
                ' On failure AbortDownload has already redrawn. This redraw shows the downloaded
                ' keys and the online text.
                If Not Me.phoneControl Is Nothing Then
                    Me.UpdatePhoneControl()
                End If
            End If


        Catch ex As Exception
            Utils.Log("OnProgramKeyResult: " & ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Marks the program offline and redraws so the phone shows it. Afterwards RefreshPhone and
    ''' every edit stay local until HandleSetup registers again.
    ''' </summary>
    Private Sub AbortDownload()
        Try
            ' reset offline state on error
            Utils.RunningOffline = True
            Me.UpdatePhoneControl()

        Catch ex As Exception
            Utils.Log("AbortDownload: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Opened when a key on the drawn phone is double-clicked. buttonNumber is 1-based. Only
    ''' programmable keys can be edited. After the dialog, the key is updated locally, CurrentButton
    ''' is set for SET_FUNCTION, and the change is sent or just redrawn.
    ''' </summary>
    Private Sub BlfDoubleClickEvent_Handler(ByVal buttonNumber As Integer)
        Try
            If Utils.ThisPhone.FunctionButtons(buttonNumber - 1).Programmable Then
                Dim frmBtn As New frmButton
                frmBtn.ButtonNumber = buttonNumber
                frmBtn.FunctionCode = Utils.ThisPhone.FunctionButtons(buttonNumber - 1).FunctionCode
                frmBtn.ExpansionData = Utils.ThisPhone.FunctionButtons(buttonNumber - 1).ExpansionData

                Dim dres As DialogResult = frmBtn.ShowDialog()
                If dres = Windows.Forms.DialogResult.OK Then

                    ' SET_FUNCTION reads CurrentButton to choose which key to send, so it must be
                    ' set before the state change below.
                    Utils.ThisPhone.CurrentButton = buttonNumber
                    Utils.ThisPhone.FunctionButtons(buttonNumber - 1).FunctionCode = frmBtn.FunctionCode
                    Utils.ThisPhone.FunctionButtons(buttonNumber - 1).FunctionName = frmBtn.FunctionName
                    Utils.ThisPhone.FunctionButtons(buttonNumber - 1).ExpansionData = frmBtn.ExpansionData

                    ' set function code name
                    Dim ndx As Integer = 0
                    ' Finds the abbreviation for the chosen function code, using the same table
                    ' search as the download. If no row matches, the previous abbreviation is
                    ' kept.
                    For Each fname As String In [Enum].GetNames(GetType(Utils.FunctionEnum))
                        ndx = Convert.ToInt32([Enum].Parse(GetType(Utils.FunctionEnum), fname))
                        If (ndx < FunctionEnum.MAX_FUNCTION) Then
                            If ButtonFunctions(ndx, FUNCTION_CODE_IDX) = frmBtn.FunctionCode Then
                                Utils.ThisPhone.FunctionButtons(buttonNumber - 1).FunctionAbbr = ButtonFunctions(ndx, FUNCTION_ABBREVIATION_IDX)
                                Exit For
                            End If
                        End If
                    Next

                    If Not Utils.RunningOffline Then
                        Me.tmrOM.Stop()
                        Me.currentOM_State = OM_STATES.SET_FUNCTION
                        Me.tmrOM.Start()
                    Else
                        Me.RefreshPhone()
                    End If
                End If
            Else
                MsgBox(Strings.GetString(Strings.BUTTON_DENIED))
            End If

        Catch ex As Exception
            Utils.Log("BlfDoubleClickEvent_Handler: " & ex.Message)

        End Try
    End Sub

    Private Sub BlfMouseEnterEvent_Handler(ByVal buttonNumber As Integer, ByVal sender As Object)
        Try
            ' The tooltip is only set when its text differs, so moving over the same key does not
            ' reset it.
            If Not Me.ToolTip1.GetToolTip(CType(sender, Control)) = Utils.ThisPhone.FunctionButtons(buttonNumber - 1).FunctionName Then
                Me.ToolTip1.SetToolTip(CType(sender, Control), Utils.ThisPhone.FunctionButtons(buttonNumber - 1).FunctionName)
            End If

        Catch ex As Exception
            Utils.Log("BlfMouseEnterEvent_Handler: " & ex.Message)

        End Try
    End Sub

    Private Sub BlfMouseLeaveEvent_Handler(ByVal sender As Object)
        Try
            ' Turning the tooltip off and on hides any tip currently shown once the pointer leaves
            ' a key.
            Me.ToolTip1.Active = False
            Me.ToolTip1.Active = True

        Catch ex As Exception
            Utils.Log("BlfMouseLeaveEvent_Handler: " & ex.Message)

        End Try
    End Sub


    ''' <summary>
    ''' Builds the user message for a failed OMLib call. OMfunction is a resource key, such as
    ''' Strings.FUNCTION_REGISTER, and is translated here. Unknown codes get a generic reason. If
    ''' building fails, an empty string is returned.
    ''' </summary>
    Friend Function FormatErrorMsg(ByVal OMfunction As String, ByVal rc As Integer) As String

        Dim ErrorMsg As String = String.Empty

        Try
            Dim LocalErrorMsg As String = String.Empty

            Select Case rc
                Case OMErrorCodes.ParamSetting
                    LocalErrorMsg = Strings.GetString(Strings.INVALID_PARAMETER)
                Case OMErrorCodes.ParamRange
                    LocalErrorMsg = Strings.GetString(Strings.PARAMETER_OUT_OF_RANGE)
                Case OMErrorCodes.NotFound
                    LocalErrorMsg = Strings.GetString(Strings.DATA_NOT_FOUND)
                Case OMErrorCodes.Timeout
                    LocalErrorMsg = Strings.GetString(Strings.TIMEOUT)
                Case OMErrorCodes.NotLogin
                    LocalErrorMsg = Strings.GetString(Strings.LOGIN_FAILURE)
                Case OMErrorCodes.Over
                    LocalErrorMsg = Strings.GetString(Strings.CONNECTION_LIMIT_EXCEEDED)
                Case OMErrorCodes.ProtocolVersion
                    LocalErrorMsg = Strings.GetString(Strings.INCORRECT_PROTOCOL_VERSION)
                Case OMErrorCodes.Destination
                    LocalErrorMsg = Strings.GetString(Strings.INCORRECT_DESTINATION)
                Case OMErrorCodes.CygnusVersion
                    LocalErrorMsg = Strings.GetString(Strings.INCORRECT_CYGNUS_VERSION)
                Case OMErrorCodes.Authority
                    LocalErrorMsg = Strings.GetString(Strings.AUTHORIZATION_ERROR)
                Case OMErrorCodes.Reject
                    LocalErrorMsg = Strings.GetString(Strings.CALLBACK_ERROR)
                Case OMErrorCodes.Server
                    LocalErrorMsg = Strings.GetString(Strings.CYGNUS_ERROR)
                Case OMErrorCodes.ApiInside
                    LocalErrorMsg = Strings.GetString(Strings.API_ERROR)
                Case Else
                    LocalErrorMsg = Strings.GetString(Strings.UNKNOWN_ERROR)
            End Select

            ' FUNCTION_FAILED receives three values: the translated function name, the raw return
            ' code and the translated reason.
            ErrorMsg = String.Format(Strings.GetString(Strings.FUNCTION_FAILED), Strings.GetString(OMfunction), rc, LocalErrorMsg)

        Catch ex As Exception
            Utils.Log("FormatErrorMsg: " & ex.Message)

        End Try

        Return ErrorMsg

    End Function


    ''' <summary>
    ''' Runs the setup dialog pre-filled with current values. Cancel changes nothing. OK stops any
    ''' pending request and applies the extension and offline choice. Online, it saves the
    ''' connection data and registers again.
    ''' </summary>
    Private Sub HandleSetup()
        Try
            Dim setupForm As New frmSetup
            setupForm.Extension = Utils.ThisPhone.Extension
            setupForm.IPAddress = Utils.IPAddress
            setupForm.Password = Utils.Password
            setupForm.Port = Utils.Port
            setupForm.UserID = Utils.UserID

            Dim dres As DialogResult = setupForm.ShowDialog

            If (dres = Windows.Forms.DialogResult.OK) Then
                ' Stopping the timer drops whatever request was pending, so the new settings start
                ' from a clean state.
                Me.tmrOM.Stop()
                Utils.ThisPhone.Extension = setupForm.Extension
                If Not Me.phoneControl Is Nothing Then
                    CType(Me.phoneControl, PhoneProgram.IPhoneControl).SetName(Utils.ThisPhone.Extension, Utils.ThisPhone.ExtensionName)
                End If
                Utils.RunningOffline = setupForm.RunOffline
                ' The debug refresh only makes sense online, so it is disabled offline.
                Me.mnuDebug_Refresh.Enabled = Not Utils.RunningOffline

                If Not Utils.RunningOffline Then
                    Me.currentOM_State = OM_STATES.IDLE
                    Utils.IPAddress = setupForm.IPAddress
                    Utils.Password = setupForm.Password
                    Utils.Port = setupForm.Port
                    Utils.UserID = setupForm.UserID
                    ' Connection values are saved only on the online path. Choosing offline keeps
                    ' the previous ones.
                    Utils.SavePreferences()

                    Me.currentOM_State = OM_STATES.REGISTER
                    Me.tmrOM.Start()
                    Me.Text = Me.myTitle
                Else
                    ' The offline suffix is added to the saved title, so repeated offline choices
                    ' do not stack it.
                    Me.Text = Me.myTitle & Strings.GetString(Strings.OFFLINE)
                End If
            End If
            setupForm.Dispose()

        Catch ex As Exception
            Utils.Log("HandleSetup: " & ex.Message)

        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the phone control for the current type, key count and add-on flag. It replaces the
    ''' old control in Panel1 and resizes the form to fit the phone and the menu bar.
    ''' </summary>
    Private Sub LoadPhoneImage()

        Try

            ' Get border width and titlebar height
            Me.borderWidth = CInt(((Me.Width - Me.ClientSize.Width) / 2))
            Me.titlebarHeight = Me.Height - (Me.ClientSize.Height + (Me.borderWidth * 2))

            ' suspend layout
            Me.SuspendLayout()

            ' The old control's keys are about to be disposed, so their tooltips are dropped
            ' first.
            Me.ToolTip1.RemoveAll()

            Select Case Utils.currentPhone
                Case Utils.PhoneType.Japan
                    ' Each type takes the same two arguments: key count and add-on flag.
                    Me.phoneControl = New PhoneProgram.PhoneJapan(Me.buttonCount, Me.withAddOnModule)

                    ' The events are declared on the concrete classes, so each branch casts to its
                    ' own type to subscribe.
                    AddHandler CType(Me.phoneControl, PhoneProgram.PhoneJapan).BlfDoubleClickEvent, AddressOf BlfDoubleClickEvent_Handler
                    AddHandler CType(Me.phoneControl, PhoneProgram.PhoneJapan).BlfMouseEnterEvent, AddressOf BlfMouseEnterEvent_Handler
                    AddHandler CType(Me.phoneControl, PhoneProgram.PhoneJapan).BlfMouseLeaveEvent, AddressOf BlfMouseLeaveEvent_Handler

                Case Utils.PhoneType.UBSD
                    Me.phoneControl = New PhoneProgram.PhoneUbsd(Me.buttonCount, Me.withAddOnModule)

                    AddHandler CType(Me.phoneControl, PhoneProgram.PhoneUbsd).BlfDoubleClickEvent, AddressOf BlfDoubleClickEvent_Handler
                    AddHandler CType(Me.phoneControl, PhoneProgram.PhoneUbsd).BlfMouseEnterEvent, AddressOf BlfMouseEnterEvent_Handler
                    AddHandler CType(Me.phoneControl, PhoneProgram.PhoneUbsd).BlfMouseLeaveEvent, AddressOf BlfMouseLeaveEvent_Handler

                Case Else
                    Me.phoneControl = New PhoneProgram.PhoneBssd(Me.buttonCount, Me.withAddOnModule)

                    AddHandler CType(Me.phoneControl, PhoneProgram.PhoneBssd).BlfDoubleClickEvent, AddressOf BlfDoubleClickEvent_Handler
                    AddHandler CType(Me.phoneControl, PhoneProgram.PhoneBssd).BlfMouseEnterEvent, AddressOf BlfMouseEnterEvent_Handler
                    AddHandler CType(Me.phoneControl, PhoneProgram.PhoneBssd).BlfMouseLeaveEvent, AddressOf BlfMouseLeaveEvent_Handler

            End Select

            ' Below 120 DPI the image width is used as is. Otherwise it is scaled by 4/3 after
            ' integer division. Example: width 301 gives 301 \ 3 = 100, times 4 = 400.
            If Me.dpi < 120 Then
                Me.phoneControl.Width = Me.phoneControl.BackgroundImage.Width
            Else
                Me.phoneControl.Width = (Me.phoneControl.BackgroundImage.Width \ 3) * 4
            End If

            ' Fill docking makes the phone occupy the whole panel once it is added.
            Me.phoneControl.Dock = DockStyle.Fill
            CType(Me.phoneControl, PhoneProgram.IPhoneControl).SetTime()

            ' Only the first child is disposed; Clear then removes any others from the panel.
            If Me.Panel1.Controls.Count > 0 Then Me.Panel1.Controls(0).Dispose()
            Me.Panel1.Controls.Clear()
            ' The panel takes the new control's client size, which is read before the control is
            ' added to it.
            Me.Panel1.Size = New Size(Me.phoneControl.ClientSize.Width, Me.phoneControl.ClientSize.Height)
            Me.Panel1.Controls.Add(Me.phoneControl)

            ' set form size
            Me.myHeight = Me.Panel1.Height + Me.MenuStrip1.Height + (Me.borderWidth * 2) + Me.titlebarHeight

            ' find form width
            Dim menuRight As Integer = 0
            ' When the debug menu is visible, the form must reach its right edge. When hidden, it
            ' must reach where the menu would start. Either way every visible menu item fits.
            If Me.mnuDebug.Visible = True Then
                menuRight = Me.mnuDebug.Bounds.Right
            Else
                menuRight = Me.mnuDebug.Bounds.Left
            End If

            ' Example: panel width 300, menuRight 400 and border 8 give a form width of 416, with
            ' the panel centred at x = 50.
            If Me.Panel1.Width < menuRight Then
                Me.myWidth = menuRight + (Me.borderWidth * 2)
                Me.Panel1.Location = New Point(CInt(((menuRight - Me.Panel1.Width) / 2)), Me.MenuStrip1.Height)
            Else
                Me.myWidth = Me.Panel1.Width + (Me.borderWidth * 2)
                Me.Panel1.Location = New Point(0, Me.MenuStrip1.Height)
            End If
            ' Height is panel plus menu bar plus both borders plus title bar, so the whole phone
            ' shows below the menu.
            Me.Size = New Size(Me.myWidth, Me.myHeight)

            ' resume layout
            Me.ResumeLayout()

        Catch ex As Exception
            Utils.Log("LoadPhoneImage: " & ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Prints the template as one page. It prints type, extension, name and language lines, then
    ''' one line per key from 1 to buttonCount. With the add-on module it also prints keys 25 to 32
    ''' for BSSD, or 25 to 40 otherwise.
    ''' </summary>
    Private Sub printableTemplate_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try
            Dim font As New Font("Arial", 12)
            Dim lm As Single = e.MarginBounds.Left
            Dim tm As Single = e.MarginBounds.Top
            ' Each line moves down by the font height measured on the printer's Graphics.
            Dim lineheight As Single = font.GetHeight(e.Graphics)

            Dim withAddon As String = String.Empty
            If Me.withAddOnModule Then
                withAddon = Strings.GetString(Strings.WITH_ADD_ON_MODULE)
            End If

            e.Graphics.DrawString(String.Format(Strings.GetString(Strings.PHONE_TYPE), Me.buttonCount, withAddon), font, System.Drawing.Brushes.Black, lm, tm)
            tm += lineheight
            e.Graphics.DrawString(String.Format(Strings.GetString(Strings.EXTENSION), Utils.ThisPhone.Extension), font, System.Drawing.Brushes.Black, lm, tm)
            tm += lineheight
            e.Graphics.DrawString(String.Format(Strings.GetString(Strings.NAME), Utils.ThisPhone.ExtensionName), font, System.Drawing.Brushes.Black, lm, tm)
            tm += lineheight
            e.Graphics.DrawString(String.Format(Strings.GetString(Strings.LANGUAGE), Utils.ThisPhone.LanguageName), font, System.Drawing.Brushes.Black, lm, tm)
            tm += lineheight

            Dim bNum As Integer = 0
            For bNum = 1 To Me.buttonCount
                ' A key shows its function name only if it is programmable and its code differs
                ' from the code in row 0 of ButtonFunctions. Otherwise the name is left blank, but
                ' the expansion data is still printed.
                If Utils.ThisPhone.FunctionButtons(bNum - 1).Programmable And Not Utils.ThisPhone.FunctionButtons(bNum - 1).FunctionCode = Utils.ButtonFunctions(0, Utils.FUNCTION_CODE_IDX) Then
                    e.Graphics.DrawString(String.Format(Strings.GetString(Strings.BUTTON), Utils.ThisPhone.FunctionButtons(bNum - 1).ButtonNumber, Utils.ThisPhone.FunctionButtons(bNum - 1).FunctionName, Utils.ThisPhone.FunctionButtons(bNum - 1).ExpansionData), font, System.Drawing.Brushes.Black, lm, tm)
                Else
                    e.Graphics.DrawString(String.Format(Strings.GetString(Strings.BUTTON), Utils.ThisPhone.FunctionButtons(bNum - 1).ButtonNumber, String.Empty, Utils.ThisPhone.FunctionButtons(bNum - 1).ExpansionData), font, System.Drawing.Brushes.Black, lm, tm)
                End If
                tm += lineheight
            Next

            If Me.withAddOnModule Then
                Dim maxAddon As Integer = 0
                If Utils.currentPhone = Utils.PhoneType.BSSD Then
                    maxAddon = 32
                Else
                    maxAddon = 40
                End If
                ' Add-on lines always start at key 25. With 12 keys and an add-on, keys 13 to 24
                ' are never printed.
                For bNum = 25 To maxAddon
                    ' Add-on lines print the function name without the programmable check used
                    ' above.
                    e.Graphics.DrawString(String.Format(Strings.GetString(Strings.BUTTON), Utils.ThisPhone.FunctionButtons(bNum - 1).ButtonNumber, Utils.ThisPhone.FunctionButtons(bNum - 1).FunctionName, Utils.ThisPhone.FunctionButtons(bNum - 1).ExpansionData), font, System.Drawing.Brushes.Black, lm, tm)
                    tm += lineheight
                Next

            End If
            font.Dispose()

        Catch ex As Exception
            Utils.Log("printableTemplate_PrintPage: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Starts a fresh download when online, or just redraws when offline. RunningOffline is set to
    ''' True while downloading. Only a successful OnProgramKeyResult sets it back, so any abort
    ''' along the way leaves the program offline.
    ''' </summary>
    Private Sub RefreshPhone()

        Try
            If Not Utils.RunningOffline Then
                Me.tmrOM.Stop()
                Utils.RunningOffline = True
                Me.currentOM_State = OM_STATES.REQUEST_NAME
                Me.tmrOM.Start()
            Else
                Me.LoadPhoneImage()
                Me.UpdatePhoneControl()
            End If

        Catch ex As Exception
            Utils.Log("RefreshPhone: " & ex.Message)

        End Try


    End Sub


    ''' <summary>
    ''' Relabels every key and writes the online or offline status on the phone display. It reads
    ''' only local data and never contacts the server.
    ''' </summary>
    Private Sub UpdatePhoneControl()

        Try
            ' Update image
            If Not Me.phoneControl Is Nothing Then
                CType(Me.phoneControl, PhoneProgram.IPhoneControl).SetName(Utils.ThisPhone.Extension, Utils.ThisPhone.ExtensionName)
                ' set functions
                Dim bNum As Integer = 1
                ' All MAX_BUTTONS keys are labelled, not just buttonCount. The phone control
                ' receives labels for keys it may not draw.
                For bNum = 1 To Utils.MAX_BUTTONS
                    If Utils.ThisPhone.FunctionButtons(bNum - 1).Programmable = False Then
                        ' Non-programmable keys show "X". Programmable keys show their
                        ' abbreviation, unless their code equals row 0's code, in which case they
                        ' show nothing.
                        CType(Me.phoneControl, PhoneProgram.IPhoneControl).SetFunctionLabel(bNum, "X")
                    ElseIf Utils.ThisPhone.FunctionButtons(bNum - 1).Programmable And Not Utils.ThisPhone.FunctionButtons(bNum - 1).FunctionCode = Utils.ButtonFunctions(0, Utils.FUNCTION_CODE_IDX) Then
                        CType(Me.phoneControl, PhoneProgram.IPhoneControl).SetFunctionLabel(bNum, Utils.ThisPhone.FunctionButtons(bNum - 1).FunctionAbbr)
                    Else
                        CType(Me.phoneControl, PhoneProgram.IPhoneControl).SetFunctionLabel(bNum, String.Empty)
                    End If
                Next

                ' set offline or online
                If Not Utils.RunningOffline Then
                    CType(Me.phoneControl, PhoneProgram.IPhoneControl).WriteText(Strings.GetString(Strings.ONLINE))
                Else
                    CType(Me.phoneControl, PhoneProgram.IPhoneControl).WriteText(Strings.GetString(Strings.OFFLINE))
                End If
            End If

        Catch ex As Exception
            Utils.Log("UpdatePhoneControl: " & ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' A button template holds a Phone with its keys, so a restore reads back only those types; any
    ''' other type in the file stops it.
    ''' </summary>
    Private Class TemplateBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Accepts a type only if its full name and simple assembly name both match an allowed
        ''' type. Version, culture and public key in assemblyName are ignored, so templates written
        ''' by other builds of the same assembly still load.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            For Each allowed As Type In New Type() {GetType(Phone), GetType(FunctionButton), GetType(Utils.LanguageEnum)}
                If allowed.FullName = typeName AndAlso allowed.Assembly.GetName().Name = New System.Reflection.AssemblyName(assemblyName).Name Then Return allowed
            Next
            ' The exception carries the rejected type name, and mnuFile_Restore_Click logs its
            ' message.
            Throw New SerializationException(typeName)
        End Function
    End Class

End Class
