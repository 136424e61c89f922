' Setup dialog that collects a server address and port, an extension, a password and an optionally
' hidden user ID, and hands them back to its caller through properties. The caller assigns
' starting values through the setters before the form loads. Load measures the window frame, and
' AdjustLayout then positions every control and copies those stored values into the text boxes.
' Pressing OK runs CheckValues, which checks fields in a fixed order and resolves a host name to
' an address. The dialog closes only when every check passes, and leaving the address empty can
' put the caller into offline mode instead.
Imports System.Net
Imports LayoutUtils.LayoutUtils

Public Class frmSetup
    ''' <summary>
    ''' Holds the caller's value until Load. After CheckValues succeeds it holds either the literal
    ''' address typed or the first address resolved from a host name.
    ''' </summary>
    Private _address As String = String.Empty
    Private _extension As String = String.Empty
    Private _password As String = String.Empty
    Private _port As String = String.Empty
    Private _userID As String = String.Empty
    Private _runOffline As Boolean = False
    Private borderWidth As Integer = 0
    Private titlebarHeight As Integer = 0

    ''' <summary>
    ''' Maps the combo position to the enum by adding one, so index 0 means value 1. When the combo
    ''' is hidden, the getter always returns OM_DEST_IPK2 and assignments are ignored.
    ''' </summary>
    Friend Property Destination() As Utils.OM_DEST
        Get
            If cboDest.Visible Then
                Return CType(cboDest.SelectedIndex + 1, Utils.OM_DEST)
            Else
                Return Utils.OM_DEST.OM_DEST_IPK2
            End If
        End Get
        Set(ByVal value As Utils.OM_DEST)
            If cboDest.Visible Then
                cboDest.SelectedIndex = value - 1
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter and getter use different storage. The value set reaches the text box only when
    ''' AdjustLayout runs on Load, and the getter returns what is in the box, so set it before the
    ''' form is shown. Password, Port and UserID follow the same pattern.
    ''' </summary>
    Public Property Extension() As String
        Get
            Return txtExtension.Text
        End Get
        Set(ByVal value As String)
            _extension = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other getters, this one returns the field rather than the text box, so it yields
    ''' the trimmed address chosen by CheckValues.
    ''' </summary>
    Public Property IPAddress() As String
        Get
            Return _address.Trim()
        End Get
        Set(ByVal value As String)
            _address = value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return txtPassword.Text
        End Get
        Set(ByVal value As String)
            _password = value
        End Set
    End Property
    Public Property Port() As String
        Get
            Return txtPort.Text
        End Get
        Set(ByVal value As String)
            _port = value
        End Set
    End Property
    Public ReadOnly Property RunOffline() As Boolean
        Get
            Return _runOffline
        End Get
    End Property
    ''' <summary>
    ''' While the ID box is hidden, the extension doubles as the user ID.
    ''' </summary>
    Public Property UserID() As String
        Get
            If txtID.Visible Then
                Return txtID.Text
            Else
                Return txtExtension.Text
            End If
        End Get
        Set(ByVal value As String)
            _userID = value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' DialogResult is set only after validation passes. Setting it closes the modal
            ' dialog, so a failed check leaves the dialog open with focus on the offending field.
            If CheckValues() Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            Utils.Log("btnOK_Click: " & ex.Message)
        End Try
    End Sub

    Private Sub frmSetup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Half the difference between outer and client width gives the width of each side
            ' border; for example, 316 and 300 give 8. The title bar height is what remains after
            ' subtracting the client height and two borders, so 239 against a 200-pixel client
            ' area leaves 23.
            borderWidth = (Me.Width - Me.ClientSize.Width) / 2
            titlebarHeight = Me.Height - (Me.ClientSize.Height + (borderWidth * 2))
            AdjustLayout()
        Catch ex As Exception
            Utils.Log("frmSetup_Load: " & ex.Message)
        End Try
    End Sub

    Private Sub txtNumeric_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtExtension.KeyPress, txtPort.KeyPress
        Try
            ' Control characters such as backspace pass through so the user can still edit. Any
            ' other character that is not a digit is swallowed.
            If Not (Char.IsDigit(e.KeyChar)) And Not (Char.IsControl(e.KeyChar)) Then
                e.Handled = True
            End If
        Catch ex As Exception
            Utils.Log("txtNumeric_KeyPress: " & ex.Message)
        End Try
    End Sub

    Private Sub AdjustLayout()
        Try
            Dim offset As Integer = 0
            Dim failedControl As String = String.Empty
            ' A non-empty result names a control that could not be adjusted. It is logged and
            ' layout continues.
            failedControl = AdjustAll(Me)
            If failedControl <> String.Empty Then
                Utils.Log("AdjustLayout: " & failedControl)
            End If

            'Adjust IP/Port group
            grpIP.Top = Me.Padding.Top
            grpIP.Left = Me.Padding.Left
            ' Spacing is derived from label and text-box heights rather than fixed pixels. The
            ' first row sits two label heights down, and each later row starts one text-box height
            ' below the previous box.
            lblIP.Top = lblIP.Height * 2
            lblIP.Left = lblIP.Top
            txtIP.Top = lblIP.Top
            lblPort.Top = txtIP.Bottom + txtIP.Height
            lblPort.Left = lblIP.Left
            txtPort.Top = lblPort.Top
            'We want a little offset from the labels
            If lblIP.Width > lblPort.Width Then
                offset = lblIP.Right
            Else
                offset = lblPort.Right
            End If
            ' Text boxes start one label height to the right of whichever label is wider, so both
            ' boxes line up in one column.
            txtIP.Left = offset + lblIP.Height
            txtPort.Left = txtIP.Left
            grpIP.Height = txtPort.Bottom + txtPort.Height
            If txtIP.Right > txtPort.Right Then
                offset = txtIP.Right
            Else
                offset = txtPort.Right
            End If
            'We want a little margin on the right side
            grpIP.Width = offset + (lblIP.Height * 2)

            'Adjust User group
            grpUser.Top = grpIP.Bottom + Me.Padding.Top
            grpUser.Left = grpIP.Left
            lblExtension.Top = lblExtension.Height * 2
            txtExtension.Top = lblExtension.Top
            lblExtension.Left = lblExtension.Top
            lblPassword.Top = txtExtension.Bottom + txtExtension.Height
            lblPassword.Left = lblExtension.Left
            txtPassword.Top = lblPassword.Top
            lblID.Top = txtPassword.Bottom + txtPassword.Height
            lblID.Left = lblExtension.Left
            If lblExtension.Width > lblPassword.Width Then
                offset = lblExtension.Width
            Else
                offset = lblPassword.Width
            End If
            If lblID.Width > offset Then
                offset = lblID.Width
            End If
            ' Here offset holds a width rather than a right edge, so the label's left position and
            ' a gap of three label heights are added back.
            txtExtension.Left = lblExtension.Left + offset + (lblExtension.Height * 3)
            txtPassword.Left = txtExtension.Left
            txtID.Top = lblID.Top
            txtID.Left = txtExtension.Left
            grpUser.Height = txtID.Bottom + txtID.Height
            If txtExtension.Right > txtPassword.Right Then
                offset = txtExtension.Right
            Else
                offset = txtPassword.Right
            End If
            If txtID.Right > offset Then
                offset = txtID.Right
            End If
            grpUser.Width = offset + (lblID.Height * 2)
            ' Both groups take the wider of the two widths. The form is then sized to that width
            ' plus padding and both borders.
            If grpIP.Width > grpUser.Width Then
                grpUser.Width = grpIP.Width
            Else
                grpIP.Width = grpUser.Width
            End If
            Me.Width = grpIP.Right + Me.Padding.Right + (borderWidth * 2)

            'Adjust buttons
            offset = (Me.Width - (btnCancel.Width + btnOK.Width)) \ 3
            ' The leftover width is split into three equal gaps, placing the same space before OK,
            ' between the buttons and after Cancel. For example, a 300-pixel form with two
            ' 75-pixel buttons gives gaps of 50, OK at 50 and Cancel at 175.
            btnOK.Top = grpUser.Bottom + btnOK.Height
            btnOK.Left = offset
            btnCancel.Top = btnOK.Top
            btnCancel.Left = btnOK.Right + offset
            Me.Height = btnOK.Bottom + btnOK.Height + titlebarHeight + borderWidth

            'Initialize values
            txtExtension.Text = _extension
            ' The stored values are copied into the boxes only here, during Load. Setters called
            ' after that never reach the boxes.
            txtID.Text = _userID
            txtIP.Text = _address
            txtPassword.Text = _password
            txtPort.Text = _port

            'Give focus to IP address field
            txtIP.Focus()

        Catch ex As Exception
            Utils.Log("AdjustLayout: " & ex.Message)
        End Try
    End Sub

    Private Function CheckValues() As Boolean
        Dim retVal As Boolean = False
        Try
            ' This is the only place _runOffline is set. Answering yes returns success without
            ' checking the port, ID, password or extension.
            If txtIP.Text.Length = 0 Then
                If MsgBox(Strings.GetString(Strings.FRMSETUP_CHECKVALUES_MSGBOX1a), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    _runOffline = True
                    Return True
                Else
                    txtIP.Focus()
                    Return retVal
                End If
            End If
            Dim dummy As System.Net.IPAddress = Nothing
            ' Text that does not parse as an address is treated as a host name and resolved
            ' through DNS, and the first entry in the address list is kept. Any failure, including
            ' an empty list, lands in the catch, which restores the cursor and shows a message.
            If Not (System.Net.IPAddress.TryParse(txtIP.Text, dummy)) Then
                Dim hostEntry As IPHostEntry
                Dim ipAddresses() As System.Net.IPAddress
                Dim oldCursor As Windows.Forms.Cursor = Me.Cursor
                Me.Cursor = Cursors.WaitCursor
                Try
                    hostEntry = Dns.GetHostEntry(txtIP.Text)
                    Utils.Log("Resolving " & txtIP.Text & " to IP")
                    ipAddresses = hostEntry.AddressList
                    Utils.Log("Number of IP's resolved: " & ipAddresses.Length)
                    Utils.Log("Choosing: " & ipAddresses(0).ToString)
                    _address = ipAddresses(0).ToString
                    Me.Cursor = oldCursor
                Catch ex As Exception
                    Me.Cursor = oldCursor
                    MsgBox(Strings.GetString(Strings.FRMSETUP_CHECKVALUES_MSGBOX1b))
                    txtIP.Focus()
                    Return retVal
                End Try
            Else
                _address = txtIP.Text
            End If
            ' The remaining fields are checked in the order port, user ID, password, extension.
            ' The first empty one gets a message and focus, and the dialog stays open.
            If txtPort.Text.Length = 0 Then
                MsgBox(Strings.GetString(Strings.FRMSETUP_CHECKVALUES_MSGBOX2))
                txtPort.Focus()
                Return retVal
            End If
            ' The ID is required only once its fields have been revealed.
            If txtID.Visible AndAlso txtID.Text.Length = 0 Then
                MsgBox(Strings.GetString(Strings.FRMSETUP_CHECKVALUES_MSGBOX3))
                txtID.Focus()
                Return retVal
            End If
            If txtPassword.Text.Length = 0 Then
                MsgBox(Strings.GetString(Strings.FRMSETUP_CHECKVALUES_MSGBOX4))
                txtPassword.Focus()
                Return retVal
            End If
            If txtExtension.Text.Length = 0 Then
                MsgBox(Strings.GetString(Strings.FRMSETUP_CHECKVALUES_MSGBOX5))
                txtExtension.Focus()
                Return retVal
            End If
            retVal = True
        Catch ex As Exception
            ' Unexpected errors are logged and leave retVal False, so pressing OK does nothing.
            Utils.Log("CheckValues: " & ex.Message)
        End Try
        Return retVal
    End Function

    Private Sub frmSetup_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Try
            ' The user ID fields stay hidden until the form is right-clicked with Ctrl and Alt
            ' held. Once they are shown, UserID returns the ID box and CheckValues requires it.
            If e.Button = Windows.Forms.MouseButtons.Right And (Control.ModifierKeys And Keys.Alt) = Keys.Alt And (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                'Show the UserID fields
                lblID.Show()
                txtID.Show()
            End If
        Catch ex As Exception
            Utils.Log("frmSetup_MouseUp: " & ex.Message)
        End Try
    End Sub
End Class
