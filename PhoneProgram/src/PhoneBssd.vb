''' <summary>
''' The Bssd phone: add-on module keys 25 to 32.
''' </summary>
Public Class PhoneBssd
    Inherits IPhoneControl

    Public Sub New(ByVal buttonCount As Integer, ByVal withAddOnModule As Boolean)
        MyBase.New(buttonCount, withAddOnModule, 32)
    End Sub

End Class
