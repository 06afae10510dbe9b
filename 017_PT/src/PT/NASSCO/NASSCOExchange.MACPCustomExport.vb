' Supports the exchange between the PT inspection data and the MACP and PACP databases with helper
' routines: turning validation-rule failures into readable messages, finding and archiving
' inspection media, recording media references in the MACP media tables, formatting times and
' dates, and copying template-mapped custom fields into MH_Custom_Fields. MACPMediaExport skips
' the same "NOVIDEO" text that VideoImport returns for an inspection with no media rows. The
' methods share state held by the partial class: the connections mconMACP and mconPLACP, the
' database file paths, the archive folder, the media-handling mode and the import and export logs.
' MACPCustomExport reads the current rows of mrsPTMHInspections and mrsMACPInspections, so both
' must be on the matching inspection before it runs.
Imports ADOR
Imports ADODB
Imports System.IO

Namespace PT.NASSCO
    Partial Public Class NASSCOExchange : Implements IDisposable

#Region "Private Methods"
        ''' <summary>
        ''' Maps an error text to a user message for one inspection. The text is first reduced to
        ''' upper case with spaces, underscores and hyphens removed, then searched for a
        ''' validation-rule name, so "Valid Flow_Controls" and "VALID-FLOWCONTROLS" both match
        ''' VALIDFLOWCONTROLS. Most branches quote the offending value from rsSource, so rsSource
        ''' must be on the failing row and hold the named column. Text that matches no rule gives an
        ''' empty string.
        ''' </summary>
        Private Function ErrorText(ByVal strError As String, ByVal strSegment As String, ByVal rsSource As ADOR.Recordset,
                                    ByVal bolPACP As Boolean) As String

            Dim strCheck As String

            strCheck = Replace(strError, " ", "")
            strCheck = Replace(strCheck, "_", "")
            strCheck = Replace(strCheck, "-", "")
            strCheck = UCase(strCheck)

            If InStr(strCheck, "VALIDCODES") > 0 Then
                ErrorText = "Inspection [" & strSegment & "] is populated with an invalid PACP observation code."
            ElseIf InStr(strCheck, "VALIDFLOWCONTROLS") > 0 Then
                ErrorText = "Inspection [" & strSegment & "] is populated with the invalid PACP Flow Control value [" & _
                            rsSource.Fields("Flow_Control").Value.ToString & "]"
            ElseIf InStr(strCheck, "VALIDLININGMETHODS") > 0 Then
                ErrorText = "Inspection [" & strSegment & "] is populated with the invalid PACP Lining Method value [" & _
                            rsSource.Fields("Lining_Method").Value.ToString & "]"
            ElseIf InStr(strCheck, "VALIDLOCATIONS") > 0 Then
                ErrorText = "Inspection [" & strSegment & "] is populated with the invalid PACP Location value [" & _
                            rsSource.Fields("Location_Code").Value.ToString & "]"
            ElseIf InStr(strCheck, "VALIDMATERIALS") > 0 Then
                ' bolPACP picks between the pipeline and manhole wording. For MACP, only a 4.4
                ' target lists the offending materials.
                If bolPACP Then
                    ErrorText = "Inspection [" & strSegment & "] is populated with the invalid PACP Material value [" & _
                                rsSource.Fields("Material").Value.ToString & "]"
                Else
                    If Me.ExportVersionTarget = 4.4F Then
                        Dim MACPv44InvalidMaterialString As String = MACPv44InvalidMaterials(rsSource)
                        ' A comma in the list from MACPv44InvalidMaterials is read as more than
                        ' one value, which selects the plural wording.
                        If MACPv44InvalidMaterialString.Contains(",") Then
                            'More than one, pluralize the text
                            ErrorText = "Inspection [" & strSegment & "] is populated with invalid MACP Material values: " & _
                                        MACPv44InvalidMaterialString
                        Else
                            'Only one, singular
                            ErrorText = "Inspection [" & strSegment & "] is populated with an invalid MACP Material value: " & _
                                        MACPv44InvalidMaterialString

                        End If
                    Else
                        ErrorText = "Inspection [" & strSegment & "] is populated with an invalid MACP Material value."
                    End If
                End If
            ElseIf InStr(strCheck, "VALIDPRECLEANING") > 0 Then
                ErrorText = "Inspection [" & strSegment & "] is populated with the invalid PACP Pre-cleaning value [" & _
                            rsSource.Fields("Pre-Cleaning").Value.ToString & "]"
            ElseIf InStr(strCheck, "VALIDPURPOSES") > 0 Then
                ErrorText = "Inspection [" & strSegment & "] is populated with the invalid PACP Inspection Purpose " & _
                            "value [" & rsSource.Fields("Purpose").Value.ToString & "]"
            ElseIf InStr(strCheck, "VALIDSEWERUSES") > 0 Then
                If bolPACP Then
                    ErrorText = "Inspection [" & strSegment & "] is populated with the invalid PACP Sewer Use value [" & _
                                rsSource.Fields("Sewer_Use").Value.ToString & "]"
                Else
                    ErrorText = "Inspection [" & strSegment & "] is populated with the invalid MACP Manhole Use value [" & _
                                rsSource.Fields("MH_Use").Value.ToString & "]"
                End If
            ElseIf InStr(strCheck, "VALIDSHAPES") > 0 Then
                ErrorText = "Inspection [" & strSegment & "] is populated with the invalid PACP Pipe Shape value [" & _
                            rsSource.Fields("Shape").Value.ToString & "]"
            ElseIf InStr(strCheck, "VALIDSURVEYDIRECTIONS") > 0 Then
                ErrorText = "Inspection [" & strSegment & "] is populated with the invalid PACP Survey Direction value [" & _
                            rsSource.Fields("Direction_of_Survey").Value.ToString & "]"
            ElseIf InStr(strCheck, "VALIDWEATHER") > 0 Then
                ErrorText = "Inspection [" & strSegment & "] is populated with the invalid PACP Weather value [" & _
                            rsSource.Fields("Weather").Value.ToString & "]"
            ElseIf strCheck.Contains("VALIDMHINFLOWINFILTRATION") Then
                ErrorText = "Inspection [" & strSegment & "] is populated with an invalid MACP Inflow/Infiltration value. "
                ' Both inflow columns are quoted, each on its own CRLF and tab-indented line after
                ' the main sentence.
                ErrorText &= vbCrLf & vbTab & "Frame Seal Inflow: " & "[" & rsSource.Fields("Frame_Seal_Inflow").Value.ToString & "]"
                ErrorText &= vbCrLf & vbTab & "Chimney I/I: " & "[" & rsSource.Fields("Chimney_InI").Value.ToString & "]"
            ElseIf strCheck.Contains("VALIDMHPURPOSES") Then
                ErrorText = "Inspection [" & strSegment & "] is populated with the invalid MACP Purpose value [" & _
                            rsSource.Fields("Purpose").Value.ToString & "]"
            ElseIf InStr(strCheck, "FIELDISTOOSMALL") > 0 Then
                ErrorText = "At least one field value in inspection [" & strSegment & "] exceeds the the " & _
                            "maximum length allowed by the PACP Exchange Database.  This segment cannot be exported."
            Else
                ErrorText = ""
            End If

        End Function

        ''' <summary>
        ''' Returns True only when strPath resolves to a location below strFolder. The folder is
        ''' given exactly one trailing separator before the prefix test. With folder C:\Archive, the
        ''' path C:\Archive\a.avi passes but C:\Archive2\a.avi does not. Case is ignored.
        ''' </summary>
        Private Function IsPathInsideFolder(ByVal strFolder As String, ByVal strPath As String) As Boolean
            Dim strBase As String = Path.GetFullPath(strFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & _
                                    Path.DirectorySeparatorChar
            Return Path.GetFullPath(strPath).StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Builds a year-month-day string with no separators. Month 3 and day 7 become "03" and
        ''' "07" and are appended after the year.
        ''' </summary>
        Private Function DateNormalize(ByVal dtDate As Date) As String

            Return CStr(dtDate.Year) & Format(dtDate.Month, "00") & Format(dtDate.Day, "00")

        End Function


#Region "MACP Custom Field Functions"
        ''' <summary>
        ''' Adds one media reference row to the MACP database through mconMACP. With bolIncident the
        ''' row goes to MH_Conditions_Media under ConditionID; otherwise it goes to
        ''' MH_Inspections_Media under InspectionID. lngID supplies the key in both cases. Errors
        ''' are shown in a message box and not rethrown.
        ''' </summary>
        Private Sub MACPMediaExport(ByVal strFilePath As String, ByVal bolVideo As Boolean, ByVal bolIncident As Boolean, _
                                    ByVal lngID As Long)

            Dim rsCondition As ADOR.Recordset
            Dim strVideoName As String
            Dim strComboPath As String
            Dim strRelative As String

            Try
                rsCondition = New ADOR.Recordset

                If bolIncident Then
                    rsCondition.Open("MH_Conditions_Media", mconMACP, ADOR.CursorTypeEnum.adOpenKeyset, _
                                      ADOR.LockTypeEnum.adLockPessimistic)
                    rsCondition.AddNew()

                    ' Condition videos store the file name and its absolute folder. Condition
                    ' images instead store a folder relative to the MACP database folder, as
                    ' PathRelative gives it.
                    If bolVideo Then
                        rsCondition.Fields("Video_File").Value = Path.GetFileName(strFilePath)
                        rsCondition.Fields("Video_File_Path").Value = Path.GetDirectoryName(strFilePath)
                    Else
                        rsCondition.Fields("Image_Reference").Value = Path.GetFileName(strFilePath)

                        strRelative = PathRelative(Path.GetDirectoryName(mstrMACPFilePath), strFilePath)
                        strComboPath = Path.GetDirectoryName(strRelative)
                        ' The image folder always ends with a backslash, so an empty folder part
                        ' becomes "\" alone.
                        If Right(strComboPath, 1) <> "\" Then strComboPath = strComboPath & "\"

                        rsCondition.Fields("Image_Path").Value = strComboPath
                    End If
                    rsCondition.Fields("ConditionID").Value = lngID
                    rsCondition.Update()
                    rsCondition.Close()
                Else
                    ' The "NOVIDEO" marker, in any letter case, means the inspection has no media,
                    ' so nothing is opened or written.
                    If Not strFilePath.ToUpper = "NOVIDEO" Then
                        rsCondition.Open("MH_Inspections_Media", mconMACP, ADOR.CursorTypeEnum.adOpenKeyset, _
                             ADOR.LockTypeEnum.adLockPessimistic)
                        strVideoName = Path.GetFileName(strFilePath)
                        ' A path ending in a separator gives an empty file name, and a bare
                        ' NOVIDEO name inside a folder is also skipped. In both cases the table is
                        ' opened and closed with no row added.
                        If strVideoName.Length > 0 And Not strVideoName.ToUpper = "NOVIDEO" Then
                            rsCondition.AddNew()

                            rsCondition.Fields("Video_Name").Value = strVideoName
                            strComboPath = Path.GetDirectoryName(mstrMACPFilePath)
                            strRelative = PathRelative(strComboPath, strFilePath)
                            ' Unlike the condition image folder, Video_Location gets no trailing
                            ' backslash.
                            rsCondition.Fields("Video_Location").Value = Path.GetDirectoryName(strRelative)
                            rsCondition.Fields("InspectionID").Value = lngID
                            rsCondition.Update()
                        End If
                        rsCondition.Close()

                    End If
                End If
                rsCondition = Nothing
            Catch ex As Exception
                ' Only an open recordset is cleaned up. An edit begun by AddNew is cancelled
                ' before Close so no half-filled row stays pending.
                If rsCondition IsNot Nothing AndAlso rsCondition.State <> ADOR.ObjectStateEnum.adStateClosed Then
                    If rsCondition.EditMode <> ADOR.EditModeEnum.adEditNone Then rsCondition.CancelUpdate()
                    rsCondition.Close()
                End If
                MessageBox.Show(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Turns seconds into HHMMSS. For example, 3725.4 rounds to 3725, giving 1 hour, 125 left,
        ''' 2 minutes, 5 left, then 5 seconds, so "010205". Hours above 99 print with three digits.
        ''' </summary>
        Private Function VCRTimeFormat(ByVal sngSeconds As Single) As String
            Dim lngHours As Long
            Dim lngMinutes As Long
            Dim lngSeconds As Long

            ' Math.Round sends halves to the even neighbour. So 90.5 seconds becomes 90 and
            ' formats as "000130", while 91.5 becomes 92.
            sngSeconds = System.Math.Round(sngSeconds, 0)
            ' The division is done in Decimal and then floored so the hour count is whole. The
            ' hours' seconds are removed before minutes are taken.
            lngHours = Math.Floor((CDec(sngSeconds) / 60L) / 60L)
            sngSeconds = sngSeconds - (lngHours * 60) * 60

            lngMinutes = Math.Floor(CDec(sngSeconds) / 60L)
            sngSeconds = sngSeconds - lngMinutes * 60

            ' After the first rounding the remainder is already whole, so this only converts it to
            ' Long.
            lngSeconds = System.Math.Round(sngSeconds, 0)

            Return Format(lngHours, "00") & Format(lngMinutes, "00") & Format(lngSeconds, "00")

        End Function
        ''' <summary>
        ''' Copies LorriLia inspection values into one MH_Custom_Fields row for the current MACP
        ''' inspection. Each template variable named MACPCustom_Field… holds the LorriLia column
        ''' name it maps to.
        ''' </summary>
        Private Sub MACPCustomExport()

            Dim bolFieldName As Boolean
            Dim rsFields As ADOR.Recordset
            Dim rsLabels As ADOR.Recordset
            Dim rsCustom As ADOR.Recordset
            Dim strSQL As String
            Dim strMessage As String
            Dim strVariableName As String
            Dim strVariableValue As String
            Dim strPTValue As String


            ' Errors jump to the handler at the end. Errors 94 and 3265 resume at the next
            ' statement, so one bad mapping does not stop the others.
            On Error GoTo MACPCustomExportErr

            ' Each matching template variable is one mapping. Its VariableValue names a source
            ' column, and its name without "MACP" names both the label row and the
            ' MH_Custom_Fields column.
            strSQL = "SELECT * FROM Variables WHERE VariableName LIKE 'MACPCustom_Field%'"
            rsFields = New ADOR.Recordset
            rsFields.Open(strSQL, mrsPTMHInspections.ActiveConnection, ADOR.CursorTypeEnum.adOpenStatic, _
                            ADOR.LockTypeEnum.adLockReadOnly)
            ' A static cursor makes RecordCount known. With no mappings, no MH_Custom_Fields row
            ' is added.
            If rsFields.RecordCount > 0 Then

                strSQL = "SELECT * FROM MH_Custom_Fields"
                rsCustom = New ADOR.Recordset
                rsCustom.Open(strSQL, mrsMACPInspections.ActiveConnection, ADOR.CursorTypeEnum.adOpenKeyset, _
                                ADOR.LockTypeEnum.adLockPessimistic)
                ' One new row collects every mapped value and is saved once after the loop. Its
                ' InspectionID comes from the current row of mrsMACPInspections, which must
                ' already be the inspection being exported.
                rsCustom.AddNew()
                rsCustom.Fields("InspectionID").Value = mrsMACPInspections.Fields("InspectionID").Value

                Do While Not rsFields.EOF

                    ' Template values use spaces, but LorriLia columns use underscores.
                    strVariableValue = Replace(rsFields.Fields("VariableValue").Value.ToString, " ", "_")
                    ' The value is reset on each pass so a null or missing source column cannot
                    ' carry over the previous field's value.
                    strPTValue = ""
                    If Not IsDBNull(mrsPTMHInspections.Fields(strVariableValue).Value) Then
                        strPTValue = mrsPTMHInspections.Fields(strVariableValue).Value.ToString

                    End If


                    ' For example, MACPCustom_Field_One becomes Custom_Field_One, which is looked
                    ' up in MH_Custom_Labels and, if accepted, written to that MH_Custom_Fields
                    ' column. Replace compares case-sensitively here, so only upper-case "MACP" is
                    ' removed.
                    strVariableName = Replace(rsFields.Fields("VariableName").Value.ToString, "MACP", "")
                    strSQL = "SELECT * FROM MH_Custom_Labels WHERE Field_Name = '" & Replace(strVariableName, "'", "''") & "'"

                    rsLabels = New ADOR.Recordset
                    rsLabels.Open(strSQL, mrsMACPInspections.ActiveConnection, ADOR.CursorTypeEnum.adOpenKeyset, _
                        ADOR.LockTypeEnum.adLockPessimistic)

                    ' A blank label, or one still holding the default "Custom Field" text, is
                    ' claimed with the LorriLia name. A label that only roughly matches is
                    ' accepted as is. A different label sets the warning flag, and that value is
                    ' not exported.
                    If rsLabels.RecordCount = 1 Then
                        If IsDBNull(rsLabels.Fields("Label").Value) Then
                            ' The label receives the template text with its spaces, not the
                            ' underscore form used to read the source column.
                            rsLabels.Fields("Label").Value = rsFields.Fields("VariableValue").Value
                            rsLabels.Update()
                            bolFieldName = True
                        Else
                            If InStr(rsLabels.Fields("Label").Value.ToString, "Custom Field") > 0 Or _
                                Len(rsLabels.Fields("Label").Value.ToString) = 0 Then
                                rsLabels.Fields("Label").Value = rsFields.Fields("VariableValue").Value
                                rsLabels.Update()
                                bolFieldName = True
                            ElseIf RoughMatch(rsLabels.Fields("Label").Value.ToString, _
                                     rsFields.Fields("VariableValue").Value.ToString) Then
                                bolFieldName = True
                            Else
                                mbolCustomFieldWarning = True
                                bolFieldName = False
                            End If
                        End If
                    Else
                        ' Zero or several label rows both leave the value unexported. Only a name
                        ' outside the ten expected spellings, compared in upper case, raises the
                        ' template message; an expected name simply has no matching label.
                        bolFieldName = False
                        'The custom field is not listed in NASSCO
                        Select Case UCase(rsFields.Fields("VariableName").Value.ToString)
                            Case "MACPCUSTOM_FIELD_ONE"
                            Case "MACPCUSTOM_FIELD_TWO"
                            Case "MACPCUSTOM_FIELD_THREE"
                            Case "MACPCUSTOM_FIELD_FOUR"
                            Case "MACPCUSTOM_FIELD_FIVE"
                            Case "MACPCUSTOM_FIELD_SIX"
                            Case "MACPCUSTOM_FIELD_SEVEN"
                            Case "MACPCUSTOM_FIELD_EIGHT"
                            Case "MACPCUSTOM_FIELD_NINE"
                            Case "MACPCUSTOM_FIELD_TEN"
                            Case Else
                                strMessage = "The LorriLia Template Variable [" & rsFields.Fields("VariableName").Value.ToString & _
                                                "] is not properly defined.  "
                                strMessage = strMessage & vbCrLf & "The correct syntax for MACP custom field indentifiers is: " & vbCrLf & vbCrLf
                                strMessage = strMessage & "   MACPCustom_Field_One" & vbCrLf
                                strMessage = strMessage & "   MACPCustom_Field_Two" & vbCrLf
                                strMessage = strMessage & "   etc."
                                MsgBox(strMessage, MsgBoxStyle.Information, "LorriLia Template Definition Error")
                        End Select
                    End If

                    ' bolFieldName is set on every path above, so it never carries over from the
                    ' previous mapping.
                    rsLabels.Close()
                    If bolFieldName Then
                        ' Empty LorriLia values are not written, so the MACP column keeps its
                        ' default.
                        If strPTValue <> "" Then
                            rsCustom.Fields(strVariableName).Value = strPTValue
                        End If

                    End If

                    rsFields.MoveNext()

                Loop

                ' The row is saved even when no value was written, so a finished loop always adds
                ' a row holding at least the InspectionID.
                rsCustom.Update()
                rsCustom.Close()

            End If
            rsFields.Close()

            Exit Sub

