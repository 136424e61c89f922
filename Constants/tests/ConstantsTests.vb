''' <summary>
''' Checks the company name constant and that the settings registry subkey path is built from it.
''' </summary>
Public Class ConstantsTests

    <Fact>
    Public Sub SettingsKey_IsBuiltFromTheCompanyName()
        Assert.Equal("CALTETIX", Global.Constants.Constants.COMPANY_NAME)
        Assert.Equal("Software\CALTETIX\End User Pro\Settings", Global.Constants.Constants.END_USER_PRO_SETTINGS_SUBKEY)
    End Sub

End Class
