''' <summary>
''' Holds the settings for one numbered function button: a fixed number, a function code with a
''' programmable flag derived from it, a display name and abbreviation, and free-form expansion
''' data. The class is marked serializable so a serializer can persist or copy its instances. Only
''' the code setter changes the flag.
''' </summary>
<Serializable()> _
Public Class FunctionButton

#Region "Member Variables"

    Private _ButtonNumber As Integer = 0
    ''' <summary>
    ''' Recomputed only in the FunctionCode setter, so it stays False until a code is assigned and
    ''' then follows the current code.
    ''' </summary>
    Private _Programmable As Boolean = False
    Private _ExpansionData As String = String.Empty
    Private _FunctionCode As String = String.Empty
    ''' <summary>
    ''' A new button starts with the localized unassigned function name, while its code and
    ''' abbreviation start empty.
    ''' </summary>
    Private _FunctionName As String = Strings.GetString(Utils.FunctionEnum.FN_UNASSIGNED.ToString())
    Private _FunctionAbbr As String = String.Empty

#End Region

#Region "Properties"

    Public ReadOnly Property ButtonNumber() As Integer
        Get
            Return _ButtonNumber
        End Get
    End Property
    Public Property ExpansionData() As String
        Get
            Return _ExpansionData
        End Get
        Set(ByVal value As String)
            _ExpansionData = value
        End Set
    End Property
    Public Property FunctionCode() As String
        Get
            Return _FunctionCode
        End Get
        Set(ByVal value As String)
            _FunctionCode = value
            ' Recomputed on every assignment, including an empty code, so Programmable never
            ' reflects an earlier code.
            _Programmable = Utils.CanProgram(_FunctionCode)
        End Set
    End Property
    Public Property FunctionName() As String
        Get
            Return _FunctionName
        End Get
        Set(ByVal value As String)
            _FunctionName = value
        End Set
    End Property
    Public Property FunctionAbbr() As String
        Get
            Return _FunctionAbbr
        End Get
        Set(ByVal value As String)
            _FunctionAbbr = value
        End Set
    End Property
    Public ReadOnly Property Programmable() As Boolean
        Get
            Return _Programmable
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal buttonNumber As Integer)
        ' The number is fixed here because ButtonNumber has no setter.
        Me._ButtonNumber = buttonNumber
    End Sub

#End Region

End Class
