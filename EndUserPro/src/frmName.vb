''' <summary>
''' Dialog whose ExtensionName reads and writes the name text box directly; OK sets the dialog
''' result to OK and closes it.
''' </summary>
Public Class frmName

    Public Property ExtensionName() As String
        Get
            Return txtName.Text
        End Get
        Set(ByVal value As String)
            txtName.Text = value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnOK.Click
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
