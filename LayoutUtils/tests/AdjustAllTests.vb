''' <summary>
''' Checks that LayoutUtils.AdjustAll, given only the form, reaches controls nested in a GroupBox
''' and widens each one to its text. An empty return string counts as success.
''' </summary>
Public Class AdjustAllTests

    <Fact>
    Public Sub AdjustAll_WidensEveryKindOfControlToItsText()
        Dim longText As String = "A rather long caption that does not fit"
        Dim form As New Form()
        Dim box As New GroupBox()
        Dim controls As Control() = {New Button(), New CheckBox(), New TextBox(), New Label(), New RadioButton()}
        For Each c As Control In controls
            ' AutoSize is off, so each control stays 20 pixels wide until AdjustAll changes it
            ' rather than sizing itself.
            c.AutoSize = False
            c.Width = 20
            c.Text = longText
            box.Controls.Add(c)
        Next
        Dim combo As New ComboBox()
        combo.Width = 20
        combo.Items.Add(longText)
        box.Controls.Add(combo)
        form.Controls.Add(box)

        Assert.Equal(String.Empty, LayoutUtils.AdjustAll(form))

        For Each c As Control In controls
            Assert.True(c.Width > 20, c.GetType().Name & " kept width " & c.Width)
        Next
        Assert.True(combo.Width > 42, "ComboBox kept width " & combo.Width)
        form.Dispose()
    End Sub

End Class
