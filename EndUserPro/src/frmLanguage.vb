Public Class frmLanguage
    Private _Language As Utils.LanguageEnum = Utils.LanguageEnum.L_ENGLISH

    ''' <summary>
    ''' The list holds the languages in LanguageEnum order, so the selected index is the language.
    ''' Set stores the language that Load preselects.
    ''' </summary>
    Friend Property Language() As Utils.LanguageEnum
        Get
            Return CType(cboLanguage.SelectedIndex, Utils.LanguageEnum)
        End Get
        Set(ByVal value As Utils.LanguageEnum)
            _Language = value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnOK.Click
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmLanguage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            For i As Integer = 0 To Utils.LanguageEnum.MAX_LANGUAGE - 1
                cboLanguage.Items.Add(Strings.GetString(CType(i, Utils.LanguageEnum).ToString()))
            Next
            cboLanguage.SelectedIndex = _Language
        Catch ex As Exception
            Utils.Log("frmLanguage_Load: " & ex.Message)
        End Try
    End Sub

End Class