MACPCustomExportErr:

            ' Resume Next continues after the failing statement, so the current mapping's
            ' remaining steps and the rest of the loop still run.
            Select Case Err.Number
                Case 94
                    'No PT value
                    Resume Next
                ' A template naming a column that LorriLia lacks is only logged.
                Case 3265
                    mExportLog.WriteLine("The MACP Custom Field [" & strVariableValue & "] " & _
                                            "does not exist in the LorriLia inspection data.")
                    Resume Next
                ' Any other error offers a choice. Retry re-runs the failing statement and Ignore
                ' continues after it. Abort, or any other dialog result, leaves the method.
                Case Else
                    strMessage = "Error " & Err.Number & ": " & Err.Description & vbCrLf & _
                                    "in PACPExportGrade.frmPACPExport.MACPCustomExport." & vbCrLf & _
                                    "The error occured at line: " & Erl()
                    Cursor.Current = Cursors.Default

                    Select Case MessageBox.Show(strMessage, "Intercepted Error", _
                                                MessageBoxButtons.AbortRetryIgnore, _
                                                MessageBoxIcon.Hand)
                        Case DialogResult.Abort
                            Exit Sub
                        Case DialogResult.Retry
                            Resume
                        Case DialogResult.Ignore
                            Resume Next
                        Case Else
                            Exit Sub
                    End Select

            End Select

        End Sub

        ''' <summary>
        ''' Finds the media file for one inspection and returns its final path. It returns "NOVIDEO"
        ''' when the inspection has no media rows, and "" on any exception. The path is made
        ''' relative to the LorriLia file when bolRelativePath is set.
        ''' </summary>
        Private Function VideoImport(ByVal bolRelativePath As Boolean, ByVal itVideo As InspectionTypes, ByVal InspectionID As Long) As String

            Dim rsClass As ADOR.Recordset
            Dim strVideoName As String
            Dim strVideoLocation As String
            Dim strVideoHome As String
            Dim strOutput As String
            Dim strReturn As String = ""
            Dim strSQL As String
            Dim strVideoPath As String = ""


            Try
                strVideoName = ""
                strVideoLocation = ""
                strVideoHome = ""
                strOutput = ""
                rsClass = New ADOR.Recordset

                ' Manhole media are read through mconMACP and searched relative to
                ' mstrMACPFilePath. Lateral and mainline media come from mconPLACP and are
                ' searched relative to mstrPLACPFilePath. The static cursor makes RecordCount
                ' usable for the no-media test below.
                Select Case itVideo
                    Case InspectionTypes.itManhole
                        strSQL = "SELECT * FROM MH_Inspections_Media WHERE InspectionID = " & InspectionID
                        strVideoPath = mstrMACPFilePath
                        rsClass.Open(strSQL, mconMACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                    Case InspectionTypes.itLateral
                        strSQL = "SELECT * FROM LACP_Media_Inspections WHERE InspectionID = " & InspectionID
                        rsClass.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                        strVideoPath = mstrPLACPFilePath
                    Case InspectionTypes.itMainline
                        strSQL = "SELECT * FROM  Media_Inspections WHERE InspectionID = " & InspectionID
                        rsClass.Open(strSQL, mconPLACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
                        strVideoPath = mstrPLACPFilePath
                End Select

                If rsClass.RecordCount > 0 Then
                    'There is a video or still image associated with this inspection
                    'Loop through all inspections, using the first VideoFile entry that exists on the local machine
                    'or is in the same folder as the PACP database file
                    Do While Not rsClass.EOF

                        If Not IsDBNull(rsClass.Fields("Video_Name").Value) Then
                            If rsClass.Fields("Video_Name").Value.ToString.Length > 0 Then
                                strVideoName = rsClass.Fields("Video_Name").Value.ToString
                                If Not IsDBNull(rsClass.Fields("Video_Location").Value) Then
                                    strVideoLocation = Path.Combine(rsClass.Fields("Video_Location").Value.ToString, strVideoName)
                                Else
                                    strVideoLocation = strVideoName
                                End If

                                ' A relative stored location is tested against the process's
                                ' current directory, as File.Exists does. If the file is missing
                                ' there, the name alone is tried in the database file's folder.
                                If Not File.Exists(strVideoLocation) Then

                                    strVideoHome = Path.Combine(Path.GetDirectoryName(strVideoPath), strVideoName)
                                    strVideoLocation = Path.GetFullPath(strVideoHome)

                                Else
                                    strVideoLocation = Path.GetFullPath(strVideoLocation)
                                End If

                                If Not File.Exists(strVideoLocation) Then

                                    ' With no stored location there is no other place to try, so the
                                    ' next row is tried. The last not-found path is kept for the
                                    ' message below.
                                    If IsDBNull(rsClass.Fields("Video_Location").Value) OrElse _
                                            rsClass.Fields("Video_Location").Value.ToString.Length = 0 Then
                                        rsClass.MoveNext()
                                        Continue Do
                                    End If


                                    ' A location starting with a single backslash is joined to the
                                    ' database folder by plain concatenation, so C:\Data and
                                    ' \Media give C:\Data\Media. A leading double backslash is a
                                    ' UNC path and falls to the rooted case below.
                                    If rsClass.Fields("Video_Location").Value.ToString.StartsWith("\") And _
                                        Not rsClass.Fields("Video_Location").Value.ToString.StartsWith("\\") Then

                                        strVideoHome = Path.GetDirectoryName(strVideoPath) & _
                                                rsClass.Fields("Video_Location").Value.ToString

                                        strVideoLocation = Path.Combine(strVideoHome, strVideoName)
                                    ElseIf _
                                        Path.IsPathRooted(rsClass.Fields("Video_Location").Value.ToString) Then
                                        'This is a UNC or fully-qualified Windows path
                                        strVideoHome = rsClass.Fields("Video_Location").Value.ToString
                                        strVideoLocation = Path.Combine(strVideoHome, strVideoName)
                                    Else
                                        ' A plain relative location such as Media\Jobs is placed
                                        ' under the database folder before the file name is added.
                                        strVideoLocation = Path.Combine(Path.GetDirectoryName(strVideoPath), rsClass.Fields("Video_Location").Value.ToString)
                                        strVideoLocation = Path.Combine(strVideoLocation, strVideoName)
                                    End If
                                    strVideoLocation = Path.GetFullPath(strVideoLocation)

                                    ' If this last attempt also fails, the loop moves on and the
                                    ' missing path stays in strVideoLocation for the not-found
                                    ' message.
                                    If File.Exists(strVideoLocation) Then Exit Do
                                Else
                                    ' the code exits here if the video has been located
                                    strVideoLocation = Path.GetFullPath(strVideoLocation)
                                    Exit Do
                                End If
                            End If
                        End If

                        rsClass.MoveNext()
                    Loop
                Else

                    ' NOVIDEO is set only when there are no media rows. Rows without a usable name
                    ' leave strOutput empty and fall through to the not-found handling.
                    strOutput = "NOVIDEO"
                End If
                rsClass.Close()
                rsClass = Nothing

                If Right(strOutput, 7) = "NOVIDEO" Then Return "NOVIDEO"

                ' strVideoLocation is empty when no row had a name, so this test also covers that
                ' case.
                If File.Exists(strVideoLocation) Then
                    strReturn = "[Video Imported]  " & "The video file [" & strVideoName & "] was located "
                    ' mediaLeave keeps the found path. Otherwise the file goes to the archive
                    ' folder under its stored name. IsPathInsideFolder checks the target because a
                    ' stored name with folder parts, or a rooted name, could make Path.Combine
                    ' point outside the archive.
                    If m_mediaHandling = MediaHandlingConstants.mediaLeave Then
                        strOutput = strVideoLocation
                        strReturn = strReturn & "and remains archived at [" & strOutput & "]."
                    ElseIf My.Computer.FileSystem.DirectoryExists(mstrVideoArchiveFolder) Then
                        strOutput = Path.Combine(mstrVideoArchiveFolder, strVideoName)

                        If Not IsPathInsideFolder(mstrVideoArchiveFolder, strOutput) Then
                            strOutput = strVideoLocation
                            strReturn = strReturn & "but its name does not resolve inside the archive location [" & _
                                        mstrVideoArchiveFolder & "], so it remains at [" & strOutput & "]."
                        ElseIf Not File.Exists(strOutput) Then
                            Try
                                If m_mediaHandling = MediaHandlingConstants.mediaMove Then
                                    File.Move(strVideoLocation, strOutput)
                                    strReturn = strReturn & "and moved to [" & strOutput & "]."
                                ElseIf m_mediaHandling = MediaHandlingConstants.mediaCopy Then
                                    ' Copy does not overwrite an existing file. If the move or
                                    ' copy fails, the original location is used and the exception
                                    ' text is logged.
                                    File.Copy(strVideoLocation, strOutput, False)
                                    strReturn = strReturn & "and copied to [" & strOutput & "]."
                                End If
                            Catch ex As Exception
                                strOutput = strVideoLocation
                                mImportLog.WriteLine(ex.Message)
                            End Try
                        End If
                    Else
                        ' the video archive location does not appear to be valid
                        strReturn = strReturn & "but the archive location [" & mstrVideoArchiveFolder & "] is invalid."
                        strOutput = strVideoLocation
                    End If
                    mImportLog.WriteLine(strReturn)
                Else
                    ' Nothing is logged when no row had a name. The returned path is then empty or
                    ' the last location tried.
                    If Len(strVideoName) > 0 Then
                        strReturn = vbTab & "[Video Not Found]  The video file [" & strVideoName & "] associated with "
                        strReturn = strReturn & "NASSCO Inspection [" & mstrUniqueInspectionName
                        strReturn = strReturn & "] could not be located."
                        mImportLog.WriteLine(strReturn)
                    End If

                    strOutput = strVideoLocation
                End If

                ' The relative form is taken from the folder of mstrPTFilePath, not from the MACP
                ' or PACP database folder used for the search.
                If bolRelativePath Then
                    strReturn = PathRelative(Path.GetDirectoryName(mstrPTFilePath), strOutput)
                Else
                    strReturn = strOutput
                End If


                Return strReturn
            Catch ex As Exception
                ' Any exception, including a failed open or a malformed path, gives an empty
                ' string rather than NOVIDEO.
                Return ""
            End Try

        End Function

#End Region

#End Region

    End Class

End Namespace
