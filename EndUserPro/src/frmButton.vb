''' <summary>
''' Shows a dialog for choosing a button's function from a combo box, plus extra data that only two
''' functions accept. The caller sets FunctionCode, and optionally ExpansionData, before the form
''' loads. Load fills the combo from Utils.ButtonFunctions, preselects the row whose code matches,
''' then lays out the controls. The data box is enabled only for FN_DSS and FN_SPEED_DIAL, and OK
''' demands non-empty data for those two. After OK, callers read FunctionCode, FunctionName and
''' ExpansionData, and both getters read the current combo selection.
''' </summary>
Public Class frmButton
    Private borderWidth As Integer = 0
    ''' <summary>
    ''' Code matched against each row's tag in Load to choose the preselected item. It stays at the
    ''' unassigned code unless the caller sets FunctionCode first.
    ''' </summary>
    Private _FunctionCode As String = Strings.GetString(Utils.FunctionEnum.FN_UNASSIGNED.ToString())
    ''' <summary>
    ''' Stays False while Load fills the combo, so the SelectedIndexChanged raised by preselection
    ''' does not clear data the caller put in txtData.
    ''' </summary>
    Private initialized As Boolean = False
    Private titlebarHeight As Integer = 0

    Private Class ListBoxItem
        ' A simple class for holding item data
        Private _Text As String = String.Empty
        Private _Tag As String = String.Empty

        Public Overrides Function ToString() As String
            Return _Text
        End Function

        Public Sub New(ByVal Text As String)
            _Text = Text
        End Sub

        Public Property Tag() As String
            Get
                Return _Tag
            End Get
            Set(ByVal value As String)
                _Tag = value
            End Set
        End Property
    End Class

    Public WriteOnly Property ButtonNumber() As Integer
        Set(ByVal value As Integer)
            lblButton.Text = String.Format(Strings.GetString(Strings.BUTTON_NUMBER), value)
        End Set
    End Property

    ''' <summary>
    ''' The setter only stores a code that Load matches later, so setting it after the form has
    ''' loaded does not change the selection. The getter expects an item to be selected.
    ''' </summary>
    Friend Property FunctionCode() As String
        Get
            Return CType(cboFunction.SelectedItem, ListBoxItem).Tag
        End Get
        Set(ByVal value As String)
            _FunctionCode = value
        End Set
    End Property

    Friend ReadOnly Property FunctionName() As String
        Get
            Return CType(cboFunction.SelectedItem, ListBoxItem).ToString()
        End Get
    End Property

    Public Property ExpansionData() As String
        Get
            Return txtData.Text
        End Get
        Set(ByVal value As String)
            txtData.Text = value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnOK.Click
        Try
            ' Enum values are compared with combo indices, which works because Load adds table
            ' rows in order, so row i sits at index i.
            Select Case cboFunction.SelectedIndex
                Case Utils.FunctionEnum.FN_DSS, Utils.FunctionEnum.FN_SPEED_DIAL
                    If txtData.Text = String.Empty Then
                        MsgBox(Strings.GetString(Strings.EXPANSION_DATA_REQUIRED))
                        txtData.Focus()
                        Exit Sub
                    End If
                Case Else
                    ' Other functions take no data, so leftover text is dropped rather than
                    ' returned through ExpansionData.
                    txtData.Text = String.Empty
            End Select
            DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Utils.Log("btnOK_Click: " & ex.Message)
        End Try
    End Sub

    Private Sub frmButton_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim i As Integer

        Try
            ' Example: Width 316 and ClientSize.Width 300 give a border of 8 on each side.
            borderWidth = (Me.Width - Me.ClientSize.Width) / 2
            ' Example: Height 339, client height 300 and border 8 give 339 - (300 + 16) = 23.
            titlebarHeight = Me.Height - (Me.ClientSize.Height + borderWidth * 2)

            ' Loop bounds 1..MAX_FUNCTION add table rows 0..MAX_FUNCTION-1.
            For i = 1 To Utils.FunctionEnum.MAX_FUNCTION
                Dim lbi As New ListBoxItem(Utils.ButtonFunctions(i - 1, Utils.FUNCTION_NAME_IDX))
                lbi.Tag = Utils.ButtonFunctions(i - 1, Utils.FUNCTION_CODE_IDX)
                cboFunction.Items.Add(lbi)
                If lbi.Tag = _FunctionCode Then
                    cboFunction.SelectedItem = lbi
                End If
            Next
            AdjustLayout()
            initialized = True
        Catch ex As Exception
            Utils.Log("frmButton_Load: " & ex.Message)
        End Try
    End Sub

    Private Sub cboFunction_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFunction.SelectedIndexChanged
        Try
            If initialized Then txtData.Clear()
            Select Case cboFunction.SelectedIndex
                Case Utils.FunctionEnum.FN_DSS, Utils.FunctionEnum.FN_SPEED_DIAL
                    txtData.Enabled = True
                Case Else
                    txtData.Enabled = False
            End Select
        Catch ex As Exception
            Utils.Log("cboFunction_SelectedIndexChanged: " & ex.Message)
        End Try
    End Sub

    Private Sub AdjustLayout()
        Try
            Dim verticalSpacing As Integer = 0
            Dim err As String = String.Empty

            ' Scaling runs first so that the positions below are computed from the adjusted
            ' control sizes. Its errors are only logged.
            err = LayoutUtils.LayoutUtils.AdjustAll(Me)
            If err <> String.Empty Then
                Utils.Log("AdjustLayout: " & err)
            End If

            lblButton.Top = lblButton.Height * 2
            lblFunction.Top = lblButton.Bottom + lblFunction.Height
            lblFunction.Left = lblFunction.Height * 2
            cboFunction.Top = lblFunction.Top
            cboFunction.Left = lblFunction.Right + cboFunction.Height
            lblNumber.Top = cboFunction.Bottom + cboFunction.Height
            lblNumber.Left = lblFunction.Left
            txtData.Top = lblNumber.Top
            txtData.Left = cboFunction.Left

            ' Both boxes end up as wide as the wider of the two.
            If cboFunction.Width > txtData.Width Then
                txtData.Width = cboFunction.Width
            Else
                cboFunction.Width = txtData.Width
            End If

            ' Right margin equals the label's left margin, lblFunction.Height * 2, plus both
            ' borders.
            Me.Width = cboFunction.Right + (lblFunction.Height * 2) + (borderWidth * 2)

            ' Horizontal gap: a third of the width left over after both buttons. Example: width
            ' 300 and buttons of 75 each give 50 on the left, between and right.
            verticalSpacing = (Me.Width - (btnCancel.Width + btnOK.Width)) \ 3

            btnOK.Top = txtData.Bottom + txtData.Height
            btnOK.Left = verticalSpacing
            btnCancel.Top = btnOK.Top
            btnCancel.Left = btnOK.Right + verticalSpacing
            ' Adds one button height of space below the buttons, then the title bar and bottom
            ' border.
            Me.Height = btnOK.Bottom + btnOK.Height + titlebarHeight + borderWidth
            ' Centred only after the final Width is known.
            lblButton.Left = (Me.Width - lblButton.Width) \ 2

            cboFunction.Focus()
        Catch ex As Exception
            Utils.Log("AdjustLayout: " & ex.Message)
        End Try
    End Sub
End Class
