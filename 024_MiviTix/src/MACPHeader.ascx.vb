Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

#Region "Code for Dynamic Labels -- All from CheckValidEntry and below -- Needs to be common across all Modules"

    ''' <summary>
    ''' Replaces a "{Tag}" placeholder in the label text passed as Params(0) with the control's
    ''' current text. For example, with label "Qty for {Order_No}", Tag "Order_No" and Text "42",
    ''' the result is "Qty for 42". On any guard failure it returns the label unchanged, or "" if
    ''' there was none.
    ''' </summary>
    Private Function ResolveName(ByRef objControl As System.Windows.Forms.Control, _
        ByVal Params As Object()) As Object
        '' Do an evaluation on the Label wherever required
        '' remember the NAtO numbers etc into variables
        '' There is at least one parameter -- the name of the control for which
        '' we are resolving the label
        Dim strLabelName As String = ""
        Try
            If Params Is Nothing Then
                Return strLabelName
            Else
                If Params.GetLength(0) > 0 Then
                    ' If Params(0) is Nothing, GetType throws and the Catch returns "".
                    If Params(0).GetType.Equals(GetType(System.String)) = False Then
                        Return strLabelName
                    End If
                    strLabelName = CStr(Params(0))
                    If strLabelName.Length <= 0 Then
                        Return ""
                    End If
                Else
                    Return strLabelName
                End If
            End If
            '' Now we check for the objControl which is the control that needs to be resolved
            If objControl Is Nothing Then
                Return strLabelName
            End If
            '' Obviously we can't handle anyother control type
            If ((objControl.GetType.Equals(GetType(System.Windows.Forms.TextBox)) = False) And _
                (objControl.GetType.Equals(GetType(TextBoxExtraInfo)) = False) And _
                    (objControl.GetType.Equals(GetType(System.Windows.Forms.ComboBox)) = False) And _
                        (objControl.GetType.Equals(GetType(LabeledComboBox)) = False) And _
                            (objControl.GetType.Equals(GetType(LabeledTextBox)) = False) And _
                                (objControl.GetType.Equals(GetType(GaldeVio)) = False)) Then
                '' This error handling needs to be done better -- that is for later
                Return strLabelName
            End If
            If objControl.Tag Is Nothing Then
                '' We cant do anything if Tag is Nothing
                Return strLabelName
            End If
            If objControl.Tag.ToString().Length <= 0 Then
                Return strLabelName
            Else
                '' We assume we are dealing with text here - do a replacement
                strLabelName = strLabelName.Replace(CStr("{" & objControl.Tag & "}"), objControl.Text)
                ' Arrays are reference types, so writing back into Params(0) changes the caller's
                ' array even though Params is passed ByVal.
                Params(0) = strLabelName
                Return strLabelName
            End If
        Catch ex As Exception
            Return strLabelName
        End Try
    End Function

    ''' <summary>
    ''' Returns False only when the control is required and blank. Every bad argument or unexpected
    ''' state returns True, so a caller can never be blocked by this check.
    ''' </summary>
    Private Function CheckValidEntry(ByRef objControl As System.Windows.Forms.Control, _
        ByVal params As Object()) As Object
        Dim bolShowMessage As Boolean
        Dim strLabelName As String = ""
        Dim dictResult As Generic.Dictionary(Of String, String) = Nothing
        bolShowMessage = False

        Try
            '' Before doing any tests, validate the parameters passed. If customer wanted
            '' error handling, it would be called (just a bit of error handling)
            If objControl Is Nothing Then
                Return True
            End If
            '' For now let us disallow all controls other than MTextBox, Datetime, Combo and Falcon combo
            '' This needs to be laid out better.
            If ((objControl.GetType.Equals(GetType(System.Windows.Forms.TextBox)) = False) And _
                (objControl.GetType.Equals(GetType(TextBoxExtraInfo)) = False) And _
                    (objControl.GetType.Equals(GetType(GaldeVio)) = False) And _
                        (objControl.GetType.Equals(GetType(System.Windows.Forms.ComboBox)) = False) And _
                            (objControl.GetType.Equals(GetType(LabeledComboBox)) = False) And _
                                (objControl.GetType.Equals(GetType(LabeledTextBox)) = False)) Then
                '' This error handling needs to be done better -- that is for later
                Return True
            End If
            If objControl.Tag Is Nothing Then
                '' We cant do anything if Tag is Nothing
                Return True
            End If
            If objControl.Tag.ToString().Length <= 0 Then
                ' We cant do anything if Tag is not the table.column format
                Return True
            End If
            '' At least the vba call should have the Dictionary object and the bool
            If params Is Nothing Then
                '' Error, but cannot do any internal error handling. If needed
                '' make this configurable or log this
                '' Also we return the value as True to ensure system behaves as usual
                Return True
            End If
            '' We have no parameters. Just end here with error
            '' But we would expect at least a Dictionary object
            If params.GetLength(0) <= 1 Then
                Return True
            End If
            '' Obviously the Dictionary object if type is not right
            If params(0).GetType.Equals(GetType(Global.System.Collections.Generic.Dictionary(Of String, String))) = False Then
                Return True
            End If
            '' The second parameter has to be a boolean
            If params(1).GetType.Equals(GetType(Boolean)) = False Then
                Return True
            End If
            '' We might want to repeat this code -- ideally --- much better in the
            '' calling call using casts
            dictResult = CType(params(0), Global.System.Collections.Generic.Dictionary(Of String, String))
            bolShowMessage = CBool(params(1))
            '' Obviously we cant do anything
            If dictResult.Count <= 0 Then
                '' Cannot do anything
                Return True
            End If
            '' This is a meaningful call -- now based on the "handlers" available/not available
            '' do the appropriate thing
            If dictResult(CStr(objControl.Tag)) Is Nothing Then
                '' Just return without doing anything
                Return True
            Else
                '' Field is available check if it has the corresponding value and act on it
                Dim bolResult As Boolean = False
                ' Conditioned this because GaldeVio.Text throws exception
                If Not objControl.GetType.Equals(GetType(GaldeVio)) Then
                    bolResult = (objControl.Text.Length > 0)
                Else
                    ' A Value of zero ticks (DateTime.MinValue) counts as empty. Any other date
                    ' counts as filled.
                    bolResult = (CType(objControl, GaldeVio).Value.Ticks > 0)
                End If
                If bolResult = False Then
                    '' Set the focus to the appropriate control - Checking if SkipFocusOnValidate is set
                    If SkipFocusOnValidate = False Then
                        Dim objTabPage As Windows.Forms.Control = GetTabPage(objControl)
                        If (objTabPage Is Nothing) = False Then
                            ' The owning tab is selected before Focus is called, because a control
                            ' on a tab page that is not shown is not visible and cannot take
                            ' focus.
                            tabHeader.SelectedTab = CType(objTabPage, TabPage)
                        End If
                        objTabPage = Nothing
                        objControl.Focus()        '' Set the focus to the possible corresponding control
                    End If
                    ' The message is shown after focus has moved, so when the box closes the user
                    ' is already at the empty field.
                    If bolShowMessage = True Then
                        ' Underscores in the Tag become spaces for display, so Tag "Order_No"
                        ' shows as "Field [Order No] is required."
                        MessageBox.Show(("Field [FIELD_NAME] is required." & vbCrLf & "Please enter an appropriate value.").Replace("FIELD_NAME", objControl.Tag.ToString.Replace("_", " ")), "Required Field", _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    '' Required yes, but got blank value
                    Return False
                Else
                    '' Value exists in the required field
                    Return True
                End If
            End If
        Catch ex As Exception
            ' Any exception counts as valid, matching the other guard returns.
            Return True
        Finally
            dictResult = Nothing
        End Try
    End Function

    '' This one is just handler. Do we have to get this - I dont recall
    Private Function ClearLabelHandlers(ByRef objControl As System.Windows.Forms.Control, _
        ByVal Params As Object()) As Object
        Dim strLabelName As String = ""
        Dim dictResult As Generic.Dictionary(Of String, String) = Nothing
        Try
            '' If the control is not label, we do not care 
            If objControl Is Nothing Then
                Return Nothing
            End If
            If objControl.GetType.Equals(GetType(System.Windows.Forms.Label)) = False Then
                Return Nothing
            End If
            If objControl.Tag Is Nothing Then
                Return Nothing
            End If
            If objControl.Tag.ToString().Length <= 0 Then
                Return Nothing
            Else
                '' At least the vba call should have the Dictionary object and the bool
                If Params Is Nothing Then
                    Return Nothing
                End If
                '' We have no parameters. Just end here with error
                '' But we would expect at least a Dictionary object
                If Params.GetLength(0) <= 0 Then
                    Return Nothing
                End If
                '' Obviously the Dictionary object if type is not right
                If Params(0).GetType.Equals(GetType(Generic.Dictionary(Of String, String))) = False Then
                    Return Nothing
                End If
                '' We might want to repeat this code -- ideally --- much better in the
                '' calling call using casts
                dictResult = CType(Params(0), Global.System.Collections.Generic.Dictionary(Of String, String))
                '' Obviously we cant do anything
                If dictResult.Count <= 0 Then
                    '' Cannot do anything
                    Return Nothing
                End If
                '' This is a meaningful call -- now based on the "handlers" available/not available
                '' do the appropriate thing
                If dictResult(CStr(objControl.Tag)) Is Nothing Then
                    '' Just return without doing anything
                    Return Nothing
                Else
                    '' Field is available, reset to initial
                    objControl.Font = New Font(objControl.Font, FontStyle.Regular)
                    objControl.ForeColor = Color.Black
                    ' RemoveHandler removes one subscription only. A label that was set twice
                    ' still keeps one handler.
                    RemoveHandler objControl.FontChanged, AddressOf RequiredLabel_FontChanged
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            dictResult = Nothing
        End Try
    End Function

    '' This one is just handler. Do we have to get this - I dont recall
    Private Function SetLabelHandlers(ByRef objControl As System.Windows.Forms.Control, _
        ByVal Params As Object()) As Object
        Dim strLabelName As String = ""
        Dim dictResult As Generic.Dictionary(Of String, String) = Nothing
        Try
            '' If the control is not label, we do not care 
            If objControl Is Nothing Then
                Return Nothing
            End If
            If objControl.GetType.Equals(GetType(System.Windows.Forms.Label)) = False Then
                Return Nothing
            End If
            If objControl.Tag Is Nothing Then
                Return Nothing
            End If
            If objControl.Tag.ToString().Length <= 0 Then
                Return Nothing
            Else
                '' At least the vba call should have the Dictionary object and the bool
                If Params Is Nothing Then
                    Return Nothing
                End If
                '' We have no parameters. Just end here with error
                '' But we would expect at least a Dictionary object
                If Params.GetLength(0) <= 0 Then
                    Return Nothing
                End If
                '' Obviously the Dictionary object if type is not right
                If Params(0).GetType.Equals(GetType(Generic.Dictionary(Of String, String))) = False Then
                    Return Nothing
                End If
                '' We might want to repeat this code -- ideally --- much better in the
                '' calling call using casts
                dictResult = CType(Params(0), Global.System.Collections.Generic.Dictionary(Of String, String))
                '' Obviously we cant do anything
                If dictResult.Count <= 0 Then
                    '' Cannot do anything
                    Return Nothing
                End If
                '' This is a meaningful call -- now based on the "handlers" available/not available
                '' do the appropriate thing
                If dictResult(objControl.Tag.ToString()) Is Nothing Then
                    '' Just return without doing anything
                    Return Nothing
                Else
                    '' Field is available check if it has the corresponding value and act on it
                    objControl.Font = New Font(objControl.Font, FontStyle.Bold)
                    objControl.ForeColor = Color.Red
                    ' The handler is attached after the font change, so making the label bold does
                    ' not raise it. Each call adds one more subscription, so every Set must be
                    ' paired with one Clear.
                    AddHandler objControl.FontChanged, AddressOf RequiredLabel_FontChanged
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            dictResult = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Walks up the parent chain to the nearest TabPage. If no TabPage is found, or something
    ''' fails, it falls back to the currently selected tab. It returns Nothing only if no tab is
    ''' selected.
    ''' </summary>
    Private Function GetTabPage(ByVal objControl As System.Windows.Forms.Control) As System.Windows.Forms.TabPage
        Try
            If objControl Is Nothing Then
                Return Me.tabHeader.SelectedTab
            End If
            If objControl.GetType.Equals(GetType(System.Windows.Forms.TabPage)) = True Then
                Return CType(objControl, System.Windows.Forms.TabPage)
            End If
            While (objControl.Parent Is Nothing) = False
                ' This is an exact type match, so a class derived from TabPage is stepped over and
                ' the search keeps climbing.
                If (objControl.Parent.GetType.Equals(GetType(System.Windows.Forms.TabPage)) = True) Then
                    Return CType(objControl.Parent, System.Windows.Forms.TabPage)
                Else
                    objControl = objControl.Parent
                End If
            End While
            Return Me.tabHeader.SelectedTab
        Catch ex As Exception
            Return Me.tabHeader.SelectedTab
        End Try
    End Function

#End Region

#Region "ActiveX specific code"

    ''' <summary>
    ''' Fills blank required controls with sample values for demonstrations. Only controls whose Tag
    ''' is a key with a non-Nothing value in Params(0) are touched, and all errors are ignored.
    ''' </summary>
    Private Function DemoFillSearch(ByRef objControl As System.Windows.Forms.Control, _
        ByVal Params As Object()) As Object
        Dim strFunctionName As String = ""
        Dim dictFunctions As Generic.Dictionary(Of String, String) = Nothing
        Try
            '' For now let us disallow all controls other than MTextBox, Datetime, Combo and Falcon combo
            '' Can be done later -- will get back to it
            '' This needs to be laid out better.
            If objControl Is Nothing Then
                '' We cant do anything if there is no handle
                Return Nothing
            End If
            If objControl.Tag Is Nothing Then
                '' We cant do anything if Tag is Nothing
                Return Nothing
            End If
            If objControl.Tag.ToString().Length <= 0 Then
                ' We cant do anything if Tag is not the table.column format
                Return Nothing
            End If
            '' At least the vba call should have the Dictionary object and the bool
            If Params Is Nothing Then
                '' Return as none of the parameters are available
                Return Nothing
            End If
            '' We have no parameters. Just end here with error
            '' But we would expect at least a Dictionary object
            If Params.GetLength(0) <= 0 Then
                Return Nothing
            End If
            '' Obviously the Dictionary object if type is not right
            If Params(0).GetType.Equals(GetType(Global.System.Collections.Generic.Dictionary(Of String, String))) = False Then
                Return Nothing
            End If
            '' We might want to repeat this code -- ideally --- much better in the
            '' calling call using casts
            dictFunctions = CType(Params(0), Global.System.Collections.Generic.Dictionary(Of String, String))
            '' Obviously we cant do anything
            If dictFunctions.Count <= 0 Then
                '' Cannot do anything
                Return Nothing
            End If
            '' Now for the appropriate value, fill it in if it is correct
            If dictFunctions(objControl.Tag.ToString()) Is Nothing = False Then
                '' Check the control type. Each has to be manipulated differently
                Select Case objControl.GetType.Name
                    Case GetType(System.Windows.Forms.TextBox).Name, _
                        GetType(MiviTix.TextBoxExtraInfo).Name
                        '' Check if the control has no value. Assign something to it
                        With CType(objControl, System.Windows.Forms.TextBox)
                            '' The assignment has to be checking field types etc.
                            '' Very traditional of Page controls,
                            '' so lets just not worry these boys like Text box etc.
                            '' only worry for combos and date time pickers
                            If .Text.Length <= 0 Then
                                .Text = "Any info"
                            End If
                        End With
                    Case GetType(System.Windows.Forms.ComboBox).Name
                        '' Check if the control has no value. Assign something to it
                        With CType(objControl, System.Windows.Forms.ComboBox)
                            If .Text.Length <= 0 Then
                                ' With an empty list, Next(0, 0) returns 0 and setting
                                ' SelectedIndex to 0 throws, and the Catch ignores it. With one
                                ' item, Next(0, 1) returns 0.
                                .SelectedIndex = New Random().Next(0, .Items.Count)
                            End If
                        End With
                    Case GetType(PTMACPComboCtl.PTMACPCombo).Name
                        With CType(objControl, PTMACPComboCtl.PTMACPCombo)
                            If .Text.Length <= 0 Then
                                ' Each fill creates a new Random. Rows.Count of zero throws the
                                ' same way and is ignored.
                                .SelectedRow = .Table.Rows(New Random().Next(0, .Table.Rows.Count))
                            End If
                        End With
                    Case GetType(GaldeVio).Name
                        With CType(objControl, GaldeVio)
                            ' Unlike the other branches, the date is always overwritten with the
                            ' current time, even when it already holds a value.
                            .Value = Now
                        End With
                End Select
            End If
            Return Nothing
        Catch ex As Exception
            '' Ignore all exceptions
            Return Nothing
        Finally
            dictFunctions = Nothing
        End Try
    End Function

#End Region

End Class
