Option Explicit On

Namespace PT.NASSCO
Partial Public Class NASSCOValidate
    Implements IDisposable

    'Compliance Report

    ''' <summary>
    ''' Converts a material description to its NASSCO material code. Unknown descriptions are returned unchanged.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function MaterialCode(ByVal matererial As String) As String

        ' Only whole descriptions written exactly as listed are matched.
        Select Case matererial
            Case "Asbestos Cement" : Return "AC"
            Case "Brick" : Return "BR"
            Case "Cast Iron" : Return "CAS"
            Case "Clay Tile" : Return "CT"
            Case "Concrete (non-reinforced)" : Return "CN"
            Case "Concrete Pipe (non-reinforced)" : Return "CP"
            Case "Concrete Segments (bolted)" : Return "CSB"
            Case "Concrete Segments (unbolted)" : Return "CSU"
            Case "Corrugated Metal Pipe" : Return "CMP"
            Case "Ductile Iron Pipe" : Return "DIP"
            Case "Ductile Iron" : Return "DI"
            Case "Fiberglass Reinforced Pipe" : Return "FRP"
            Case "Fiberglass Reinforced" : Return "FR"
            Case "Glass Reinforced Cement" : Return "GRC"
            Case "Not Known" : Return "XXX"
            Case "Other" : Return "ZZZ"
            Case "Pitch Fiber (Orangeburg)" : Return "OB"
            Case "Plastic/Steel Composite" : Return "PSC"
            Case "Polyethylene" : Return "PE"
            Case "Polypropylene" : Return "PP"
            Case "Polyvinyl Chloride" : Return "PVC"
            Case "Pre-stressed Concrete Cylinder Pipe" : Return "PCCP"
            Case "Reinforced Concrete Pipe" : Return "RCP"
            Case "Concrete (reinforced)" : Return "CR"
            Case "Reinforced Plastic Pipe (Truss Pipe)" : Return "RPM"
            Case "Segmented Block" : Return "SB"
            Case "Steel Pipe" : Return "SP"
            Case "Transite Pipe" : Return "TTE"
            Case "Vitrified Clay Pipe" : Return "VCP"
            Case "Vitrified Clay" : Return "VC"
            Case "Wood" : Return "WD"
            Case Else
                ' An unknown description comes back as it was, so callers cannot tell a mapped
                ' code from unmapped text without checking.
                Return matererial
        End Select

    End Function

    ''' <summary>
    ''' Keep track of "virual progress count" of structural validation
    ''' </summary>
    ''' <remarks></remarks>

    Private Sub IncrementProgressStruct()
        mValidationItemCountStruct += 1

        ' Long divided by Long gives a Double, which is rounded to Integer on assignment, so a
        ' count of 3 out of 8 gives 37.5 and shows as 38. mValidationItemTotalStruct must be set
        ' above zero first, because dividing by zero gives Infinity or NaN and the conversion to
        ' Integer then throws an OverflowException.
        Dim intProgress As Integer = mValidationItemCountStruct / mValidationItemTotalStruct * 100
        ' The count can run past the total, so the reported value is capped here.
        If intProgress > 100 Then intProgress = 100 'keep progress to 100% or less

        mBGWValidateNASSCOStruct.ReportProgress(intProgress)

    End Sub
    ''' <summary>
    ''' Keep track of "virual progress count" of procedural validation
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub IncrementProgressProc()
        mValidationItemCountProc += 1
        ' Unlike the structural counter this value is not capped, so a count past the total
        ' reports more than 100. The total must be above zero, and the worker must have
        ' WorkerReportsProgress set or ReportProgress throws.
        mBGWValidateNASSCOProc.ReportProgress(mValidationItemCountProc / mValidationItemTotalProc * 100)

    End Sub

    ''' <summary>
    ''' Struture validation validated NASSCO's MACP or PACP pipe inspections vs. LorriLia files. While there are many date fields like Surveyed Date or Video Recorded Date in NASSCO that don't match up exactly with LorriLia, other data fields are exactly the same. This function highlights the exact matches. 
    ''' </summary>
    ''' <param name="cf">One of the validated fields.</param>
    ''' <returns>Corresponding field name from LorriLia file</returns>
    ''' <remarks>Only generates LorriLia names as needed to aid in direct validation where field names are tightly mapped between NASSCO and PT.</remarks>
    Private Function DetailFieldNameNormalize(cf As ConditionFields) As String
        Dim strDetailFieldName As String
        Dim strReportFieldName As String
        ' The LorriLia names are returned the same way for every source version.
        If mbValidateLorriLia Then
            Select Case cf
                Case ConditionFields.cfID : strDetailFieldName = "DetailID"
                Case ConditionFields.cfCode : strDetailFieldName = "ConditionCode"
                Case ConditionFields.cfClockFrom : strDetailFieldName = "Position_From"
                Case ConditionFields.cfClockTo : strDetailFieldName = "Position_To"
                Case ConditionFields.cfContinuous : strDetailFieldName = "Continuous"
                Case ConditionFields.cfDistance : strDetailFieldName = "Footage"
                Case ConditionFields.cfJoint : strDetailFieldName = "Joint_Number"
                Case ConditionFields.cfRemarks : strDetailFieldName = "Comment"
                Case ConditionFields.cfValue1 : strDetailFieldName = "Dimension1"
                Case ConditionFields.cfValue2 : strDetailFieldName = "Dimension2"
                Case ConditionFields.cfValuePercent : strDetailFieldName = "Percentage"
                Case ConditionFields.cfVideoCounter : strDetailFieldName = "VideoFrameNumber"
                Case ConditionFields.cfMHComponent : strDetailFieldName = "Component"
                Case ConditionFields.cfMHStep : strDetailFieldName = "Step"
                ' A field without a mapping gives an empty string.
                Case Else : strDetailFieldName = ""
            End Select
            Return strDetailFieldName
        Else
            Select Case cf
                Case ConditionFields.cfID : strDetailFieldName = "ConditionID"
                ' The code field name depends on whether the file is MACP or PACP.
                Case ConditionFields.cfCode : If mbMACPFile Then strDetailFieldName = "MACP_Code" Else strDetailFieldName = "PACP_Code"
                Case ConditionFields.cfClockFrom : strDetailFieldName = "Clock_At_From"
                Case ConditionFields.cfClockTo : strDetailFieldName = "Clock_To"
                Case ConditionFields.cfContinuous : strDetailFieldName = "Continuous"
                Case ConditionFields.cfDistance : strDetailFieldName = "Distance"
                Case ConditionFields.cfJoint : strDetailFieldName = "Joint"
                Case ConditionFields.cfRemarks : strDetailFieldName = "Remarks"
                Case ConditionFields.cfValue1 : strDetailFieldName = "Value_1st_Dimension"
                Case ConditionFields.cfValue2 : strDetailFieldName = "Value_2nd_Dimension"
                Case ConditionFields.cfValuePercent : strDetailFieldName = "Value_Percent"
                Case ConditionFields.cfVideoCounter : strDetailFieldName = "Counter"
                Case ConditionFields.cfMHComponent : strDetailFieldName = "MH_Component_ID" 'missing from query output
                Case ConditionFields.cfMHStep : strDetailFieldName = "Step"
                Case Else : strDetailFieldName = ""
            End Select

            ' Before 4.0 report names use spaces, so "Value_1st_Dimension" becomes "Value 1st
            ' Dimension". Clock At From also gets its slash back.
            If msngSourceMajorVersion < 4.0 Then
                strReportFieldName = Replace(strDetailFieldName, "_", " ")
                If strReportFieldName = "Clock At From" Then
                    strReportFieldName = "Clock At/From"
                End If
            Else
                strReportFieldName = strDetailFieldName
            End If

            Return strReportFieldName
        End If

    End Function

    ''' <summary>
    ''' Normalize field names between NASSCO and LorriLia
    ''' </summary>
    ''' <param name="nasscoFieldName">A valid NASSCO field name</param>
    ''' <returns>Matching LorriLia field name.</returns>
    ''' <remarks></remarks>
    Private Function LorriLiaFieldName(nasscoFieldName As String) As String
        ' Names that are not listed are returned unchanged. Both PACP and MACP code fields map to
        ' the one LorriLia condition code.
        Select Case nasscoFieldName
            Case "Distance" : LorriLiaFieldName = "Footage"
            Case "Counter" : LorriLiaFieldName = "VideoFrameNumber"
            Case "PACP_Code", "MACP_Code" : LorriLiaFieldName = "ConditionCode"
            Case "Value_1st_Dimension" : LorriLiaFieldName = "Dimension1"
            Case "Value_2nd_Dimension" : LorriLiaFieldName = "Dimension2"
            Case "Value_Percent" : LorriLiaFieldName = "Percentage"
            Case "Joint" : LorriLiaFieldName = "Joint_Number"
            Case "Clock_At_From" : LorriLiaFieldName = "Position_From"
            Case "Clock_To" : LorriLiaFieldName = "Position_To"
            Case "Remarks" : LorriLiaFieldName = "Comment"
            Case "Direction" : LorriLiaFieldName = "Direction_of_Survey"
            Case Else : LorriLiaFieldName = nasscoFieldName
        End Select
    End Function

    ''' <summary>
    ''' Converts NASSCO extract field name to MACP or PACP field name. Version 3.2 and 4.0 had different field names than later versions. Error messages are outdated if NASSCO renames fields.
    ''' </summary>
    ''' <param name="sourceFieldName">NASSCO field name as it appears in NASSCO database (version 3.2 or 4.0)</param>
    ''' <param name="returnVersion"></param>
    ''' <returns>Normalized field name as it appears for the selected version.</returns>
    ''' <remarks>Includes some direct LorriLia names as need to ensure highlighted fields appear the same.</remarks>
    Private Function NASSCOFieldNameNormalize(sourceFieldName As String, returnVersion As Single) As String
        ' Below 4.0 this turns underscored database names into spaced report names, such as
        ' "Up_Rim_to_Invert" to "Rim to Invert (U)". From 4.0 on it goes the other way, and
        ' unlisted names only have their spaces replaced.
        If returnVersion < 4.0 Then
            Select Case sourceFieldName
                Case "Surveyed_By" : Return "Surveyor Name"
                Case "Clock At From" : Return "[Clock At/From]"
                Case "Direction" : Return "Direction of Survey"
                Case "Height" : Return "Height (Diameter)"
                Case "Up_Rim_to_Invert" : Return "Rim to Invert (U)"
                Case "Down_Rim_to_Invert" : Return "Rim to Invert (D)"
                Case "Up_Grade_to_Invert" : Return "Grade to Invert (U)"
                Case "Down_Grade_to_Invert" : Return "Grade to Invert (D)"
                Case "Up_Rim_to_Grade" : Return "Rim to Grade (U)"
                Case "Down_Rim_to_Grade" : Return "Rim to Grade (D)"
                Case Else
                    Return sourceFieldName.Replace("_", " ")
            End Select
        Else 'version 4.x and up
            Select Case sourceFieldName
                Case "Clock At/From" : Return "Clock_At_From"
                Case "Surveyor Name" : Return "Surveyed_By"
                Case "Direction of Survey" : Return "Direction"
                Case "Height (Diameter)" : Return "Height"
                Case Else
                    Return sourceFieldName.Replace(" ", "_")
            End Select
        End If


    End Function

    ''' <summary>
    ''' Accepts a Detail Table field name, convert it to a NASSCO detail table field name.
    ''' </summary>
    ''' <param name="lorriLiaFieldName">LorriLia Detail Field name</param>
    ''' <returns>NASSCO Detail field name as it appears in the NASSCO database</returns>
    ''' <remarks></remarks>
    Private Function NASSCOFieldName(lorriLiaFieldName As String) As String
        ' If no case below matches, the return value is this name with spaces and slashes
        ' replaced, so "Clock At/From" becomes "Clock_At_From".
        NASSCOFieldName = Replace(lorriLiaFieldName, " ", "_")

        NASSCOFieldName = Replace(NASSCOFieldName, "/", "_")
        ' The cases test the converted name, so names with spaces or underscores both match.
        ' For example "Rim to Invert (U)" returns "Up_Rim_to_Invert".
        Select Case NASSCOFieldName
            Case "Surveyor_Name" : Return "Surveyed_By"
            Case "Direction_of_Survey" : Return "Direction"
            Case "Height_(Diameter)" : Return "Height"
            Case "Rim_to_Invert_(U)" : Return "Up_Rim_to_Invert"
            Case "Rim_to_Invert_(D)" : Return "Down_Rim_to_Invert"
            Case "Grade_to_Invert_(U)" : Return "Up_Grade_to_Invert"
            Case "Grade_to_Invert_(D)" : Return "Down_Grade_to_Invert"
            Case "Rim_to_Grade_(U)" : Return "Up_Rim_to_Grade"
            Case "Rim_to_Grade_(D)" : Return "Down_Rim_to_Grade"
            Case "Footage" : Return "Distance"
            Case "Position_From" : Return "Clock_At_From"
            Case "Position_To" : Return "Clock_To"
            Case "Dimension1" : Return "Value_1st_Dimension"
            Case "Dimension2" : Return "Value_2nd_Dimension"
            Case "Percentage" : Return "Value_Percent"
        End Select

    End Function

    Public ReadOnly Property ComplianceReportPath As String
        Get
            Return mPDFPath
        End Get
    End Property

    Private Sub Text2PDF()
        Dim rectCurrent As RectangleF
        Dim problemType As DataProblem
        Dim yLineRestart As Single = mptCurrent.Y
        Dim yMax As Single = mPrintableArea.Bottom

        Dim sf As New StringFormat
        sf.LineAlignment = StringAlignment.Near
        sf.Alignment = StringAlignment.Near

        Dim strBody As String
        Dim aryFullLog() As String
        If ProceduralOnly Then
            aryFullLog = Split(mstrValidationLogProc, vbCrLf)
        Else
            aryFullLog = Split(mstrValidationLogStruct & vbCrLf & "[PageBreak]" & vbCrLf & mstrValidationLogProc, vbCrLf)
        End If

        Dim iULine As Integer 'number of inspection sections
        Dim aryMHNames As New List(Of String)
        Dim aryLatNames As New List(Of String)
        Dim aryMainNames As New List(Of String)
        Dim aryCurrentSecton As New List(Of String)
        Dim rectBullet As RectangleF
        ' The flags are cleared on each run and then set from every problem row. A report can
        ' carry both a warning and an invalid mark.
        mbNonComplianceWarning = False
        mbNonComplianceInvalid = False

        Dim strHeading As String
        Dim ySize As SizeF
        Dim sngBulletY As Single
        Dim iDisplayType As Integer

        ' Any exception ends the listing early and is shown, but the legend and footer below are
        ' still drawn on the pages already made.
        Try
            ' First pass: it sets the compliance flags and collects the distinct inspection names
            ' for each type, in first-seen order. That order is the order of the report sections.
            For Each dr As DataRow In mdtDataProblems.Rows
                Dim dtInspection As InspectionTypes = dr.Item("InspectionType")
                problemType = dr.Item("ProblemType") 'as DataProblem

                If problemType = DataProblem.dpUnclear Or
                    problemType = DataProblem.dpStructuralWithReplacement Or
                    problemType = DataProblem.dpProceduralWithReplacement Then
                    mbNonComplianceWarning = True
                End If

                If problemType = DataProblem.dpProcedural Or
                    problemType = DataProblem.dpStructural Or
                    problemType = DataProblem.dpProceduralFoolish Then
                    mbNonComplianceInvalid = True
                End If

                ' Manhole and manhole connection problems share one list.
                If dtInspection = InspectionTypes.itManhole Or dtInspection = InspectionTypes.itMHConnection Then
                    If Not aryMHNames.Contains(dr.Item("InspectionName").ToString) Then
                        aryMHNames.Add(dr.Item("InspectionName").ToString)
                    End If
                ElseIf dtInspection = InspectionTypes.itLateral Then
                    If Not aryLatNames.Contains(dr.Item("InspectionName").ToString) Then
                        aryLatNames.Add(dr.Item("InspectionName").ToString)
                    End If
                ElseIf dtInspection = InspectionTypes.itMainline Then
                    If Not aryMainNames.Contains(dr.Item("InspectionName").ToString) Then
                        aryMainNames.Add(dr.Item("InspectionName").ToString)
                    End If
                End If
            Next


            ' MACP files list only manholes. PACP files list mainline and then lateral
            ' inspections. Names of other types are gathered but never printed.
            If mbMACPFile = True Then
                iULine = 1
            Else
                iULine = 2
            End If

            For iDisplayType = 1 To iULine
                If iDisplayType = 1 Then
                    If mbMACPFile = True Then
                        aryCurrentSecton = aryMHNames
                        strHeading = "MACP Inspection:"
                    Else
                        aryCurrentSecton = aryMainNames
                        strHeading = "PACP Inspection:"
                    End If
                Else
                    aryCurrentSecton = aryLatNames
                    strHeading = "LACP Inspection:"
                End If



                'aryCurrentSecton contains list of MACP/ PACP/ LACP inspection station, manhole numbers

                For Each strInspectionName As String In aryCurrentSecton  'strInspectionName = MACP station, manhole#, etc.

                    'print inspection headings MACP/ PACP/ LACP inspection: ___ for each inspection.

                    sngBulletY = mptCurrent.Y + 6 + mfntSection.Height - 1
                    ' Measures the heading and every description of this inspection before
                    ' drawing. If the block will not fit below the current position, it starts a
                    ' new page so the heading is not left alone at the bottom. Only one page break
                    ' is made here, so a block taller than a page still spills over.
                    For Each dr As DataRow In mdtDataProblems.Rows
                        If dr.Item("InspectionName").ToString = strInspectionName Then
                            strBody = dr.Item("Description").ToString
                            ' The width is reduced by the same 24 point indent the text is drawn
                            ' at.
                            ySize = mComplianceReport.MeasureString(strBody, mfntBody, mPrintableArea.Width - 24)
                            sngBulletY += ySize.Height

                            If sngBulletY > yMax Then
                                ' yLineRestart is the Y position when the report body began, and
                                ' it is used as the top of every later page.
                                mptCurrent.Y = yLineRestart
                                mComplianceReport.NewPage()
                                Exit For
                            End If

                        End If
                    Next

                    mptCurrent.Y += 6
                    mptCurrent.X = mPrintableArea.Left

                    mComplianceReport.DrawString(strHeading & " [" & strInspectionName & "]", mfntSection, Brushes.Black, mptCurrent)
                    ' The step after the heading is 4 points less than the font height, to keep
                    ' the first bullet close to the heading.
                    mptCurrent.Y += mfntSection.Height - 4


                    rectCurrent.X = mPrintableArea.Left + 24

                    For Each dr As DataRow In mdtDataProblems.Rows
                        problemType = dr.Item("ProblemType") 'as DataProblem
                        If dr.Item("InspectionName").ToString = strInspectionName Then
                            strBody = dr.Item("Description").ToString
                            ySize = mComplianceReport.MeasureString(strBody, mfntBody, mPrintableArea.Width - 24)
                            rectCurrent.Y = mptCurrent.Y
                            ' Bullets sit 8 points left of the text column.
                            mptCurrent.X = mPrintableArea.Left + 24 - 8
                            rectCurrent.Size = ySize
                            'last check before printing out text
                            If rectCurrent.Bottom > yMax Then
                                mptCurrent.Y = yLineRestart
                                rectCurrent.Y = yLineRestart

                                mComplianceReport.NewPage()
                            End If

                            ' The 3 by 3 box is placed 1 point right and 5 points down, so the dot
                            ' lines up with the first line of text.
                            rectBullet.X = mptCurrent.X + 1
                            rectBullet.Y = mptCurrent.Y + 5
                            rectBullet.Height = 3
                            rectBullet.Width = 3


                            ' Each problem type has its own mark: dark green ≈, red ×, filled
                            ' black dot, blue *, hollow blue circle and orange ~. Any other type
                            ' gets text with no mark.
                            Select Case problemType
                                Case DataProblem.dpStructuralWithReplacement
                                    mComplianceReport.DrawString("≈", mfntBody, Brushes.DarkGreen, mptCurrent)
                                Case DataProblem.dpStructural
                                    mComplianceReport.DrawString("×", mfntBody, Brushes.Red, mptCurrent)
                                Case DataProblem.dpProcedural
                                    mComplianceReport.FillEllipse(Brushes.Black, rectBullet)
                                Case DataProblem.dpUnclear
                                    mComplianceReport.DrawString("*", mfntBody, Brushes.Blue, New PointF(mptCurrent.X, mptCurrent.Y + 2))
                                Case DataProblem.dpProceduralFoolish
                                    Using penBullet As New Pen(Brushes.Blue, 0.5)
                                        mComplianceReport.DrawEllipse(penBullet, rectBullet)
                                    End Using

                                Case DataProblem.dpProceduralWithReplacement
                                    mComplianceReport.DrawString("~", mfntBody, Brushes.Orange, New PointF(mptCurrent.X + 0, mptCurrent.Y + 2))
                            End Select
                            '       - bullet indication various types
                            mComplianceReport.DrawString(strBody, mfntBody, Brushes.Black, rectCurrent, sf)
                            ' This moves down by the measured height, so wrapped descriptions do
                            ' not overlap.
                            mptCurrent.Y += ySize.Height
                        End If
                    Next

                Next

            Next


            '   set header and footer
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        DrawLegend()

        ' The footer is drawn last because it needs the final page count for "Page i of n".
        DrawFooter()

    End Sub

    Private Sub DrawFooter()
        Dim fntFooter As New Font("Calibri", 8)
        Dim ptFooterCurrent As PointF
        Dim i As Integer

        ' Text is drawn downward from the bottom of the printable area, so the footer sits in the
        ' margin. Body text is kept above this same line by yMax.
        ptFooterCurrent.Y = mPrintableArea.Bottom

        For i = 1 To mComplianceReport.Pages.Count
            ' Pages are numbered from 1 in the footer, but CurrentPage is zero-based.
            mComplianceReport.CurrentPage = i - 1

            Dim strFooter As String = "Page " & i & " of " & mComplianceReport.Pages.Count

            Dim ySize As SizeF =
                mComplianceReport.MeasureString(strFooter, fntFooter)

            ptFooterCurrent.X = mPrintableArea.Right - ySize.Width

            mComplianceReport.DrawString(strFooter, fntFooter, Brushes.SlateGray, ptFooterCurrent)
            ptFooterCurrent.X = mPrintableArea.Left

            mComplianceReport.DrawString(mValidationSourcePath, fntFooter, Brushes.SlateGray, ptFooterCurrent)
        Next
        fntFooter.Dispose()

    End Sub

End Class
End Namespace
