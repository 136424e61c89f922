''' <summary>
''' Holds one extension's settings in a serializable object: its number, display name, current
''' button index, display language and that language's name, and an array of function buttons. The
''' constructor fills every slot with an unassigned button, so no slot is Nothing right after
''' construction. The properties pass values straight through with no checks.
''' </summary>
<Serializable()> _
Public Class Phone

    Private _CurrentButton As Integer = 0
    Private _Extension As String = String.Empty
    Private _ExtensionName As String = String.Empty
    ''' <summary>
    ''' An upper bound of MAX_BUTTONS - 1 gives MAX_BUTTONS slots; with 40 that is indices 0 to 39.
    ''' </summary>
    Private _FunctionButtons(Utils.MAX_BUTTONS - 1) As FunctionButton
    Private _Language As Utils.LanguageEnum = Utils.LanguageEnum.L_ENGLISH
    ''' <summary>
    ''' Strings.GetString runs InitDefaults on first use, so this works even before
    ''' Strings.Initialize has been called.
    ''' </summary>
    Private _LanguageName As String = Strings.GetString(Utils.LanguageEnum.L_ENGLISH.ToString())

    Public Property CurrentButton() As Integer
        Get
            Return _CurrentButton
        End Get
        Set(ByVal value As Integer)
            _CurrentButton = value
        End Set
    End Property

    Public Property Extension() As String
        Get
            Return _Extension
        End Get
        Set(ByVal value As String)
            _Extension = value
        End Set
    End Property

    Public Property ExtensionName() As String
        Get
            Return _ExtensionName
        End Get
        Set(ByVal value As String)
            _ExtensionName = value
        End Set
    End Property

    Public Property FunctionButtons() As FunctionButton()
        Get
            Return _FunctionButtons
        End Get
        Set(ByVal value As FunctionButton())
            _FunctionButtons = value
        End Set
    End Property

    Friend Property Language() As Utils.LanguageEnum
        Get
            Return _Language
        End Get
        Set(ByVal value As Utils.LanguageEnum)
            _Language = value
        End Set
    End Property

    Public Property LanguageName() As String
        Get
            Return _LanguageName
        End Get
        Set(ByVal value As String)
            _LanguageName = value
        End Set
    End Property

    Public Sub New()
        ' Button numbers start at 1 and array indices at 0, so button i goes to index i - 1. Each
        ' button copies row 0 of Utils.ButtonFunctions, which holds code "00" and whatever name
        ' Utils.Initialize wrote there.
        For i As Integer = 1 To Utils.MAX_BUTTONS
            _FunctionButtons(i - 1) = New FunctionButton(i)
            _FunctionButtons(i - 1).FunctionCode = Utils.ButtonFunctions(0, Utils.FUNCTION_CODE_IDX)
            _FunctionButtons(i - 1).FunctionName = Utils.ButtonFunctions(0, Utils.FUNCTION_NAME_IDX)
            _FunctionButtons(i - 1).FunctionAbbr = Utils.ButtonFunctions(0, Utils.FUNCTION_ABBREVIATION_IDX)
        Next
    End Sub

End Class
