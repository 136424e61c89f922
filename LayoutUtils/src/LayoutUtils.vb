Imports System.Drawing
Imports System.Windows.Forms


''' <summary>
''' Holds only shared routines. Each one walks ctrl and every nested control, widening one kind of
''' control, and reports a failure as a message starting with a routine name rather than throwing.
''' </summary>
Public Class LayoutUtils

    '=========================================================================================
    ' Name: AdjustAll
    ' Purpose: adjust the width of every applicable control under the control given
    ' Arguments: the control to adjust
    ' Returns: "" if successful
    ' Date: 2/12/05
    ' Notes: Forwards to specific routines which test on control type and deal with each
    '        separately
    '=========================================================================================
    Public Shared Function AdjustAll(ByVal ctrl As Control) As String
        Dim retVal As String
        retVal = String.Empty

        ' Each pass walks the whole tree on its own. The first pass to return a message stops the
        ' rest, so control kinds later in this order are left unadjusted after a failure.
        Try
            retVal = AdjustButtons(ctrl)
            If retVal <> String.Empty Then Return retVal

            retVal = AdjustCheckBoxes(ctrl)
            If retVal <> String.Empty Then Return retVal

            retVal = AdjustComboBoxes(ctrl)
            If retVal <> String.Empty Then Return retVal

            retVal = AdjustTextBoxes(ctrl)
            If retVal <> String.Empty Then Return retVal

            retVal = AdjustLabels(ctrl)
            If retVal <> String.Empty Then Return retVal

            retVal = AdjustRadioButtons(ctrl)
            If retVal <> String.Empty Then Return retVal
        Catch ex As Exception
            retVal = "AdjustAll: " & ex.Message
            Return retVal
        End Try

        Return String.Empty
    End Function


    '=========================================================================================
    ' Name: AdjustButtons
    ' Purpose: adjust the width of every button under the control given
    ' Arguments: the control to adjust
    ' Returns: "" if successful
    ' Date: 2/12/05
    ' Notes: checks to see if the control passed in is a command button, and, if so,
    '        adjusts its width. Then tests if it's a container (all o the objects on container
    '        controls) and, if so, calls again, recursively.  The only control needed is the form
    '        since everything within the form should be accessible from the form (collection).
    '=========================================================================================
    Public Shared Function AdjustButtons(ByVal ctrl As Control) As String

        Try
            Dim textWidth As Integer

            ' Check boxes and radio buttons derive from ButtonBase, not Button, so this test
            ' leaves them to their own routines. Classes derived from Button are widened too.
            If TypeOf ctrl Is Button Then
                Dim btn As Button
                btn = CType(ctrl, Button)
                ' AutoSize controls size themselves to their content and are left alone.
                If Not (btn.AutoSize) Then
                    Dim sz As SizeF
                    Using g As Graphics = btn.CreateGraphics
                        sz = g.MeasureString(btn.Text, btn.Font)
                    End Using
                    ' The 25% margin leaves room around the text, so text measuring 80 pixels
                    ' gives 100. CInt rounds half to even, so 100.5 becomes 100. The width only
                    ' ever grows here.
                    textWidth = CInt(sz.Width * 1.25)
                    If btn.Width < textWidth Then
                        btn.Width = textWidth
                    End If
                End If
            End If

            ' For containers - loop through and call for each object.
            For Each lObj As Control In ctrl.Controls
                ' The nested call's result is not read, as in every routine here. It traps its own
                ' exceptions, so a failure below ctrl never reaches the caller and the walk moves
                ' on to the next sibling.
                AdjustButtons(lObj)
            Next lObj
        Catch ex As Exception
            Return "AdjustButtons: " & ex.Message
        End Try

        Return String.Empty
    End Function


    '=========================================================================================
    ' Name: AdjustCheckBoxes
    ' Purpose: adjust the width of every check box under the control given
    ' Arguments: the control to adjust
    ' Returns: "" if successful
    ' Date: 2/12/05
    ' Notes: Checks to see if the control passed in is a checkbox, and, if so,
    '        adjusts its width. Then tests if it's a container (all of the objects on container
    '        controls) and, if so, calls again, recursively.  The only control needed is the form
    '        since everything within the form should be accessible from the form (collection).
    '=========================================================================================
    Public Shared Function AdjustCheckBoxes(ByVal ctrl As Control) As String

        Try
            Dim textWidth As Integer
            ' The width of the checkbox rectangle.
            Const lBOX As Integer = 40

            If TypeOf ctrl Is CheckBox Then
                Dim chk As CheckBox
                chk = CType(ctrl, CheckBox)
                If Not (chk.AutoSize) Then
                    Dim sz As SizeF
                    Using g As Graphics = chk.CreateGraphics
                        sz = g.MeasureString(chk.Text, chk.Font)
                    End Using
                    ' Text measuring 80 pixels gives 80 * 1.25 + 40 = 140.
                    textWidth = CInt((sz.Width * 1.25) + lBOX)
                    If chk.Width < textWidth Then
                        chk.Width = textWidth
                    End If
                End If
            End If

            ' For containers - loop through and call for each object.
            For Each lObj As Control In ctrl.Controls
                AdjustCheckBoxes(lObj)
            Next lObj
        Catch ex As Exception
            Return "AdjustCheckBoxes: " & ex.Message
        End Try

        Return String.Empty
    End Function

    '=========================================================================================
    ' Name: AdjustComboBoxes
    ' Purpose: adjust the width of every combo box under the control given
    ' Arguments: the control to adjust
    ' Returns: "" if successful
    ' Date: 2/12/05
    ' Notes: checks to see if the control passed in is a combo box, and, if so, adjusts its width. 
    '        Then tests if it's a container (all of the objects on container controls) and, if so, 
    '        calls again, recursively. The only control needed is the form
    '        since everything within the form should be accessible from the form (collection).
    '=========================================================================================
    Public Shared Function AdjustComboBoxes(ByVal ctrl As Control) As String

        Try
            Dim textWidth As Integer
            Dim biggestWidth As Integer
            Dim value As Object

            If TypeOf ctrl Is ComboBox Then
                Dim cbo As ComboBox
                cbo = CType(ctrl, ComboBox)
                ' An empty list leaves the width as it is.
                If cbo.Items.Count > 0 Then
                    biggestWidth = 0
                    ' The width follows the widest item, not the text currently shown.
                    For Each value In cbo.Items
                        Dim sz As SizeF
                        Using g As Graphics = cbo.CreateGraphics
                            sz = g.MeasureString(value.ToString, cbo.Font)
                        End Using
                        textWidth = CInt(sz.Width * 1.25)
                        If textWidth > biggestWidth Then
                            biggestWidth = textWidth
                        End If
                    Next value
                    ' Unlike the other routines, this sets Width outright, so a wide combo box can
                    ' shrink. With a height of 21, a widest item of 80 pixels gives 100 + 21 =
                    ' 121. If every item measures under 21, the width becomes 42.
                    If biggestWidth < cbo.Height Then
                        cbo.Width = cbo.Height * 2
                    Else
                        cbo.Width = biggestWidth + cbo.Height
                    End If
                End If
            End If

            'For containers - loop through and call for each object.
            For Each lObj As Control In ctrl.Controls
                AdjustComboBoxes(lObj)
            Next lObj
        Catch ex As Exception
            Return "AdjustComboBoxes: " & ex.Message
        End Try

        Return String.Empty
    End Function

    '=========================================================================================
    ' Name: AdjustTextBoxes
    ' Purpose: adjust the width of every text box under the control given
    ' Arguments: the control to adjust
    ' Returns: "" if successful
    ' Date: 2/12/05
    ' Notes: Checks to see if the control passed in is a text box, and, if so, adjusts its width.
    '        Then tests if it's a container (all of the objects on container controls) and, if so, 
    '        calls again, recursively.  The only control needed is the form
    '        since everything within the form should be accessible from the form (collection).
    '=========================================================================================
    Public Shared Function AdjustTextBoxes(ByVal ctrl As Control) As String

        Try
            Dim textWidth As Integer
            ' RichTextBox and MaskedTextBox derive from TextBoxBase, not TextBox, so this test
            ' skips them.
            If TypeOf ctrl Is TextBox Then
                Dim txt As TextBox
                txt = CType(ctrl, TextBox)
                ' Text boxes are sized by their current content, and AutoSize is not checked. An
                ' empty box is left unchanged, and one filled later is not resized until this runs
                ' again.
                If txt.Text <> String.Empty Then
                    Dim sz As SizeF
                    Using g As Graphics = txt.CreateGraphics
                        sz = g.MeasureString(txt.Text, txt.Font)
                    End Using
                    textWidth = CInt(sz.Width * 1.25)
                    If txt.Width < textWidth Then
                        txt.Width = textWidth
                    End If
                End If
            End If

            ' For containers - loop through and call for each object
            For Each lObj As Control In ctrl.Controls
                AdjustTextBoxes(lObj)
            Next lObj
        Catch ex As Exception
            Return "AdjustEntryBoxes: " & ex.Message
        End Try

        Return String.Empty
    End Function


    '=========================================================================================
    ' Name: AdjustLabels
    ' Purpose: adjust the width of every label under the control given
    ' Arguments: the control to adjust
    ' Returns: "" if successful
    ' Date: 2/12/05
    ' Notes: Checks to see if the control passed in is a label, and, if so, adjusts its width.
    '        Then tests if it's a container (all of the objects on container controls) and, if so, 
    '        calls again, recursively.  The only control needed is the form
    '        since everything within the form should be accessible from the form (collection).
    '=========================================================================================
    Public Shared Function AdjustLabels(ByVal ctrl As Control) As String

        Try
            Dim textWidth As Integer

            ' LinkLabel derives from Label, so link labels are widened here as well.
            If TypeOf ctrl Is Label Then
                Dim lbl As Label
                lbl = CType(ctrl, Label)
                If Not lbl.AutoSize Then
                    Dim sz As SizeF
                    Using g As Graphics = lbl.CreateGraphics
                        sz = g.MeasureString(lbl.Text, lbl.Font)
                    End Using
                    ' Labels get a 20% margin, not the 25% used elsewhere, so 80 pixels gives 96.
                    textWidth = CInt(sz.Width * 1.2)
                    If lbl.Width < textWidth Then
                        lbl.Width = textWidth
                    End If
                End If
            End If

            ' For containers - loop through and call for each object
            For Each lObj As Control In ctrl.Controls
                AdjustLabels(lObj)
            Next lObj
        Catch ex As Exception
            Return "AdjustLabels: " & ex.Message
        End Try

        Return String.Empty
    End Function

    '=========================================================================================
    ' Name: AdjustRadioButtons
    ' Purpose: adjust the width of every radio button under the control given
    ' Arguments: the control to adjust
    ' Returns: "" if successful
    ' Date: 2/12/05
    ' Notes: checks to see if the control passed in is a radiobutton, and, if so, adjusts
    '        its width.  Then tests if it's a container (all of the objects on container controls)
    '        and, if so, calls again, recursively.  The only control needed is the form
    '        since everything within the form should be accessible from the form (collection).
    '=========================================================================================
    Public Shared Function AdjustRadioButtons(ByVal ctrl As Control) As String

        Try
            Dim textWidth As Integer
            ' The width of the Radiobutton rectangle.
            Const lBOX As Integer = 40

            If TypeOf ctrl Is RadioButton Then
                Dim rdo As RadioButton
                rdo = CType(ctrl, RadioButton)
                If Not (rdo.AutoSize) Then
                    Dim sz As SizeF
                    Using g As Graphics = rdo.CreateGraphics
                        sz = g.MeasureString(rdo.Text, rdo.Font)
                    End Using
                    ' This is the same sum as for check boxes, so 80 pixels of text gives 140.
                    textWidth = CInt((sz.Width * 1.25) + lBOX)
                    If rdo.Width < textWidth Then
                        rdo.Width = textWidth
                    End If
                End If
            End If

            ' For containers - loop through and call for each object.
            For Each lObj As Control In ctrl.Controls
                AdjustRadioButtons(lObj)
            Next lObj
        Catch ex As Exception
            Return "AdjustRadioButtons: " & ex.Message
        End Try

        Return String.Empty
    End Function

End Class
