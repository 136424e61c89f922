''' <summary>
''' A modal dialog blocks the test until it closes, so a test first starts a timer that answers it.
''' </summary>
Friend Module Dialogs

    ''' <summary>
    ''' Once a form of type T is shown, it is handed to answer.
    ''' </summary>
    Friend Sub WhenShown(Of T As Form)(ByVal answer As Action(Of T))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim shown As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                If shown IsNot Nothing Then
                    timer.Stop()
                    answer(shown)
                End If
            End Sub
        timer.Start()
    End Sub

End Module
