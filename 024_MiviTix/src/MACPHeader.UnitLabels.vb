' Updates the header control's presentation in three ways. It switches the measurement labels
' between imperial and metric units, keeping each label anchored at its right edge, and at its
' vertical center for two-line labels. It tears down dynamically added custom fields along with
' their event handlers and companion labels. It moves a combo box's plain item list into a
' two-column DataTable. Changing the inspection level refreshes fonts through SearchControls, and
' SetUnitLabels and ClearCustomFields swallow any exception, so a failure partway leaves the
' earlier changes in place.
Imports MiviTix.CommonUtilities
Imports PTGPS.Device
Imports TORVOTEC.PostProvider
Imports TORVOTEC.ErrorHandler
Imports PTMACPComboCtl

Imports System.Runtime.InteropServices
Imports PTGPS

Partial Public Class MACPHeader
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Declared WithEvents so that handler methods in this class can bind to the GPS device's
    ''' events with Handles clauses.
    ''' </summary>
    Private WithEvents ctlPTGPS As GPSDevice

    Private Property Level() As InspectionLevel
        Get
            Return milInspectionLevel
        End Get
        Set(ByVal value As InspectionLevel)
            ' Fonts are refreshed only on a real change, so assigning the current level again does
            ' not walk the controls a second time.
            If milInspectionLevel <> value Then
                milInspectionLevel = value
                SearchControls(AddressOf UpdateFont, Nothing, Nothing, False, Nothing, Operation.And)


            End If
        End Set
    End Property

    Private Sub SetUnitLabels()

        ' Imperial units are the defaults, and they are replaced only when metric mode is on.
        Dim strFeetUnits As String = "ft"
        Dim strInchUnits As String = "in"
        Dim strPressureUnits As String = "psi"
        Dim lngCurrentRight As Integer = 0
        Dim lngCurrentCenter As Integer = 0

        Try

            If mbolMetricUnits = True Then
                strFeetUnits = "m"
                strInchUnits = "mm"
                strPressureUnits = "kPa"
            End If

            With lblPressureValue
                ' The right edge is captured before the text changes, so that if the new text
                ' resizes the label, it grows or shrinks leftward. For example, Right 200 and a
                ' new width of 150 give Left 50, and the label still ends at 200.
                lngCurrentRight = .Right
                .Text = "Pressure Value (" & strPressureUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblRimToGrade
                lngCurrentRight = .Right
                .Text = "Rim to Grade (" & strFeetUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblRimToInvert
                lngCurrentRight = .Right
                .Text = "Rim to Invert (" & strFeetUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblGradeToInvert
                lngCurrentRight = .Right
                .Text = "Grade to Invert (" & strFeetUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblCoverSize1
                lngCurrentRight = .Right
                ' Two-line labels also keep their vertical center. Height / 2 is a Double that is
                ' rounded into the Integer. For example, Top 10 and Height 13 give 16.5, which
                ' rounds to 16; a new height of 26 then sets Top to 16 - 13 = 3.
                lngCurrentCenter = .Top + (.Height / 2)
                .Text = "Diameter (" & strInchUnits & ")" & vbCrLf & "(or Length):"
                .Left = lngCurrentRight - .Width
                .Top = lngCurrentCenter - (.Height / 2)
            End With

            With lblCoverSize2
                lngCurrentRight = .Right
                .Text = "Width (" & strInchUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblCoverBearingSurfaceDiameter
                lngCurrentRight = .Right
                lngCurrentCenter = .Top + (.Height / 2)
                .Text = "Diameter (" & strInchUnits & ")" & vbCrLf & "(or Length) :"
                .Left = lngCurrentRight - .Width
                .Top = lngCurrentCenter - (.Height / 2)
            End With

            With lblCoverBearingSurfaceDiameterWidth
                lngCurrentRight = .Right
                .Text = "Width (" & strInchUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblFrameBearingSurfaceDepth
                lngCurrentRight = .Right
                .Text = "Depth (" & strInchUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblFrameBearingSurfaceWidth
                lngCurrentRight = .Right
                .Text = "Width (" & strInchUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblFrameClearOpeningDiameter
                lngCurrentRight = .Right
                lngCurrentCenter = .Top + (.Height / 2)
                .Text = "Frame Clear Opening" & vbCrLf & "Diameter (" & strInchUnits & "):"
                .Left = lngCurrentRight - .Width
                .Top = lngCurrentCenter - (.Height / 2)
            End With

            With lblFrameOffsetDistance
                lngCurrentRight = .Right
                .Text = "Frame Offset Distance (" & strInchUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblFrameDepth
                lngCurrentRight = .Right
                .Text = "Frame Depth (" & strInchUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblRingAdjustmentHeight
                lngCurrentRight = .Right
                .Text = "Adjustment Ring Height (" & strInchUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblChimneyDepth
                lngCurrentRight = .Right
                ' Unlike most depth labels, this one switches between millimetres in metric mode
                ' and feet in imperial mode, rather than using inches. Cone and wall depth below
                ' follow the same rule.
                If mbolMetricUnits = True Then
                    .Text = "Chimney Depth (" & strInchUnits & "):"
                Else
                    .Text = "Chimney Depth (" & strFeetUnits & "):"
                End If
                .Left = lngCurrentRight - .Width
            End With

            With lblChimneyClearOpeningDiameter
                lngCurrentRight = .Right
                .Text = "Chimney Clear Opening Diameter (" & strInchUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblConeDepth
                lngCurrentRight = .Right
                If mbolMetricUnits = True Then
                    .Text = "Cone Depth (" & strInchUnits & "):"
                Else
                    .Text = "Cone Depth (" & strFeetUnits & "):"
                End If
                .Left = lngCurrentRight - .Width
            End With

            With lblWallDepth
                lngCurrentRight = .Right
                If mbolMetricUnits = True Then
                    .Text = "Wall Depth (" & strInchUnits & "):"
                Else
                    .Text = "Wall Depth (" & strFeetUnits & "):"
                End If
                .Left = lngCurrentRight - .Width
            End With

            With lblWallDiameter
                lngCurrentRight = .Right
                .Text = "Wall Diameter (" & strInchUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

            With lblWallWidth
                lngCurrentRight = .Right
                .Text = "Wall Width (" & strInchUnits & "):"
                .Left = lngCurrentRight - .Width
            End With

        Catch objEx As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Detaches and disposes every custom field and its related label, empties the tracking list,
    ''' and runs RemoveLabeledControls across the form.
    ''' </summary>
    Private Sub ClearCustomFields()
        Dim objField As ILabeledControl = Nothing

        Try

            ' The first call only creates the tracking list, because there are no fields yet to
            ' detach.
            If maobjCustomFields Is Nothing Then
                maobjCustomFields = New List(Of Control)
                SearchControls(AddressOf RemoveLabeledControls, Nothing, Nothing, False, Nothing, Operation.And)
            ElseIf maobjCustomFields.Count > 0 Then
                For Each objField In maobjCustomFields
                    ' The exact type is compared, so a subclass of either control would skip this
                    ' handler removal and only lose its focus and key handlers.
                    If objField.GetType.Equals(GetType(LabeledComboBox)) = True Then
                        RemoveHandler CType(objField, LabeledComboBox).TextChanged, AddressOf ComboBox_TextChanged
                    ElseIf objField.GetType.Equals(GetType(LabeledTextBox)) = True Then
                        RemoveHandler CType(objField, LabeledTextBox).ModifiedChanged, AddressOf TextBox_TextChanged
                    End If
                    ' Every field, whatever its type, has its focus and carriage-return handlers
                    ' detached before it is disposed.
                    RemoveHandler CType(objField, Control).GotFocus, AddressOf Textbox_GotFocus
                    RemoveHandler CType(objField, Control).KeyPress, AddressOf CarriageReturn_KeyPress

                    ' The companion label is removed from its own parent and disposed first, then
                    ' the reference is cleared, so the field no longer points at a disposed label.
                    If objField.ReleatedLabel Is Nothing = False Then
                        objField.ReleatedLabel.Parent.Controls.Remove(CType(objField.ReleatedLabel, Control))
                        objField.ReleatedLabel.Dispose()
                    End If
                    objField.ReleatedLabel = Nothing
                    CType(objField, Control).Parent.Controls.Remove(CType(objField, Control))
                    CType(objField, Control).Dispose()
                    objField = Nothing
                Next
                maobjCustomFields.Clear()
                SearchControls(AddressOf RemoveLabeledControls, Nothing, Nothing, False, Nothing, Operation.And)
                ' The custom tab page is removed only when fields existed; an empty list leaves
                ' the tabs as they are.
                tabHeader.TabPages.Remove(tbpCustom)
            Else
                SearchControls(AddressOf RemoveLabeledControls, Nothing, Nothing, False, Nothing, Operation.And)
            End If

        Catch objEx As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Converts the combo's existing string items into a DataTable that the combo then binds to.
    ''' There is no error handling here, so a failed cast propagates to the caller.
    ''' </summary>
    Private Sub SetComboBoxValues(ByVal cbo As PTMACPCombo)
        Dim objTable As New DataTable("Values")
        Dim strValue As String = ""
        Dim objRow As DataRow

        objTable.Columns.Add("Value", GetType(String))
        objTable.Columns.Add("Description", GetType(String))

        With cbo
            'Copy combo values to table
            For Each strValue In CType(cbo, ComboBox).Items
                objRow = objTable.NewRow
                objRow.Item("Value") = strValue
                objRow.Item("Description") = ""
                objTable.Rows.Add(objRow)
            Next

            'Set combo to use new values
            .Table = objTable
            .DisplayMember = "Value"
            ' The table is assigned before Items is cleared, because clearing first would discard
            ' the values being copied; afterwards the table is the combo's only source of values.
            .ColumnsToDisplay = New String() {"Value", "Description"}

            'Clear previous values
            CType(cbo, ComboBox).Items.Clear()
        End With
    End Sub


End Class
