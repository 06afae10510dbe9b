Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Namespace PT.NASSCO
Partial Public Class NASSCOExchange

    ''' <summary>
    ''' For each LACP lateral under the given PACP inspection, updates the matching lateral or adds
    ''' a new one, then links it to the current main run. A lateral whose save fails is logged and
    ''' skipped; any other error ends the loop silently, so the remaining laterals for that manhole
    ''' are skipped.
    ''' </summary>
    Private Sub ImportRelatedLatInspection(ByVal PACPInspectionID As Long)
        '******************************************************************************************************
        ' Import the LACP lateral inspection  with given LACP inspectionID (coming from the PACP manhole)
        '******************************************************************************************************

        ' Cycle through all laterals that belong to the manhole
        Dim PTLatInspectionID As Long
        Dim lrs As ADOR.Recordset
        Dim sql As String
        sql = "SELECT * FROM LACP_Inspections WHERE PACPInspectionID = " & PACPInspectionID
        lrs = New ADOR.Recordset
        Dim LatSegRef As String
        Dim LatDate As String
        Dim LatTime As String
        Dim LatInspectionStillCurrent As Boolean

        Try
            lrs.Open(sql, mconPLACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            While Not lrs.EOF

                'get the values of lateral reference, date, and time, so we can keep track of this particular lateral
                LatSegRef = lrs.Fields("Lateral_Segment_Reference").Value.ToString

                LatDate = ""
                LatDate = lrs.Fields("Date").Value.ToString
                LatTime = ""
                LatTime = lrs.Fields("Time").Value.ToString

                'make sure the lateral reference still exists (it may have been deleted in some modified surveys.)
                Dim fld As ADOR.Field
                Dim strObjectName As String

                ' A negative result means no lateral matches this reference, date and time, so a
                ' new row is added. Otherwise the existing lateral is overwritten.
                PTLatInspectionID = PTLatDuplicateFind(LatSegRef, LatDate, LatTime)
                If PTLatInspectionID < 0 Then
                    'insert
                    Call mrsPTLatInspections.AddNew()
                Else
                    ' move to the proper lateral inspection
                    mrsPTLatInspections.MoveFirst()
                    ' Find searches forward from the current row, so MoveFirst is needed or a
                    ' lateral before the cursor would be missed.
                    mrsPTLatInspections.Find("ConnectionID = " & PTLatInspectionID)
                    'retrieved lateral still exists in the lateral DB
                    LatInspectionStillCurrent = True

                End If

                PTLatInspectionID = mrsPTLatInspections.Fields("ConnectionID").Value
                mbolInvalidHeader = False

                ' Each field is wrapped in its own Try, so a missing source column or a rejected
                ' value leaves only that field unset.
                For Each fld In mrsPTLatInspections.Fields
                    strObjectName = fld.Name
                    Try
                        Select Case fld.Name
                            Case "ConnectionID"
                            Case "EndFrame"
                            Case "DesignSlope"
                            Case "Structural_Grading"
                            Case "O_&_M_Grading"
                            Case "GIS_Map"
                            Case "MPEGPath", "Video_File"
                                fld.Value = VideoImport(mbolRelativePaths, NASSCOExchange.InspectionTypes.itLateral, CLng(lrs.Fields("InspectionID").Value))
                            Case "DiscName"
                                fld.Value = lrs.Fields("Media_Label").Value
                            Case "GroupID"
                                fld.Value = lrs.Fields("Sheet_Number").Value
                            Case "Distance"
                                fld.Value = lrs.Fields("Tap_Location").Value
                            Case "Measured_From"
                                fld.Value = lrs.Fields("Downstream_MH").Value
                            Case "Direction_of_Survey"
                                fld.Value = lrs.Fields("Direction").Value

                            Case Else
                                fld.Value = lrs.Fields(strObjectName).Value
                        End Select
                    Catch ex As Exception
                    End Try
                Next

                Call PLACPCustomImport(lrs.Fields("InspectionID").Value, True)
                Call PLACPInspectionImagesImport(mbolRelativePaths, True, lrs.Fields("InspectionID").Value)

                Try
                    ' A failed Update is logged and its pending edit dropped; this lateral then gets
                    ' no junction and no link, and the loop goes on to the next lateral.
                    Call mrsPTLatInspections.Update()
                Catch ex As Exception
                    mImportLog.WriteLine(ex.Message)
                    mrsPTLatInspections.CancelUpdate()
                    lrs.MoveNext()
                    Continue While
                End Try

                'code for adding data to MainLaterals (the Junctures table.)
                Call MainLateralJunction(mrsPTRuns.Fields("RunID").Value, mrsPTLatInspections.Fields("ConnectionID").Value)
                ' The lateral pass fills this connection with its conditions rather than finding it
                ' again as a duplicate.
                mcolLatLink(CLng(lrs.Fields("InspectionID").Value)) = PTLatInspectionID

                lrs.MoveNext()
            End While
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Adds a RunsConns row only when this run/lateral pair is absent, so re-importing does not
    ''' duplicate junctions.
    ''' </summary>
    Private Sub MainLateralJunction(ByVal RunID As Long, ByVal ConnectionID As Long)
        Dim sql As String
        Dim rs As ADOR.Recordset

        Try
            rs = New ADOR.Recordset
            sql = "SELECT * FROM RunsConns WHERE RunID = " & RunID & " AND ConnectionID = " & ConnectionID
            ' A keyset cursor reports a real RecordCount. A forward-only cursor could return -1
            ' and skip the insert.
            rs.Open(sql, mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)

            If rs.RecordCount = 0 Then
                'We need to add the juncture to the table, it isn't already there

                rs.AddNew()

                rs.Fields("RunID").Value = RunID
                rs.Fields("ConnectionID").Value = ConnectionID
                ' The lateral's position on the run, as just imported into its Connections row.
                rs.Fields("Distance").Value = mrsPTLatInspections.Fields("Distance").Value
                rs.Fields("Clock_Position").Value = mrsPTLatInspections.Fields("Clock_Position").Value
                rs.Update()

            End If

            rs.Close()
            rs = Nothing
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Imports the current row of mrsLACPInspections. A negative PTConnectionID inserts a new
    ''' lateral; otherwise the existing one is updated and its details are replaced.
    ''' </summary>
    Private Sub ImportLatInspection(ByVal PTConnectionID As Long)
        On Error GoTo ERROR_HANDLER

        Dim bolExistingLateral As Boolean

        If PTConnectionID < 0 Then
            'insert
            Call mrsPTLatInspections.AddNew()
        Else
            ' move to the proper pipe
            mrsPTLatInspections.MoveFirst()
            mrsPTLatInspections.Find("ConnectionID = " & PTConnectionID)
            bolExistingLateral = True
        End If

        Dim ConnectionID As Long
        ConnectionID = mrsPTLatInspections.Fields("ConnectionID").Value

        Dim fld As ADOR.Field
        Dim strObjectName As String
        mbolInvalidHeader = False

        For Each fld In mrsPTLatInspections.Fields
            strObjectName = fld.Name
            Select Case fld.Name
                Case "ConnectionID"
                Case "EndFrame"
                Case "DesignSlope"
                Case "Structural_Grading"
                Case "O_&_M_Grading"
                Case "GIS_Map"
                Case "MPEGPath", "Video_File"
                    fld.Value = VideoImport(mbolRelativePaths, NASSCOExchange.InspectionTypes.itLateral, mrsLACPInspections.Fields("InspectionID").Value)
                Case "DiscName"
                    fld.Value = mrsLACPInspections.Fields("Media_Label").Value
                Case "GroupID"
                    fld.Value = mrsLACPInspections.Fields("Sheet_Number").Value
                Case "Distance"
                    ' Val turns blank or non-numeric text into 0, so a blank tap location is
                    ' stored as 0 rather than copied.
                    If Val(mrsLACPInspections.Fields("Tap_Location").Value.ToString) = 0 Then
                        fld.Value = 0
                    Else
                        fld.Value = mrsLACPInspections.Fields("Tap_Location").Value
                    End If
                Case "Measured_From"
                    ' A Null field's ToString is empty, so both Null and "" fall back to "DSMH".
                    If mrsLACPInspections.Fields("Downstream_MH").Value.ToString.Length = 0 Then
                        fld.Value = "DSMH"
                    Else
                        fld.Value = mrsLACPInspections.Fields("Downstream_MH").Value
                    End If
                Case "Direction_of_Survey"
                    fld.Value = mrsLACPInspections.Fields("Direction").Value
                Case Else
                    fld.Value = mrsLACPInspections.Fields(strObjectName).Value
            End Select
            ' A multiple-step error above cancelled the row, so nothing more is written to it.
            If mbolInvalidHeader Then Exit Sub
        Next

        Call PLACPCustomImport(mrsLACPInspections.Fields("InspectionID").Value, True)
        Call PLACPInspectionImagesImport(mbolRelativePaths, True, mrsLACPInspections.Fields("InspectionID").Value)


        ' If this Update raises -2147217887, the handler cancels the edit and sets
        ' mbolInvalidHeader. The details block below is then skipped.
        Call mrsPTLatInspections.Update()


        Dim vSeconds As Single
        Dim lngNewNumber As Long

        Dim sql As String

        Dim rsLatDetails As New ADOR.Recordset


        Dim rsPLACPConditions As New ADOR.Recordset

        If Me.mbolInvalidHeader = False Then

            If bolExistingLateral Then
                sql = "SELECT * FROM Details WHERE ConnectionID = " & ConnectionID
                rsLatDetails.Open(sql, mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
                'find all conditions for this particular existing lateral, and delete them.

                While Not (rsLatDetails.EOF)
                    ' Old conditions are deleted before the new ones are inserted, so a re-import
                    ' replaces details instead of doubling them.
                    rsLatDetails.Delete()
                    rsLatDetails.Update()
                    rsLatDetails.MoveNext()
                End While

            Else
                ' The whole table is opened only to append new rows.
                sql = "SELECT * FROM Details"
                rsLatDetails.Open(sql, mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
            End If

            'set it up for the LACP Conditions
            sql = "SELECT * FROM LACP_Conditions WHERE InspectionID = " & mrsLACPInspections.Fields("InspectionID").Value.ToString
            rsPLACPConditions.Open(sql, mconPLACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)

            Dim bolImportFrames As Boolean
            bolImportFrames = GetRegValueM("ImportFrames", TypeCode.Boolean)
            Dim FrameRate As Single
            ' A FrameRate of 0 falls back to 29.97. The frame is the counter in seconds times the
            ' rate, e.g. 10 s × 29.97 = 299.7.
            FrameRate = GetRegValueM("FrameRate", System.TypeCode.Single)

            'If the FrameRate is 0, then assign it the default, which is the standard NTSC rate.
            If FrameRate = 0 Then FrameRate = 29.97

            'Run through and insert detail records for each condition
            While Not (rsPLACPConditions.EOF)

                rsLatDetails.AddNew()

                rsLatDetails.Fields("ConnectionID").Value = ConnectionID

                rsLatDetails.Fields("Footage").Value = rsPLACPConditions.Fields("Distance").Value

                'Import frames if needed; a null Counter stores no frame
                If bolImportFrames = True AndAlso Not IsDBNull(rsPLACPConditions.Fields("Counter").Value) Then
                    'Compute frames number from counter
                    vSeconds = rsPLACPConditions.Fields("Counter").Value

                    'Translate the counter value into frames according to the frame-per-second rate
                    rsLatDetails.Fields("VideoFrameNumber").Value = vSeconds * FrameRate
                Else
                    rsLatDetails.Fields("VideoFrameNumber").Value = System.DBNull.Value
                End If
                ' The code column is LACP_Code when present, otherwise PACP_Code.
                If FieldExists(rsPLACPConditions, "LACP_Code") Then
                    rsLatDetails.Fields("ConditionCode").Value = UpgradeValue("ConditionCode", rsPLACPConditions.Fields(PACPFieldNormalize("LACP_Code")).Value.ToString)
                Else
                    rsLatDetails.Fields("ConditionCode").Value = UpgradeValue("ConditionCode", rsPLACPConditions.Fields(PACPFieldNormalize("PACP_Code")).Value.ToString)
                End If
                rsLatDetails.Fields("Continuous").Value = rsPLACPConditions.Fields("Continuous").Value
                rsLatDetails.Fields("Dimension1").Value = rsPLACPConditions.Fields("Value_1st_Dimension").Value
                rsLatDetails.Fields("Dimension2").Value = rsPLACPConditions.Fields("Value_2nd_Dimension").Value
                rsLatDetails.Fields("Percentage").Value = rsPLACPConditions.Fields("Value_Percent").Value
                rsLatDetails.Fields("Component").Value = rsPLACPConditions.Fields("MH_Component_ID").Value

                If rsPLACPConditions.Fields("Joint").Value Then
                    rsLatDetails.Fields("Joint_Number").Value = "J"
                End If

                ' A null or zero clock position leaves Position_From unset rather than storing 0.
                If IsDBNull(rsPLACPConditions.Fields("Clock_At_From").Value) Then
                    lngNewNumber = 0
                Else
                    lngNewNumber = rsPLACPConditions.Fields("Clock_At_From").Value
                End If
                If lngNewNumber > 0 Then
                    rsLatDetails.Fields("Position_From").Value = lngNewNumber
                End If

                If IsDBNull(rsPLACPConditions.Fields("Clock_To").Value) Then
                    lngNewNumber = 0
                Else
                    lngNewNumber = rsPLACPConditions.Fields("Clock_To").Value
                End If
                If lngNewNumber > 0 Then
                    rsLatDetails.Fields("Position_To").Value = lngNewNumber
                End If
                rsLatDetails.Fields("Comment").Value = rsPLACPConditions.Fields("Remarks").Value

                rsLatDetails.Update()

                ' This runs after Update so the row's DetailID is available for the image link.
                Call PLACPConditionImageImport(rsPLACPConditions, rsLatDetails.Fields("DetailID").Value, ConnectionID, True, mbolRelativePaths)

                rsPLACPConditions.MoveNext()

            End While


            rsLatDetails.Close()
            rsPLACPConditions.Close()
        End If


        Exit Sub


' Error 13 (type mismatch), 3265 (item not found in collection) and 94 (invalid use of Null) skip
' just the failing statement, so an absent or null source field leaves the target unset.
ERROR_HANDLER:
        Select Case Err.Number
            Case 13
                Resume Next

            Case 3265
                Resume Next

            Case 94
                Resume Next

            ' This is the ADO multiple-step error. The message is logged, the pending header edit
            ' is dropped, and the header is flagged so that its details are not replaced.
            Case -2147217887
                mImportLog.WriteLine(Err.Description)
                mrsPTLatInspections.CancelUpdate()
                mbolInvalidHeader = True
                Resume Next
            Case Else
                Dim strError As String
                strError = "Error " & Err.Number & ": " & Err.Description & vbCrLf & "in ImportLatInspection." & vbCrLf & "The error occurred at line: " & Erl()
                Select Case MessageBox.Show(strError, "Intercepted Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Stop)
                    Case DialogResult.Abort
                        Exit Sub
                    Case DialogResult.Retry
                        ' Retry re-runs the failing statement, so a persistent error brings the
                        ' dialog back each time.
                        Resume
                    Case DialogResult.Ignore
                        Resume Next
                End Select
        End Select
    End Sub

End Class
End Namespace
