<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetup))
        Me.grpIP = New System.Windows.Forms.GroupBox
        Me.txtIP = New System.Windows.Forms.TextBox
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.lblPort = New System.Windows.Forms.Label
        Me.lblIP = New System.Windows.Forms.Label
        Me.grpUser = New System.Windows.Forms.GroupBox
        Me.txtExtension = New System.Windows.Forms.TextBox
        Me.txtID = New System.Windows.Forms.TextBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.lblExtension = New System.Windows.Forms.Label
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblID = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cboDest = New System.Windows.Forms.ComboBox
        Me.grpIP.SuspendLayout()
        Me.grpUser.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpIP
        '
        Me.grpIP.Controls.Add(Me.txtIP)
        Me.grpIP.Controls.Add(Me.txtPort)
        Me.grpIP.Controls.Add(Me.lblPort)
        Me.grpIP.Controls.Add(Me.lblIP)
        resources.ApplyResources(Me.grpIP, "grpIP")
        Me.grpIP.Name = "grpIP"
        Me.grpIP.TabStop = False
        '
        'txtIP
        '
        resources.ApplyResources(Me.txtIP, "txtIP")
        Me.txtIP.Name = "txtIP"
        '
        'txtPort
        '
        resources.ApplyResources(Me.txtPort, "txtPort")
        Me.txtPort.Name = "txtPort"
        '
        'lblPort
        '
        resources.ApplyResources(Me.lblPort, "lblPort")
        Me.lblPort.Name = "lblPort"
        '
        'lblIP
        '
        resources.ApplyResources(Me.lblIP, "lblIP")
        Me.lblIP.Name = "lblIP"
        '
        'grpUser
        '
        Me.grpUser.Controls.Add(Me.txtExtension)
        Me.grpUser.Controls.Add(Me.txtID)
        Me.grpUser.Controls.Add(Me.txtPassword)
        Me.grpUser.Controls.Add(Me.lblExtension)
        Me.grpUser.Controls.Add(Me.lblPassword)
        Me.grpUser.Controls.Add(Me.lblID)
        resources.ApplyResources(Me.grpUser, "grpUser")
        Me.grpUser.Name = "grpUser"
        Me.grpUser.TabStop = False
        '
        'txtExtension
        '
        resources.ApplyResources(Me.txtExtension, "txtExtension")
        Me.txtExtension.Name = "txtExtension"
        '
        'txtID
        '
        resources.ApplyResources(Me.txtID, "txtID")
        Me.txtID.Name = "txtID"
        '
        'txtPassword
        '
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        '
        'lblExtension
        '
        resources.ApplyResources(Me.lblExtension, "lblExtension")
        Me.lblExtension.Name = "lblExtension"
        '
        'lblPassword
        '
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.Name = "lblPassword"
        '
        'lblID
        '
        resources.ApplyResources(Me.lblID, "lblID")
        Me.lblID.Name = "lblID"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cboDest
        '
        Me.cboDest.FormattingEnabled = True
        Me.cboDest.Items.AddRange(New Object() {resources.GetString("cboDest.Items"), resources.GetString("cboDest.Items1"), resources.GetString("cboDest.Items2"), resources.GetString("cboDest.Items3")})
        resources.ApplyResources(Me.cboDest, "cboDest")
        Me.cboDest.Name = "cboDest"
        Me.cboDest.TabStop = False
        '
        'frmSetup
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cboDest)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpUser)
        Me.Controls.Add(Me.grpIP)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetup"
        Me.grpIP.ResumeLayout(False)
        Me.grpIP.PerformLayout()
        Me.grpUser.ResumeLayout(False)
        Me.grpUser.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpIP As System.Windows.Forms.GroupBox
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents lblIP As System.Windows.Forms.Label
    Friend WithEvents grpUser As System.Windows.Forms.GroupBox
    Friend WithEvents lblExtension As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents txtExtension As System.Windows.Forms.TextBox
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents cboDest As System.Windows.Forms.ComboBox
End Class
