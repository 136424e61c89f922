''' <summary>
''' What every phone control shares: the display (extension and name, status text, time), the
''' function keys numbered from 1 and the add-on module's keys from 25, and the key events that
''' frmMain handles. The phone pictures are missing art, so BackgroundImage is a blank placeholder
''' of the phone's size.
''' </summary>
Public MustInherit Class IPhoneControl
    Inherits UserControl

    Private Const BODY_WIDTH As Integer = 300
    Private Const KEY_WIDTH As Integer = 80
    Private Const KEY_HEIGHT As Integer = 20
    Private Const GAP As Integer = 6
    Private Const DISPLAY_HEIGHT As Integer = 3 * KEY_HEIGHT
    Private Const ADD_ON_FIRST As Integer = 25
    Private Const ADD_ON_ROWS As Integer = 8

    Private lblName As New Label
    Private lblText As New Label
    Private lblTime As New Label
    Private keys As New Dictionary(Of Integer, Label)

    Public Event BlfDoubleClickEvent(ByVal buttonNumber As Integer)
    Public Event BlfMouseEnterEvent(ByVal buttonNumber As Integer, ByVal sender As Object)
    Public Event BlfMouseLeaveEvent(ByVal sender As Object)

    ''' <summary>
    ''' buttonCount keys stand in two columns below the display, right of the handset; with the
    ''' add-on module the keys from 25 to addOnLast stand in columns of eight to the right.
    ''' </summary>
    Protected Sub New(ByVal buttonCount As Integer, ByVal withAddOnModule As Boolean, ByVal addOnLast As Integer)
        Dim rows As Integer = buttonCount \ 2
        Dim columns As Integer = 2
        For i As Integer = 1 To buttonCount
            AddKey(i, (i - 1) \ rows, (i - 1) Mod rows)
        Next
        If withAddOnModule Then
            For i As Integer = ADD_ON_FIRST To addOnLast
                AddKey(i, 2 + (i - ADD_ON_FIRST) \ ADD_ON_ROWS, (i - ADD_ON_FIRST) Mod ADD_ON_ROWS)
            Next
            columns += (addOnLast - ADD_ON_FIRST + 1) \ ADD_ON_ROWS
            rows = Math.Max(rows, ADD_ON_ROWS)
        End If

        Dim phoneWidth As Integer = BODY_WIDTH + GAP + columns * (KEY_WIDTH + GAP)
        Dim lineWidth As Integer = BODY_WIDTH + 2 * KEY_WIDTH + GAP
        lblName.SetBounds(GAP, GAP, lineWidth, KEY_HEIGHT)
        lblText.SetBounds(GAP, GAP + KEY_HEIGHT, lineWidth, KEY_HEIGHT)
        lblTime.SetBounds(GAP, GAP + 2 * KEY_HEIGHT, lineWidth, KEY_HEIGHT)
        For Each line As Label In New Label() {lblName, lblText, lblTime}
            line.BackColor = Color.LightGray
            Controls.Add(line)
        Next

        Dim picture As New Bitmap(phoneWidth, 2 * GAP + DISPLAY_HEIGHT + rows * (KEY_HEIGHT + GAP))
        Using g As Graphics = Graphics.FromImage(picture)
            g.Clear(Color.WhiteSmoke)
        End Using
        BackgroundImage = picture
        Size = picture.Size
    End Sub

    Private Sub AddKey(ByVal buttonNumber As Integer, ByVal column As Integer, ByVal row As Integer)
        Dim key As New Label
        key.BorderStyle = BorderStyle.FixedSingle
        key.TextAlign = ContentAlignment.MiddleCenter
        key.Tag = buttonNumber
        key.SetBounds(BODY_WIDTH + GAP + column * (KEY_WIDTH + GAP), 2 * GAP + DISPLAY_HEIGHT + row * (KEY_HEIGHT + GAP), KEY_WIDTH, KEY_HEIGHT)
        AddHandler key.DoubleClick, AddressOf Key_DoubleClick
        AddHandler key.MouseEnter, AddressOf Key_MouseEnter
        AddHandler key.MouseLeave, AddressOf Key_MouseLeave
        keys(buttonNumber) = key
        Controls.Add(key)
    End Sub

    Private Sub Key_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent BlfDoubleClickEvent(CInt(CType(sender, Label).Tag))
    End Sub

    Private Sub Key_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent BlfMouseEnterEvent(CInt(CType(sender, Label).Tag), sender)
    End Sub

    Private Sub Key_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent BlfMouseLeaveEvent(sender)
    End Sub

    Public Sub SetName(ByVal extension As String, ByVal name As String)
        lblName.Text = extension & " " & name
    End Sub

    Public Sub WriteText(ByVal text As String)
        lblText.Text = text
    End Sub

    Public Sub SetTime()
        lblTime.Text = DateTime.Now.ToShortTimeString()
    End Sub

    ''' <summary>
    ''' A number that this phone does not show is ignored.
    ''' </summary>
    Public Sub SetFunctionLabel(ByVal buttonNumber As Integer, ByVal text As String)
        If keys.ContainsKey(buttonNumber) Then keys(buttonNumber).Text = text
    End Sub

End Class
