<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFile_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFile_Restore = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFile_Print = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFile_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_6Button = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_12Button = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_24Button = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuView_AddonModule = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgram = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgram_ExtensionName = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgram_Language = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools_Setup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLinks = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp_Contents = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp_About = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug_BSSD = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug_Japan = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug_UBSD = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug_Refresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug_SkinMe = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug_SkinMe_MP10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug_SkinMe_SteelBlue = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug_SkinMe_Wave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug_SkinMe_None = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug_Default = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebug_Hide = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.tmrOM = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.tmrClock = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuView, Me.mnuProgram, Me.mnuTools, Me.mnuLinks, Me.mnuHelp, Me.mnuDebug})
        resources.ApplyResources(Me.MenuStrip1, "MenuStrip1")
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile_Save, Me.mnuFile_Restore, Me.mnuFile_Print, Me.mnuFile_Exit})
        Me.mnuFile.Name = "mnuFile"
        resources.ApplyResources(Me.mnuFile, "mnuFile")
        '
        'mnuFile_Save
        '
        Me.mnuFile_Save.Name = "mnuFile_Save"
        resources.ApplyResources(Me.mnuFile_Save, "mnuFile_Save")
        '
        'mnuFile_Restore
        '
        Me.mnuFile_Restore.Name = "mnuFile_Restore"
        resources.ApplyResources(Me.mnuFile_Restore, "mnuFile_Restore")
        '
        'mnuFile_Print
        '
        Me.mnuFile_Print.Name = "mnuFile_Print"
        resources.ApplyResources(Me.mnuFile_Print, "mnuFile_Print")
        '
        'mnuFile_Exit
        '
        Me.mnuFile_Exit.Name = "mnuFile_Exit"
        resources.ApplyResources(Me.mnuFile_Exit, "mnuFile_Exit")
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuView_6Button, Me.mnuView_12Button, Me.mnuView_24Button, Me.ToolStripSeparator1, Me.mnuView_AddonModule})
        Me.mnuView.Name = "mnuView"
        resources.ApplyResources(Me.mnuView, "mnuView")
        '
        'mnuView_6Button
        '
        Me.mnuView_6Button.Name = "mnuView_6Button"
        resources.ApplyResources(Me.mnuView_6Button, "mnuView_6Button")
        '
        'mnuView_12Button
        '
        Me.mnuView_12Button.Name = "mnuView_12Button"
        resources.ApplyResources(Me.mnuView_12Button, "mnuView_12Button")
        '
        'mnuView_24Button
        '
        Me.mnuView_24Button.Checked = True
        Me.mnuView_24Button.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuView_24Button.Name = "mnuView_24Button"
        resources.ApplyResources(Me.mnuView_24Button, "mnuView_24Button")
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'mnuView_AddonModule
        '
        Me.mnuView_AddonModule.Name = "mnuView_AddonModule"
        resources.ApplyResources(Me.mnuView_AddonModule, "mnuView_AddonModule")
        '
        'mnuProgram
        '
        Me.mnuProgram.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuProgram_ExtensionName, Me.mnuProgram_Language})
        Me.mnuProgram.Name = "mnuProgram"
        resources.ApplyResources(Me.mnuProgram, "mnuProgram")
        '
        'mnuProgram_ExtensionName
        '
        Me.mnuProgram_ExtensionName.Name = "mnuProgram_ExtensionName"
        resources.ApplyResources(Me.mnuProgram_ExtensionName, "mnuProgram_ExtensionName")
        '
        'mnuProgram_Language
        '
        Me.mnuProgram_Language.Name = "mnuProgram_Language"
        resources.ApplyResources(Me.mnuProgram_Language, "mnuProgram_Language")
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTools_Setup})
        Me.mnuTools.Name = "mnuTools"
        resources.ApplyResources(Me.mnuTools, "mnuTools")
        '
        'mnuTools_Setup
        '
        Me.mnuTools_Setup.Name = "mnuTools_Setup"
        resources.ApplyResources(Me.mnuTools_Setup, "mnuTools_Setup")
        '
        'mnuLinks
        '
        Me.mnuLinks.Name = "mnuLinks"
        resources.ApplyResources(Me.mnuLinks, "mnuLinks")
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelp_Contents, Me.mnuHelp_About})
        Me.mnuHelp.Name = "mnuHelp"
        resources.ApplyResources(Me.mnuHelp, "mnuHelp")
        '
        'mnuHelp_Contents
        '
        Me.mnuHelp_Contents.Name = "mnuHelp_Contents"
        resources.ApplyResources(Me.mnuHelp_Contents, "mnuHelp_Contents")
        '
        'mnuHelp_About
        '
        Me.mnuHelp_About.Name = "mnuHelp_About"
        resources.ApplyResources(Me.mnuHelp_About, "mnuHelp_About")
        '
        'mnuDebug
        '
        Me.mnuDebug.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDebug_BSSD, Me.mnuDebug_Japan, Me.mnuDebug_UBSD, Me.mnuDebug_Refresh, Me.mnuDebug_SkinMe, Me.mnuDebug_Default, Me.mnuDebug_Hide})
        Me.mnuDebug.Name = "mnuDebug"
        resources.ApplyResources(Me.mnuDebug, "mnuDebug")
        '
        'mnuDebug_BSSD
        '
        Me.mnuDebug_BSSD.Name = "mnuDebug_BSSD"
        resources.ApplyResources(Me.mnuDebug_BSSD, "mnuDebug_BSSD")
        '
        'mnuDebug_Japan
        '
        Me.mnuDebug_Japan.CheckOnClick = True
        Me.mnuDebug_Japan.Name = "mnuDebug_Japan"
        resources.ApplyResources(Me.mnuDebug_Japan, "mnuDebug_Japan")
        '
        'mnuDebug_UBSD
        '
        Me.mnuDebug_UBSD.CheckOnClick = True
        Me.mnuDebug_UBSD.Name = "mnuDebug_UBSD"
        resources.ApplyResources(Me.mnuDebug_UBSD, "mnuDebug_UBSD")
        '
        'mnuDebug_Refresh
        '
        Me.mnuDebug_Refresh.Name = "mnuDebug_Refresh"
        resources.ApplyResources(Me.mnuDebug_Refresh, "mnuDebug_Refresh")
        '
        'mnuDebug_SkinMe
        '
        Me.mnuDebug_SkinMe.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDebug_SkinMe_MP10, Me.mnuDebug_SkinMe_SteelBlue, Me.mnuDebug_SkinMe_Wave, Me.mnuDebug_SkinMe_None})
        Me.mnuDebug_SkinMe.Name = "mnuDebug_SkinMe"
        resources.ApplyResources(Me.mnuDebug_SkinMe, "mnuDebug_SkinMe")
        '
        'mnuDebug_SkinMe_MP10
        '
        Me.mnuDebug_SkinMe_MP10.Name = "mnuDebug_SkinMe_MP10"
        resources.ApplyResources(Me.mnuDebug_SkinMe_MP10, "mnuDebug_SkinMe_MP10")
        Me.mnuDebug_SkinMe_MP10.Tag = "MP10.ssk"
        '
        'mnuDebug_SkinMe_SteelBlue
        '
        Me.mnuDebug_SkinMe_SteelBlue.Name = "mnuDebug_SkinMe_SteelBlue"
        resources.ApplyResources(Me.mnuDebug_SkinMe_SteelBlue, "mnuDebug_SkinMe_SteelBlue")
        Me.mnuDebug_SkinMe_SteelBlue.Tag = "SteelBlue.ssk"
        '
        'mnuDebug_SkinMe_Wave
        '
        Me.mnuDebug_SkinMe_Wave.Name = "mnuDebug_SkinMe_Wave"
        resources.ApplyResources(Me.mnuDebug_SkinMe_Wave, "mnuDebug_SkinMe_Wave")
        Me.mnuDebug_SkinMe_Wave.Tag = "Wave.ssk"
        '
        'mnuDebug_SkinMe_None
        '
        Me.mnuDebug_SkinMe_None.Checked = True
        Me.mnuDebug_SkinMe_None.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuDebug_SkinMe_None.Name = "mnuDebug_SkinMe_None"
        resources.ApplyResources(Me.mnuDebug_SkinMe_None, "mnuDebug_SkinMe_None")
        '
        'mnuDebug_Default
        '
        Me.mnuDebug_Default.Name = "mnuDebug_Default"
        resources.ApplyResources(Me.mnuDebug_Default, "mnuDebug_Default")
        '
        'mnuDebug_Hide
        '
        Me.mnuDebug_Hide.Name = "mnuDebug_Hide"
        resources.ApplyResources(Me.mnuDebug_Hide, "mnuDebug_Hide")
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'tmrClock
        '
        Me.tmrClock.Enabled = True
        Me.tmrClock.Interval = 60000
        '
        'frmMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgram As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLinks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents mnuDebug As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebug_Japan As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebug_UBSD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_6Button As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_12Button As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_24Button As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTools_Setup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile_Restore As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile_Print As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_AddonModule As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgram_ExtensionName As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgram_Language As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp_Contents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp_About As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDebug_Hide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrOM As System.Windows.Forms.Timer
    Friend WithEvents mnuDebug_Refresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebug_BSSD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mnuDebug_SkinMe As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents mnuDebug_SkinMe_MP10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebug_SkinMe_SteelBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebug_SkinMe_Wave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebug_SkinMe_None As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebug_Default As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrClock As System.Windows.Forms.Timer

End Class
