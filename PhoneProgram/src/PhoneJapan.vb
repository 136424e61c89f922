''' <summary>
''' The Japan phone: add-on module keys 25 to 40.
''' </summary>
Public Class PhoneJapan
    Inherits IPhoneControl

    Public Sub New(ByVal buttonCount As Integer, ByVal withAddOnModule As Boolean)
        MyBase.New(buttonCount, withAddOnModule, 40)
    End Sub

End Class
