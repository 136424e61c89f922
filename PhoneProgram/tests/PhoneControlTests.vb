Imports System.Reflection

Public Class PhoneControlTests

    ''' <summary>
    ''' Keys carry their button number as a boxed Integer in Tag. Equals compares by value, so this
    ''' returns the matching key, or Nothing when the phone has no such key.
    ''' </summary>
    Private Shared Function KeyLabel(ByVal phone As Control, ByVal buttonNumber As Integer) As Control
        Return phone.Controls.Cast(Of Control)().FirstOrDefault(Function(c) Equals(c.Tag, buttonNumber))
    End Function

    <Fact>
    Public Sub DoubleClickOnAKey_RaisesBlfDoubleClickEventWithItsNumber()
        Dim phone As New PhoneUbsd(12, True)
        Dim clicked As Integer = 0
        AddHandler phone.BlfDoubleClickEvent, Sub(n As Integer) clicked = n
        ' OnDoubleClick is protected, so reflection reaches it to raise the label's DoubleClick
        ' without a real mouse.
        Dim onDoubleClick As MethodInfo = GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance)

        onDoubleClick.Invoke(KeyLabel(phone, 33), New Object() {EventArgs.Empty})

        Assert.Equal(33, clicked)
    End Sub

    <Fact>
    Public Sub KeysShown_FollowTheButtonCountAndTheAddOnRange()
        Dim bssd As New PhoneBssd(6, True)
        Assert.NotNull(KeyLabel(bssd, 6))
        Assert.Null(KeyLabel(bssd, 7))
        Assert.NotNull(KeyLabel(bssd, 32))
        Assert.Null(KeyLabel(bssd, 33))
        Assert.Equal(bssd.BackgroundImage.Size, bssd.Size)

        ' Key 40 is outside this phone's add-on range of 25 to 32, so the call must be ignored
        ' without error.
        bssd.SetFunctionLabel(40, "X")
        bssd.SetFunctionLabel(6, "DND")
        Assert.Equal("DND", KeyLabel(bssd, 6).Text)
        Assert.True(New PhoneJapan(24, True).Width > New PhoneJapan(24, False).Width)
    End Sub

End Class
