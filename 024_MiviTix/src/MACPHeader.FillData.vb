' Loads the header's input controls from the current row of an open ADO recordset, and registers
' each bound control as a Field in mdictFields so that later edits reach HeaderDataChanged. Each
' control names its column in its Tag. The type of the column comes from the "Manholes" table at
' DBPath. The other routines act on one control at a time: they wire or unwire Field_GotFocus,
' dispose labeled controls together with their labels, apply the shared mbolReadOnly flag, and
' push the user control's font down. FillData, AddFocusHandlers, RemoveFocusHandlers,
' RemoveLabeledControls, SetReadOnly and UpdateFont share one shape, a ByRef control plus a Params
' array, and each returns Nothing, so they can be applied to every control in the same way.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports ADODB
Imports System.Windows.Forms
Imports PT.APITXLib.PTApp
Imports MiviTix.PTADO

Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

#Region "Controls"
#End Region

#Region "Private Variables"
#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Expects Params(0) to be an open Recordset. It copies the current row's value for the
    ''' control's Tag column into the control, then records the displayed or raw value as a new
    ''' Field. The result is always Nothing, whether the control was filled, skipped or failed.
    ''' Filling the same tagged control twice calls mdictFields.Add with the same key again; if that
    ''' Add is rejected, the exception ends in the Catch.
    ''' </summary>
    Private Function FillData(ByRef objControl As Control, ByVal Params() As Object) As Object
        Dim intFieldCount As Integer = 0
        Dim objADOrs As Recordset = Nothing

        Dim objField As Field = Nothing
        Try
            If objControl Is Nothing Then Return Nothing
            If Params Is Nothing Then Return Nothing
            If Params.Length <= 0 Then Return Nothing
            ' Compares the exact runtime type, so only a RecordsetClass instance passes, not a
            ' value of any other type. A Nothing in Params(0) throws here, and the Catch turns
            ' that into a silent return.
            If Params(0).GetType.Equals(GetType(RecordsetClass)) = False Then Return Nothing

            objADOrs = Params(0)
            'If the recordset is closed so just leave.
            If objADOrs.State <> ObjectStateEnum.adStateOpen Then Return Nothing
            'We only need to loop though the controls on the for that support field data.
            With objADOrs
                Dim bolFound As Boolean
                Dim objRow As DataRow
                ' Each Case compares exact types, so a control whose type is a subclass of a
                ' listed type matches no Case. Such a control is left unfilled and gets no Field.
                Select Case True
                    Case GetType(GaldeVio).Equals(objControl.GetType)
                        ' A control with no Tag or an empty Tag is not data-bound. It is left
                        ' untouched and nothing is added to mdictFields.
                        If CType(objControl, GaldeVio).Tag IsNot Nothing Then
                            If CType(objControl, GaldeVio).Tag.ToString.Length > 0 Then
                                ' AndAlso skips the Fields.Item lookup when the recordset is at
                                ' EOF, so an empty recordset clears the control instead of raising
                                ' an error. A Tag that names no column makes Fields.Item throw,
                                ' and the whole call then ends in the Catch with no Field added.
                                If .EOF = False AndAlso .Fields.Item(CType(objControl, GaldeVio).Tag.ToString).Value IsNot Nothing Then
                                    If DBNull.Value.Equals(.Fields.Item(CType(objControl, GaldeVio).Tag.ToString).Value) = False Then
                                        CType(objControl, GaldeVio).Value = CDate(.Fields.Item(CType(objControl, GaldeVio).Tag.ToString).Value)
                                    Else
                                        ' CDate(Nothing) gives the default Date, 1 January of year
                                        ' 1 with Ticks = 0. This value stands for "no date" both
                                        ' here and in the Ticks test below.
                                        CType(objControl, GaldeVio).Value = CDate(Nothing)
                                    End If
                                Else
                                    CType(objControl, GaldeVio).Value = CDate(Nothing)
                                End If
                                objField = New Field
                                With objField
                                    ' For example, a DBNull date sets Value to the default Date,
                                    ' Ticks is 0, and Data becomes "" rather than a year-1 date
                                    ' string.
                                    If CType(objControl, GaldeVio).Value.Ticks = 0 Then
                                        .Data = ""
                                    Else
                                        .Data = CType(objControl, GaldeVio).Value.ToString
                                    End If
                                    .FieldName = CType(objControl, GaldeVio).Tag.ToString
                                    ' The label is the column name with underscores turned into
                                    ' spaces. For example, a Tag of "Rim_To_Grade" gives the label
                                    ' "Rim To Grade".
                                    .Label = CType(objControl, GaldeVio).Tag.ToString.Replace("_", " ")
                                    ' The data type is looked up by column name in the "Manholes"
                                    ' table of the database at DBPath, not taken from the
                                    ' recordset's own field.
                                    .DataType = PTADO.GetFieldType(Me.DBPath, "Manholes", .FieldName)
                                    ' Each new Field gets its own DataChanged subscription to
                                    ' HeaderDataChanged, so any change to a Field raised through
                                    ' DataChanged is reported to this control.
                                    AddHandler .DataChanged, AddressOf HeaderDataChanged
                                End With
                                ' The Field is keyed by the Tag column name, the same key used for
                                ' its FieldName.
                                mdictFields.Add(objField.FieldName, objField)
                                objField = Nothing
                            End If
                        End If
                    Case GetType(CheckBox).Equals(objControl.GetType)
                        If CType(objControl, CheckBox).Tag IsNot Nothing Then
                            If CType(objControl, CheckBox).Tag.ToString.Length > 0 Then
                                If .EOF = False AndAlso .Fields.Item(CType(objControl, CheckBox).Tag.ToString).Value IsNot Nothing Then
                                    If DBNull.Value.Equals(.Fields.Item(CType(objControl, CheckBox).Tag.ToString).Value) = False Then
                                        ' Option Strict Off allows this late-bound compare against
                                        ' 0. Any nonzero value, such as 1 or -1, checks the box.
                                        If .Fields.Item(CType(objControl, CheckBox).Tag.ToString).Value = 0 Then
                                            CType(objControl, CheckBox).Checked = False
                                        Else
                                            CType(objControl, CheckBox).Checked = True
                                        End If
                                    Else
                                        ' CType(Nothing, Boolean) is False, so a null or missing
                                        ' value leaves the box unchecked.
                                        CType(objControl, CheckBox).Checked = CType(Nothing, Boolean)
                                    End If
                                Else
                                    CType(objControl, CheckBox).Checked = CType(Nothing, Boolean)
                                End If
                                objField = New Field
                                With objField
                                    .Data = CType(objControl, CheckBox).Checked
                                    .FieldName = CType(objControl, CheckBox).Tag.ToString
                                    .Label = CType(objControl, CheckBox).Tag.ToString.Replace("_", " ")
                                    .DataType = PTADO.GetFieldType(Me.DBPath, "Manholes", .FieldName)
                                    AddHandler .DataChanged, AddressOf HeaderDataChanged
                                End With
                                mdictFields.Add(objField.FieldName, objField)
                                objField = Nothing
                            End If
                        End If
                    Case GetType(TextBoxExtraInfo).Equals(objControl.GetType)
                        If CType(objControl, TextBoxExtraInfo).Tag IsNot Nothing Then
                            If CType(objControl, TextBoxExtraInfo).Tag.ToString.Length > 0 Then
                                If .EOF = False AndAlso .Fields.Item(CType(objControl, TextBoxExtraInfo).Tag.ToString).Value IsNot Nothing Then
                                    If DBNull.Value.Equals(.Fields.Item(CType(objControl, TextBoxExtraInfo).Tag.ToString).Value) = False Then
                                        ' The three GPS boxes show their value formatted as
                                        ' longitude, latitude or elevation through ctlPTGPS. Any
                                        ' other TextBoxExtraInfo keeps whatever Text it already
                                        ' had.
                                        Select Case CType(objControl, TextBoxExtraInfo).Name
                                            Case Me.txtGPSX.Name
                                                CType(objControl, TextBoxExtraInfo).Text = PTGPS.GPSFormat(.Fields.Item(CType(objControl, TextBoxExtraInfo).Tag.ToString).Value, PTGPS.CoordType.ctLongitude, Me.ctlPTGPS)
                                            Case Me.txtGPSY.Name
                                                CType(objControl, TextBoxExtraInfo).Text = PTGPS.GPSFormat(.Fields.Item(CType(objControl, TextBoxExtraInfo).Tag.ToString).Value, PTGPS.CoordType.ctLatitude, Me.ctlPTGPS)
                                            Case Me.txtGPSZ.Name
                                                CType(objControl, TextBoxExtraInfo).Text = PTGPS.GPSFormat(.Fields.Item(CType(objControl, TextBoxExtraInfo).Tag.ToString).Value, PTGPS.CoordType.ctElevation, Me.ctlPTGPS)
                                        End Select
                                        ' ExtraTag keeps the raw column value alongside the
                                        ' formatted Text, and it is ExtraTag, not Text, that the
                                        ' Field records below.
                                        CType(objControl, TextBoxExtraInfo).ExtraTag = .Fields.Item(CType(objControl, TextBoxExtraInfo).Tag.ToString).Value
                                        ' Runs the decimal validation on every TextBoxExtraInfo.
                                        ' It uses a fresh CancelEventArgs, and its Cancel result
                                        ' is ignored.
                                        Call DecimalNumber_Validating(objControl, New System.ComponentModel.CancelEventArgs)
                                    Else
                                        CType(objControl, TextBoxExtraInfo).Text = ""
                                        CType(objControl, TextBoxExtraInfo).ExtraTag = ""
                                    End If
                                Else
                                    CType(objControl, TextBoxExtraInfo).Text = ""
                                    CType(objControl, TextBoxExtraInfo).ExtraTag = ""
                                End If
                                objField = New Field
                                With objField
                                    ' Data comes from the raw ExtraTag value, so the Field holds
                                    ' the unformatted coordinate rather than the GPS display text.
                                    .Data = CType(objControl, TextBoxExtraInfo).ExtraTag
                                    .FieldName = CType(objControl, TextBoxExtraInfo).Tag.ToString
                                    .Label = CType(objControl, TextBoxExtraInfo).Tag.ToString.Replace("_", " ")
                                    .DataType = PTADO.GetFieldType(Me.DBPath, "Manholes", .FieldName)
                                    AddHandler .DataChanged, AddressOf HeaderDataChanged
                                End With
                                mdictFields.Add(objField.FieldName, objField)
                                objField = Nothing
                            End If
                        End If
                    ' A LabeledTextBox is handled through a TextBox cast, so it gets the same
                    ' trimming and name-based validation as a plain TextBox.
                    Case GetType(TextBox).Equals(objControl.GetType), GetType(LabeledTextBox).Equals(objControl.GetType)
                        If CType(objControl, TextBox).Tag IsNot Nothing Then
                            If CType(objControl, TextBox).Tag.ToString.Length > 0 Then
                                If .EOF = False AndAlso .Fields.Item(CType(objControl, TextBox).Tag.ToString).Value IsNot Nothing Then
                                    If DBNull.Value.Equals(.Fields.Item(CType(objControl, TextBox).Tag.ToString).Value) = False Then
                                        ' With Option Strict Off, the field value is converted to
                                        ' a string implicitly. It is then trimmed, so padding from
                                        ' fixed-width columns does not reach the box.
                                        CType(objControl, TextBox).Text = .Fields.Item(CType(objControl, TextBox).Tag.ToString).Value
                                        CType(objControl, TextBox).Text = CType(objControl, TextBox).Text.Trim
                                        ' Names are compared in upper case. Each validator is
                                        ' called directly, with a new CancelEventArgs whose result
                                        ' is not used, only for the boxes listed in its Case.
                                        ' Other text boxes skip validation.
                                        Select Case objControl.Name.ToUpper
                                            Case Me.txtTime.Name.ToUpper
                                                txtTime_Validating(objControl, New System.ComponentModel.CancelEventArgs)
                                            Case Me.txtYearBuilt.Name.ToUpper, Me.txtYearRehabilitated.Name.ToUpper
                                                Year_Validating(objControl, New System.ComponentModel.CancelEventArgs)
                                            Case Me.txtHoleNumber.Name.ToUpper, Me.txtStepNumber.Name.ToUpper
                                                PositiveNumber_Validating(objControl, New System.ComponentModel.CancelEventArgs)
                                            Case Me.txtFrameBearingSurfaceDepth.Name.ToUpper, Me.txtFrameBearingSurfaceWidth.Name.ToUpper, Me.txtFrameClearOpeningDiameter.Name.ToUpper, Me.txtFrameOffsetDistance.Name.ToUpper, Me.txtFrameDepth.Name.ToUpper, Me.txtRimToInvert.Name.ToUpper, Me.txtGradeToInvert.Name.ToUpper, Me.txtRimToGrade.Name.ToUpper, Me.txtCoverSize.Name.ToUpper, Me.txtCoverSizeWidth.Name.ToUpper, Me.txtCoverBearingSurfaceDiameter.Name.ToUpper, Me.txtCoverBearingSurfaceDiameterWidth.Name.ToUpper, Me.txtRingAdjustmentHeight.Name.ToUpper, Me.txtChimneyClearOpeningDiameter.Name.ToUpper, Me.txtChimneyDepth.Name.ToUpper, Me.txtConeDepth.Name.ToUpper, Me.txtWallDepth.Name.ToUpper, Me.txtWallDiameter.Name.ToUpper, Me.txtWallWidth.Name.ToUpper, Me.txtPressureValue.Name.ToUpper
                                                DecimalNumber_Validating(objControl, New System.ComponentModel.CancelEventArgs)
                                        End Select
                                    Else
                                        CType(objControl, TextBox).Text = ""
                                    End If
                                Else
                                    CType(objControl, TextBox).Text = ""
                                End If
                                objField = New Field
                                With objField
                                    ' Text is read after the validator has run, so the Field
                                    ' records whatever text the validator left in the box.
                                    .Data = CType(objControl, TextBox).Text
                                    .FieldName = CType(objControl, TextBox).Tag.ToString
                                    .Label = CType(objControl, TextBox).Tag.ToString.Replace("_", " ")
                                    .DataType = PTADO.GetFieldType(Me.DBPath, "Manholes", .FieldName)
                                    AddHandler .DataChanged, AddressOf HeaderDataChanged
                                End With
                                mdictFields.Add(objField.FieldName, objField)
                                objField = Nothing
                            End If
                        End If
                    Case GetType(PTMACPComboCtl.PTMACPCombo).Equals(objControl.GetType), GetType(LabeledComboBox).Equals(objControl.GetType)
                        bolFound = False
                        If CType(objControl, ComboBox).Tag IsNot Nothing Then
                            If CType(objControl, ComboBox).Tag.ToString.Length > 0 Then
                                ' Null, missing and EOF are all tested in one condition here. Any
                                ' of them falls through to the inspection-level default or to an
                                ' empty selection.
                                If .EOF = False AndAlso .Fields.Item(CType(objControl, ComboBox).Tag.ToString).Value IsNot Nothing AndAlso DBNull.Value.Equals(.Fields.Item(CType(objControl, ComboBox).Tag.ToString).Value) = False Then
                                    objRow = Nothing
                                    'First try looking for an exact match.
                                    For Each objRow In CType(objControl, PTMACPComboCtl.PTMACPCombo).Table.Rows
                                        If objRow.Item(CType(objControl, PTMACPComboCtl.PTMACPCombo).DisplayMember).ToString.ToUpper = .Fields.Item(CType(objControl, ComboBox).Tag.ToString).Value.ToString.ToUpper Then
                                            CType(objControl, PTMACPComboCtl.PTMACPCombo).SelectedRow = objRow
                                            bolFound = True
                                            Exit For
                                        End If
                                    Next
                                    'If an exact match was not found, look for a partial match.
                                    If bolFound = False AndAlso .Fields.Item(CType(objControl, ComboBox).Tag.ToString).Value.ToString.Length > 0 Then
                                        For Each objRow In CType(objControl, PTMACPComboCtl.PTMACPCombo).Table.Rows
                                            ' A row matches when its display text contains the
                                            ' value anywhere, and the first such row in table
                                            ' order wins. For example, "CONC" selects "Concrete"
                                            ' if that is the first row containing it.
                                            If objRow.Item(CType(objControl, PTMACPComboCtl.PTMACPCombo).DisplayMember).ToString.ToUpper.IndexOf(.Fields.Item(CType(objControl, ComboBox).Tag.ToString).Value.ToString.ToUpper) >= 0 Then
                                                CType(objControl, PTMACPComboCtl.PTMACPCombo).SelectedRow = objRow
                                                bolFound = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                    ' When neither pass finds a row, the displayed text is
                                    ' cleared, so the Field below records "".
                                    If bolFound = False Then
                                        CType(objControl, PTMACPComboCtl.PTMACPCombo).Text = ""
                                    End If
                                ElseIf objControl.Name = cboInspectionLevel.Name Then
                                    If My.Settings.LastInspectionLevel.ToUpper = "LEVEL 2" Then
                                        CType(objControl, ComboBox).SelectedIndex = 1
                                    Else
                                        CType(objControl, ComboBox).SelectedIndex = 0
                                    End If
                                Else
                                    ' Any other combo with no stored value is left with no
                                    ' selection.
                                    CType(objControl, ComboBox).SelectedIndex = -1
                                End If
                                objField = New Field
                                With objField
                                    .Data = CType(objControl, ComboBox).Text
                                    .FieldName = CType(objControl, ComboBox).Tag.ToString
                                    .Label = CType(objControl, ComboBox).Tag.ToString.Replace("_", " ")
                                    .DataType = PTADO.GetFieldType(Me.DBPath, "Manholes", .FieldName)
                                    AddHandler .DataChanged, AddressOf HeaderDataChanged
                                End With
                                mdictFields.Add(objField.FieldName, objField)
                                objField = Nothing
                            End If
                        End If
                    Case GetType(ComboBox).Equals(objControl.GetType)
                        If CType(objControl, ComboBox).Tag IsNot Nothing Then
                            If CType(objControl, ComboBox).Tag.ToString.Length > 0 Then
                                If .EOF = False AndAlso .Fields.Item(CType(objControl, ComboBox).Tag.ToString).Value IsNot Nothing Then
                                    If DBNull.Value.Equals(.Fields.Item(CType(objControl, ComboBox).Tag.ToString).Value) = False Then
                                        ' FindString finds the first item that starts with the
                                        ' value, ignoring case, or returns -1 if none does.
                                        CType(objControl, ComboBox).SelectedIndex = CType(objControl, ComboBox).FindString(.Fields.Item(CType(objControl, ComboBox).Tag.ToString).Value)
                                        If CType(objControl, ComboBox).SelectedIndex < 0 Then
                                            ' If no item starts with the value, this loop picks
                                            ' the first item that contains it anywhere. It reuses
                                            ' intFieldCount as the index. If no item contains it
                                            ' either, SelectedIndex stays at -1.
                                            For intFieldCount = 0 To CType(objControl, ComboBox).Items.Count - 1
                                                If CType(objControl, ComboBox).Items(intFieldCount).ToString.ToUpper.IndexOf(.Fields.Item(CType(objControl, ComboBox).Tag.ToString).Value.ToString.ToUpper) >= 0 Then
                                                    CType(objControl, ComboBox).SelectedIndex = intFieldCount
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    Else
                                        ' A null or missing value selects the first item. On an
                                        ' empty list, setting index 0 throws and the call ends in
                                        ' the Catch.
                                        CType(objControl, ComboBox).SelectedIndex = 0
                                    End If
                                Else
                                    CType(objControl, ComboBox).SelectedIndex = 0
                                End If
                                objField = New Field
                                With objField
                                    .Data = CType(objControl, ComboBox).Text
                                    .FieldName = CType(objControl, ComboBox).Tag.ToString
                                    .Label = CType(objControl, ComboBox).Tag.ToString.Replace("_", " ")
                                    .DataType = PTADO.GetFieldType(Me.DBPath, "Manholes", .FieldName)
                                    AddHandler .DataChanged, AddressOf HeaderDataChanged
                                End With
                                mdictFields.Add(objField.FieldName, objField)
                                objField = Nothing
                            End If
                        End If
                End Select
            End With
            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            ' Only this local reference is dropped here. The recordset itself is left open for the
            ' caller.
            objADOrs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Subscribes Field_GotFocus for exactly the control types that FillData binds. Each call adds
    ''' one more subscription, so calling it twice on a control makes the handler run twice per
    ''' focus.
    ''' </summary>
    Private Function AddFocusHandlers(ByRef objControl As Control, ByVal Params() As Object) As Object
        Try
            If objControl Is Nothing Then Return Nothing
            Select Case True
                Case GetType(TextBox).Equals(objControl.GetType), GetType(TextBoxExtraInfo).Equals(objControl.GetType), GetType(LabeledComboBox).Equals(objControl.GetType), GetType(LabeledTextBox).Equals(objControl.GetType), GetType(CheckBox).Equals(objControl.GetType), GetType(PTMACPComboCtl.PTMACPCombo).Equals(objControl.GetType), GetType(ComboBox).Equals(objControl.GetType), GetType(GaldeVio).Equals(objControl.GetType)
                    AddHandler objControl.GotFocus, AddressOf Field_GotFocus
            End Select

            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Mirrors AddFocusHandlers over the same type list. Each call removes one Field_GotFocus
    ''' subscription, so it must be called once for each add.
    ''' </summary>
    Private Function RemoveFocusHandlers(ByRef objControl As Control, ByVal Params() As Object) As Object
        Try
            If objControl Is Nothing Then Return Nothing
            Select Case True
                Case GetType(TextBox).Equals(objControl.GetType), GetType(TextBoxExtraInfo).Equals(objControl.GetType), GetType(LabeledComboBox).Equals(objControl.GetType), GetType(LabeledTextBox).Equals(objControl.GetType), GetType(CheckBox).Equals(objControl.GetType), GetType(PTMACPComboCtl.PTMACPCombo).Equals(objControl.GetType), GetType(ComboBox).Equals(objControl.GetType), GetType(GaldeVio).Equals(objControl.GetType)
                    RemoveHandler objControl.GotFocus, AddressOf Field_GotFocus
            End Select

            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Only a LabeledComboBox or LabeledTextBox is removed. Its related label is taken out of its
    ''' parent and disposed first, and then the control itself.
    ''' </summary>
    Private Function RemoveLabeledControls(ByRef objControl As Control, ByVal Params() As Object) As Object
        Try
            If objControl Is Nothing Then Return Nothing
            If objControl.GetType.Equals(GetType(PTMACPComboCtl.LabeledComboBox)) Or objControl.GetType.Equals(GetType(PTMACPComboCtl.LabeledTextBox)) Then
                If CType(objControl, PTMACPComboCtl.ILabeledControl).ReleatedLabel IsNot Nothing Then
                    ' A related label with no Parent throws here. The Catch then returns before
                    ' the control itself is removed.
                    CType(objControl, PTMACPComboCtl.ILabeledControl).ReleatedLabel.Parent.Controls.Remove(CType(objControl, PTMACPComboCtl.ILabeledControl).ReleatedLabel)
                    CType(objControl, PTMACPComboCtl.ILabeledControl).ReleatedLabel.Dispose()
                    CType(objControl, PTMACPComboCtl.ILabeledControl).ReleatedLabel = CType(Nothing, Windows.Forms.Label)
                End If
                objControl.Parent.Controls.Remove(objControl)
                objControl.Dispose()
                ' Because objControl is ByRef, this also clears the caller's variable, so the
                ' caller cannot reuse the disposed control.
                objControl = Nothing
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Replaces each character from the set \ / : " ? * &lt; &gt; | with a space, so the length
    ''' stays the same. For example, "A/B:C" becomes "A B C". There is no Try here, so a Nothing
    ''' argument throws to the caller.
    ''' </summary>
    Private Function RemoveInvalidCharacters(ByVal strFilename As String) As String
        Return strFilename.Replace("\", " ").Replace("/", " ").Replace(":", " ").Replace("""", " ").Replace("?", " ").Replace("*", " ").Replace("<", " ").Replace(">", " ").Replace("|", " ")
    End Function
    Private Function SetReadOnly(ByRef objControl As Control, ByVal Params() As Object) As Object
        Try
            If objControl Is Nothing Then Return Nothing
            If objControl.GetType.Equals(GetType(ComboBox)) Then
                ' The right side is a comparison, not a second assignment: Enabled becomes True
                ' exactly when mbolReadOnly is False. The same pattern is used in every branch
                ' below, and control types not listed here keep their current Enabled state.
                CType(objControl, ComboBox).Enabled = mbolReadOnly = False
            ElseIf objControl.GetType.Equals(GetType(TextBox)) Then
                CType(objControl, TextBox).Enabled = mbolReadOnly = False
            ElseIf objControl.GetType.Equals(GetType(TextBoxExtraInfo)) Then
                CType(objControl, TextBoxExtraInfo).Enabled = mbolReadOnly = False
            ElseIf objControl.GetType.Equals(GetType(CheckBox)) Then
                CType(objControl, CheckBox).Enabled = mbolReadOnly = False
            ElseIf objControl.GetType.Equals(GetType(LabeledComboBox)) Then
                CType(objControl, LabeledComboBox).Enabled = mbolReadOnly = False
            ElseIf objControl.GetType.Equals(GetType(LabeledTextBox)) Then
                CType(objControl, LabeledTextBox).Enabled = mbolReadOnly = False
            ElseIf objControl.GetType.Equals(GetType(GaldeVio)) Then
                CType(objControl, GaldeVio).Enabled = mbolReadOnly = False
            ElseIf objControl.GetType.Equals(GetType(ToolStrip)) Then
                CType(objControl, ToolStrip).Enabled = mbolReadOnly = False
            ElseIf objControl.GetType.Equals(GetType(PTMACPComboCtl.PTMACPCombo)) Then
                CType(objControl, PTMACPComboCtl.PTMACPCombo).Enabled = mbolReadOnly = False
            End If

            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Makes the control use the user control's font.
    ''' </summary>
    Private Function UpdateFont(ByRef objControl As Control, ByVal Params() As Object) As Object
        Try
            If objControl Is Nothing Then Return Nothing
            ' When the fonts already match, assigning the font would change nothing, so FireEvent
            ' is called with "OnFontChanged" instead, and the control is still told that the font
            ' changed.
            If MyBase.Font.Equals(objControl.Font) Then
                FireEvent(objControl, "OnFontChanged", New EventArgs)
            Else
                objControl.Font = MyBase.Font
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

End Class
