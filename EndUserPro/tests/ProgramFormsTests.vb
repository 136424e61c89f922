<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ProgramFormsTests

    <Fact>
    Public Sub NameForm_HandsBackTheNameTyped()
        ' ExtensionName is set before the dialog opens: the form shows it in txtName and, after
        ' OK, hands the edited text back through the same property.
        Dim nameForm As New frmName With {.ExtensionName = "Alice"}
        ' The handler is registered before ShowDialog because ShowDialog does not return until the
        ' dialog closes, and clicking OK is what closes it.
        WhenShown(Of frmName)(
            Sub(f)
                Assert.Equal("Alice", f.txtName.Text)
                f.txtName.Text = "Bob"
                f.btnOK.PerformClick()
            End Sub)

        Assert.Equal(DialogResult.OK, nameForm.ShowDialog())
        Assert.Equal("Bob", nameForm.ExtensionName)
    End Sub

    <Fact>
    Public Sub LanguageForm_OffersTheLanguagesAndHandsBackTheOneChosen()
        Dim languageForm As New frmLanguage With {.Language = Utils.LanguageEnum.L_GERMAN}
        WhenShown(Of frmLanguage)(
            Sub(f)
                Assert.Equal(Utils.LanguageEnum.MAX_LANGUAGE, CType(f.cboLanguage.Items.Count, Utils.LanguageEnum))
                Assert.Equal("German", f.cboLanguage.Text)
                ' The index and the enum value are used interchangeably, which holds only while
                ' the combo lists the languages in enum order from zero.
                f.cboLanguage.SelectedIndex = Utils.LanguageEnum.L_FRENCH
                f.btnOK.PerformClick()
            End Sub)

        Assert.Equal(DialogResult.OK, languageForm.ShowDialog())
        Assert.Equal(Utils.LanguageEnum.L_FRENCH, languageForm.Language)

        ' The same instance is shown a second time, so this also checks that the form can be
        ' reopened after OK.
        WhenShown(Of frmLanguage)(Sub(f) f.btnCancel.PerformClick())
        Assert.Equal(DialogResult.Cancel, languageForm.ShowDialog())
    End Sub

End Class
