' Copies the value shown by one form control into the field of an open ADO recordset whose name is
' held in the control's Tag. SaveData picks a branch by the control's exact runtime type, then by
' the field's data type (numeric, date, boolean, otherwise text). It writes either the control's
' text or DBNull when that text does not fit the field's type. TextBoxExtraInfo controls give
' their ExtraTag priority over their visible Text, and for text fields their value is cut to the
' field's DefinedSize. Only the current record's field value is set; no Update is called, so
' committing the record is left to the caller, and every path returns Nothing.
Option Strict Off
Option Explicit On

Imports ADODB
Imports MiviTix.PTADO
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Imports PTMath
Imports System.Windows.Forms
Imports PTDictionaryProperty
Imports PTConstants
Imports PTResultConstructionEN
Imports PTGeology
Imports PTGeologyEN
Imports PTSampleEN
Imports PTPriorityEN
Imports PTSamplingSetEN
Imports PTLaboratoryEN
Imports PTLithology
Imports PTLithologyEN
Imports PTAlterationEN
Imports PTAlteration
Imports PTAnalysisEN
Imports PTSampleEN.SampleDate.DateType


Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl


#Region " PTControls component "


#End Region


#Region " Database "


#Region " Write & Read Private "


    ''' <summary>
    ''' Params(0) must carry the target recordset, and the control's Tag must name one of its
    ''' fields. Each guard below returns Nothing without writing anything, so a caller cannot tell a
    ''' skipped write from a successful one by the result.
    ''' </summary>
    Private Function SaveData(ByRef objControl As System.Windows.Forms.Control, ByVal Params() As Object) As Object
        Dim rec As ADODB.Recordset
        Dim blnValue As Boolean
        Try
            If objControl Is Nothing Then Return Nothing
            If objControl.Tag Is Nothing Then Return Nothing
            If objControl.Tag.ToString.Length <= 0 Then Return Nothing
            If Params Is Nothing Then Return Nothing
            If Params.Length <= 0 Then Return Nothing
            ' The test compares the exact runtime type with RecordsetClass rather than testing for
            ' any Recordset, so a recordset object of another wrapper type is skipped. If
            ' Params(0) is Nothing, GetType throws, the Catch swallows it and nothing is written.
            If Not Params(0).GetType.Equals(GetType(RecordsetClass)) Then Return Nothing
            rec = DirectCast(Params(0), ADODB.Recordset)
            ' A closed recordset cannot take field writes, so the call returns without touching it.
            If rec.State <> ADODB.ObjectStateEnum.adStateOpen Then Return Nothing
            With rec
                ' Select Case True runs the first Case whose type equality is true. Because each
                ' test compares exact types, a control derived from one of the listed types
                ' matches no Case and leaves the field untouched.
                Select Case True
                    Case GetType(GaldeVio).Equals(objControl.GetType)
                        ' A zero tick count is treated as "no value" and stored as DBNull, so an
                        ' unset value never reaches the database as a real date.
                        If DirectCast(objControl, GaldeVio).Value.Ticks > 0 Then
                            .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, GaldeVio).Value
                        Else
                            .Fields(objControl.Tag.ToString).Value = DBNull.Value
                        End If


                    Case GetType(CheckBox).Equals(objControl.GetType)
                        If DirectCast(objControl, System.Windows.Forms.CheckBox).Checked Then
                            ' -1 and 0 follow the Visual Basic convention for True and False when
                            ' the field is numeric.
                            .Fields(objControl.Tag.ToString).Value = -1
                        Else
                            .Fields(objControl.Tag.ToString).Value = 0
                        End If


                    Case GetType(System.Windows.Forms.TextBox).Equals(objControl.GetType), GetType(LabeledTextBox).Equals(objControl.GetType)
                        '*****************************************************************************************
                        '        Priority by Label Type
                        If TypeNumeric(.Fields(objControl.Tag.ToString).Type) Then
                            '***Numeric
                            If IsNumeric(DirectCast(objControl, System.Windows.Forms.TextBox).Text) Then
                                ' The text itself is assigned and the provider converts it. For
                                ' example "12.5" is written, while "abc" fails IsNumeric and
                                ' becomes DBNull.
                                .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, System.Windows.Forms.TextBox).Text
                            Else
                                .Fields(objControl.Tag.ToString).Value = DBNull.Value
                            End If
                        ElseIf .Fields(objControl.Tag.ToString).Type = DataTypeEnum.adDate Then
                            '***Date
                            If IsDate(DirectCast(objControl, System.Windows.Forms.TextBox).Text) Then
                                .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, System.Windows.Forms.TextBox).Text
                            Else
                                .Fields(objControl.Tag.ToString).Value = DBNull.Value
                            End If
                        ElseIf .Fields(objControl.Tag.ToString).Type = DataTypeEnum.adBoolean Then
                            '***Boolean
                            blnValue = False
                            ' Boolean.TryParse only accepts "True" or "False" in any letter case.
                            ' Text such as "1", "yes" or an empty box leaves blnValue False, so
                            ' the field gets False rather than DBNull.
                            Boolean.TryParse(DirectCast(objControl, System.Windows.Forms.TextBox).Text, blnValue)
                            .Fields(objControl.Tag.ToString).Value = blnValue
                        Else
                            '***String
                            If DirectCast(objControl, System.Windows.Forms.TextBox).Text.Length <= 0 Then
                                .Fields(objControl.Tag.ToString).Value = DBNull.Value
                            Else
                                .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, System.Windows.Forms.TextBox).Text
                            End If
                        End If
                    Case GetType(TextBoxExtraInfo).Equals(objControl.GetType)
                        '*****************************************************************************************
                        '        Priority by Label Type
                        If TypeNumeric(.Fields(objControl.Tag.ToString).Type) Then

                            '***Numeric
                            If DirectCast(objControl, TextBoxExtraInfo).ExtraTag.ToString.Length > 0 Then
                                If IsNumeric(DirectCast(objControl, TextBoxExtraInfo).ExtraTag) Then
                                    .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, TextBoxExtraInfo).ExtraTag
                                Else
                                    If IsNumeric(DirectCast(objControl, TextBoxExtraInfo).Text) Then
                                        .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, TextBoxExtraInfo).Text
                                    Else
                                        .Fields(objControl.Tag.ToString).Value = DBNull.Value
                                    End If
                                End If
                            Else
                                If IsNumeric(DirectCast(objControl, TextBoxExtraInfo).Text) Then
                                    .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, TextBoxExtraInfo).Text
                                Else
                                    .Fields(objControl.Tag.ToString).Value = DBNull.Value
                                End If
                            End If
                        ElseIf .Fields(objControl.Tag.ToString).Type = DataTypeEnum.adDate Then
                            '***Date
                            If DirectCast(objControl, TextBoxExtraInfo).ExtraTag.ToString.Length > 0 Then
                                If IsDate(DirectCast(objControl, TextBoxExtraInfo).ExtraTag) Then
                                    .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, TextBoxExtraInfo).ExtraTag
                                Else
                                    .Fields(objControl.Tag.ToString).Value = DBNull.Value
                                End If
                            Else
                                If IsDate(DirectCast(objControl, TextBoxExtraInfo).Text) Then
                                    .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, TextBoxExtraInfo).Text
                                Else
                                    .Fields(objControl.Tag.ToString).Value = DBNull.Value
                                End If
                            End If
                        ElseIf .Fields(objControl.Tag.ToString).Type = DataTypeEnum.adBoolean Then
                            '***Boolean
                            blnValue = False
                            ' Whichever source is chosen, an unparsable value yields False, as in
                            ' the plain TextBox branch.
                            If DirectCast(objControl, TextBoxExtraInfo).ExtraTag.ToString.Length > 0 Then
                                Boolean.TryParse(DirectCast(objControl, TextBoxExtraInfo).ExtraTag, blnValue)
                                .Fields(objControl.Tag.ToString).Value = blnValue
                            Else
                                Boolean.TryParse(DirectCast(objControl, TextBoxExtraInfo).Text, blnValue)
                                .Fields(objControl.Tag.ToString).Value = blnValue
                            End If
                        Else
                            '***String
                            If DirectCast(objControl, TextBoxExtraInfo).ExtraTag.ToString.Length <= 0 Then
                                If DirectCast(objControl, System.Windows.Forms.TextBox).Text.Length <= 0 Then
                                    .Fields(objControl.Tag.ToString).Value = DBNull.Value
                                Else
                                    ' The GPS elevation box is matched by name. Val reads only the
                                    ' leading number, so "1250 m" passes 1250 to the conversion,
                                    ' and the result is written without the DefinedSize cut
                                    ' applied below.
                                    If DirectCast(objControl, TextBoxExtraInfo).Name = txtGPSZ.Name Then
                                        .Fields(objControl.Tag.ToString).Value = PTGPS.InvertGPSElevationFormat(Val(DirectCast(objControl, System.Windows.Forms.TextBox).Text), ctlPTGPS)
                                    ElseIf DirectCast(objControl, System.Windows.Forms.TextBox).Text.Length > .Fields(objControl.Tag.ToString).DefinedSize Then
                                        .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, System.Windows.Forms.TextBox).Text.Substring(0, .Fields(objControl.Tag.ToString).DefinedSize)
                                    Else
                                        .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, System.Windows.Forms.TextBox).Text
                                    End If
                                End If
                            Else
                                ' ExtraTag is shortened to DefinedSize the same way before it is
                                ' written.
                                If DirectCast(objControl, TextBoxExtraInfo).ExtraTag.ToString.Length > .Fields(objControl.Tag.ToString).DefinedSize Then
                                    .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, TextBoxExtraInfo).ExtraTag.ToString.Substring(0, .Fields(objControl.Tag.ToString).DefinedSize)
                                Else
                                    .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, TextBoxExtraInfo).ExtraTag
                                End If
                            End If
                        End If


                    ' Same rules as the plain TextBox branch, reading the LabeledComboBox's own
                    ' Text property.
                    Case GetType(LabeledComboBox).Equals(objControl.GetType)
                        '*****************************************************************************************
                        '        Priority by Label Type
                        If TypeNumeric(.Fields(objControl.Tag.ToString).Type) Then
                            '***Numeric
                            If IsNumeric(DirectCast(objControl, LabeledComboBox).Text) Then
                                .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, LabeledComboBox).Text
                            Else
                                .Fields(objControl.Tag.ToString).Value = DBNull.Value
                            End If
                        ElseIf .Fields(objControl.Tag.ToString).Type = DataTypeEnum.adDate Then
                            '***Date
                            If IsDate(DirectCast(objControl, LabeledComboBox).Text) Then
                                .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, LabeledComboBox).Text
                            Else
                                .Fields(objControl.Tag.ToString).Value = DBNull.Value
                            End If
                        ElseIf .Fields(objControl.Tag.ToString).Type = DataTypeEnum.adBoolean Then
                            '***Boolean
                            blnValue = False
                            Boolean.TryParse(DirectCast(objControl, LabeledComboBox).Text, blnValue)
                            .Fields(objControl.Tag.ToString).Value = blnValue
                        Else
                            '***String
                            If DirectCast(objControl, LabeledComboBox).Text.Length <= 0 Then
                                .Fields(objControl.Tag.ToString).Value = DBNull.Value
                            Else
                                .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, LabeledComboBox).Text
                            End If
                        End If


                    ' Both combo types are read through the ComboBox Text property, which returns
                    ' the typed or selected text rather than a bound value. The conversion rules
                    ' match the TextBox branch.
                    Case GetType(System.Windows.Forms.ComboBox).Equals(objControl.GetType), GetType(PTMACPComboCtl.PTMACPCombo).Equals(objControl.GetType)
                        '*****************************************************************************************

                        '        Priority by Label Type
                        If TypeNumeric(.Fields(objControl.Tag.ToString).Type) Then
                            '***Numeric
                            If IsNumeric(DirectCast(objControl, System.Windows.Forms.ComboBox).Text) Then
                                ' The text is assigned as-is, so a numeric field receives the
                                ' displayed item text, not the item's index.
                                .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, System.Windows.Forms.ComboBox).Text
                            Else
                                .Fields(objControl.Tag.ToString).Value = DBNull.Value
                            End If
                        ElseIf .Fields(objControl.Tag.ToString).Type = DataTypeEnum.adDate Then
                            '***Date
                            If IsDate(DirectCast(objControl, System.Windows.Forms.ComboBox).Text) Then
                                .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, System.Windows.Forms.ComboBox).Text
                            Else
                                .Fields(objControl.Tag.ToString).Value = DBNull.Value
                            End If
                        ElseIf .Fields(objControl.Tag.ToString).Type = DataTypeEnum.adBoolean Then
                            '***Boolean
                            blnValue = False
                            Boolean.TryParse(DirectCast(objControl, System.Windows.Forms.ComboBox).Text, blnValue)
                            .Fields(objControl.Tag.ToString).Value = blnValue
                        Else
                            '***String
                            If DirectCast(objControl, System.Windows.Forms.ComboBox).Text.Length <= 0 Then
                                .Fields(objControl.Tag.ToString).Value = DBNull.Value
                            Else
                                .Fields(objControl.Tag.ToString).Value = DirectCast(objControl, System.Windows.Forms.ComboBox).Text
                            End If
                        End If
                End Select
            End With
            ' The function has no meaningful result. The Object return type and the Params array
            ' keep it callable with the same signature as other routines that take a control and
            ' parameters.
            Return Nothing
        Catch ex As Exception
            ' Any failure is swallowed, such as a Tag naming no field of the recordset, a failed
            ' cast or a value the provider rejects. The field then keeps whatever value it held
            ' before the failing assignment.
            Return Nothing
        Finally
            ' Only the local reference is cleared. The recordset stays open and owned by the
            ' caller.
            rec = Nothing
        End Try
    End Function


#End Region
#End Region

End Class
