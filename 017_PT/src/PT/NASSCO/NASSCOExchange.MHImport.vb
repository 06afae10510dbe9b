' Converts NASSCO date text to MM/dd/yyyy, and moves manhole inspections between the LorriLia
' tables (over mconPT) and the MACP tables (over mconMACP). The export copies a manhole's MHRuns
' into MH_Connections under a given MACP inspection, then hands each connection's media on. The
' import writes the current row of mrsMACPInspections into mrsPTMHInspections, then its conditions
' into Details and its connections into MHRuns. The header row is updated first, so its MHID
' exists before any child row is linked to it.
Imports System.Globalization

Namespace PT.NASSCO
Partial Public Class NASSCOExchange

    ''' <summary>
    ''' Turns a NASSCO date (yyyyMMdd text, or any date text) into MM/dd/yyyy, the form Jet reads
    ''' between # signs and CDate reads. Text that is no date comes back as it is.
    ''' </summary>
    Private Function NASSCODateUnformat(ByVal strDate As String) As String
        Dim dt As Date
        ' A Nothing argument becomes an empty string, and the Trim lets padded values still match
        ' the eight-digit test.
        strDate = If(strDate, "").Trim
        If strDate.Length = 8 AndAlso IsNumeric(strDate) AndAlso _
            Date.TryParseExact(strDate, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
            ' Eight digits are read strictly as year, month and day, then reordered as
            ' month/day/year with invariant separators.
            Return dt.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
        End If
        ' Any other text is parsed with the current culture's rules before it is reformatted.
        If Date.TryParse(strDate, dt) Then
            Return dt.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
        End If
        ' Empty or unparseable text is returned trimmed but otherwise unchanged.
        Return strDate
    End Function

    ''' <summary>
    ''' Exports the pipe connections (MHRuns) of a LorriLia manhole into MH_Connections under the
    ''' MACP inspection, as the structural validation copies them: same-named columns are copied,
    ''' Outgoing becomes the Direction "Out" or "In", Diam_1 and Diam_2 the Height and Width. Each
    ''' connection's video and images follow through MACPConnectionMediaExport.
    ''' </summary>
    Private Sub MACPConnectionsExport(ByVal PT_MHID As Object, ByVal MACPInspectionID As Long)
        Dim rsMHRuns As New ADOR.Recordset
        Dim rsMH_Connections As New ADOR.Recordset
        Dim lngConnectionID As Long

        ' Runs are ordered by Pipe_Number, so connections are added in pipe order.
        rsMHRuns.Open("SELECT * FROM MHRuns WHERE MHID = " & CLng(PT_MHID) & " ORDER BY Pipe_Number", mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
        rsMH_Connections.Open("MH_Connections", mconMACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
        Do While Not rsMHRuns.EOF
            rsMH_Connections.AddNew()
            ' The new ConnectionID is read right after AddNew, because the log line and the media
            ' export both need it.
            lngConnectionID = rsMH_Connections.Fields("ConnectionID").Value
            rsMH_Connections.Fields("InspectionID").Value = MACPInspectionID
            For Each fld As ADOR.Field In rsMHRuns.Fields
                Select Case fld.Name
                    ' Keys, links and the video path are not copied; the video goes through
                    ' MACPConnectionMediaExport instead.
                    Case "MHRunID", "MHID", "ConnectionID", "InspectionID", "Video_Path"
                    Case "Outgoing"
                        ' A true Outgoing gives "Out" and a false one gives "In".
                        rsMH_Connections.Fields("Direction").Value = If(CBool(fld.Value), "Out", "In")
                    Case "Diam_1"
                        rsMH_Connections.Fields("Height").Value = fld.Value
                    Case "Diam_2"
                        rsMH_Connections.Fields("Width").Value = fld.Value
                    Case Else
                        ' Only columns that exist in MH_Connections are filled, and Null values
                        ' are left unset.
                        If FieldExists(rsMH_Connections, fld.Name) AndAlso Not IsDBNull(fld.Value) Then
                            rsMH_Connections.Fields(fld.Name).Value = fld.Value
                        End If
                End Select
            Next
            rsMH_Connections.Update()
            mExportLog.WriteLine(ControlChars.Tab & "Exported Connection: Pipe " & rsMHRuns.Fields("Pipe_Number").Value.ToString & " to ConnectionID [" & lngConnectionID & "]")
            ' Media is exported only after Update, so it links to a connection row that is already
            ' saved.
            MACPConnectionMediaExport(rsMHRuns.Fields("MHRunID").Value, rsMHRuns.Fields("Video_Path").Value.ToString, lngConnectionID)
            rsMHRuns.MoveNext()
        Loop
        rsMH_Connections.Close()
        rsMHRuns.Close()
    End Sub

    ''' <summary>
    ''' Imports the current MACP inspection (mrsMACPInspections) into Manholes: -1 adds a new
    ''' manhole, any other value is the MHID of an existing one whose conditions and pipe
    ''' connections are replaced. Header fields are copied by name (Sheet_Number into GroupID, as
    ''' the export writes it), then custom fields, video and images; the conditions go to Details
    ''' and the connections to MHRuns (Direction "Out" sets Outgoing, Height and Width the
    ''' diameters), each with its media.
    ''' </summary>
    Private Sub ImportMHInspection(ByVal InspectionID As Long)
        Dim lngMACPInspectionID As Long = CLng(mrsMACPInspections.Fields("InspectionID").Value)
        Dim lngMHID As Long
        Dim rsConditions As New ADOR.Recordset
        Dim rsDetails As New ADOR.Recordset
        Dim rsConnections As New ADOR.Recordset
        Dim rsMHRuns As New ADOR.Recordset

        ' An existing manhole loses all of its Details and MHRuns rows here, and they are rebuilt
        ' from the MACP data below.
        If InspectionID = -1 Then
            mrsPTMHInspections.AddNew()
        Else
            ' MoveFirst comes before Find because Find searches forward from the current row.
            mrsPTMHInspections.MoveFirst()
            mrsPTMHInspections.Find("MHID = " & InspectionID)
            rsDetails.Open("SELECT * FROM Details WHERE MHID = " & InspectionID, mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
            Do While Not rsDetails.EOF
                ' After Delete the cursor stays on the deleted row, so MoveNext is needed to go
                ' on.
                rsDetails.Delete()
                rsDetails.MoveNext()
            Loop
            rsDetails.Close()
            rsMHRuns.Open("SELECT * FROM MHRuns WHERE MHID = " & InspectionID, mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
            Do While Not rsMHRuns.EOF
                rsMHRuns.Delete()
                rsMHRuns.MoveNext()
            Loop
            rsMHRuns.Close()
        End If
        ' The MHID is read after AddNew or Find, so new and existing manholes both link their
        ' children through it.
        lngMHID = CLng(mrsPTMHInspections.Fields("MHID").Value)

        For Each fld As ADOR.Field In mrsPTMHInspections.Fields
            Select Case fld.Name
                Case "MHID"
                ' This is checked once for each run, so a run that has started always finishes
                ' before the loop stops.
                Case "GroupID"
                    fld.Value = mrsMACPInspections.Fields("Sheet_Number").Value
                Case "Video_File"
                    fld.Value = VideoImport(mbolRelativePaths, InspectionTypes.itManhole, lngMACPInspectionID)
                Case Else
                    If FieldExists(mrsMACPInspections, fld.Name) AndAlso Not IsDBNull(mrsMACPInspections.Fields(fld.Name).Value) Then
                        fld.Value = mrsMACPInspections.Fields(fld.Name).Value
                    End If
            End Select
        Next
        ' Custom fields are set before Update, so they are saved along with the header.
        MACPCustomImport(lngMACPInspectionID)
        mrsPTMHInspections.Update()
        MACPInspectionImagesImport(mbolRelativePaths)
        mstrUniqueInspectionName = mstrInspectionName

        'Conditions
        rsConditions.Open("SELECT * FROM MH_Conditions WHERE InspectionID = " & lngMACPInspectionID & " ORDER BY ConditionID", mconMACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
        rsDetails.Open("SELECT * FROM Details", mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
        Do While Not rsConditions.EOF
            rsDetails.AddNew()
            rsDetails.Fields("MHID").Value = lngMHID
            rsDetails.Fields("Footage").Value = rsConditions.Fields("Distance").Value
            rsDetails.Fields("ConditionCode").Value = UpgradeValue("ConditionCode", rsConditions.Fields("MACP_Code").Value.ToString)
            rsDetails.Fields("Component").Value = rsConditions.Fields("MH_Component_ID").Value
            rsDetails.Fields("Continuous").Value = rsConditions.Fields("Continuous").Value
            rsDetails.Fields("Dimension1").Value = rsConditions.Fields("Value_1st_Dimension").Value
            rsDetails.Fields("Dimension2").Value = rsConditions.Fields("Value_2nd_Dimension").Value
            rsDetails.Fields("Percentage").Value = rsConditions.Fields("Value_Percent").Value
            rsDetails.Fields("Step").Value = rsConditions.Fields("Step").Value
            rsDetails.Fields("Position_From").Value = rsConditions.Fields("Clock_At_From").Value
            rsDetails.Fields("Position_To").Value = rsConditions.Fields("Clock_To").Value
            rsDetails.Fields("Comment").Value = rsConditions.Fields("Remarks").Value
            rsDetails.Update()
            ' Condition images are linked to the DetailID of the row that was just saved.
            MACPConditionImageImport(rsConditions, rsDetails.Fields("DetailID").Value, lngMHID)
            rsConditions.MoveNext()
        Loop
        ' The static cursor gives the number of conditions read, which is also the number of
        ' Details rows added.
        mImportLog.WriteLine(ControlChars.Tab & rsConditions.RecordCount & " incidents imported.")
        rsDetails.Close()
        ' The new autonumber is stored as the InspectionID that links details, media and laterals.
        rsConditions.Close()

        'Pipe connections
        rsConnections.Open("SELECT * FROM MH_Connections WHERE InspectionID = " & lngMACPInspectionID & " ORDER BY Pipe_Number", mconMACP, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)
        rsMHRuns.Open("SELECT * FROM MHRuns", mconPT, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)
        Do While Not rsConnections.EOF
            rsMHRuns.AddNew()
            rsMHRuns.Fields("MHID").Value = lngMHID
            For Each fld As ADOR.Field In rsConnections.Fields
                Select Case fld.Name
                    Case "ConnectionID", "InspectionID"
                    Case "Direction"
                        rsMHRuns.Fields("Direction").Value = fld.Value
                        ' Only the exact text "Out" sets Outgoing; "In" or any other value clears
                        ' it.
                        rsMHRuns.Fields("Outgoing").Value = (fld.Value.ToString = "Out")
                    Case "Height"
                        rsMHRuns.Fields("Diam_1").Value = fld.Value
                    Case "Width"
                        rsMHRuns.Fields("Diam_2").Value = fld.Value
                    Case Else
                        If FieldExists(rsMHRuns, fld.Name) AndAlso Not IsDBNull(fld.Value) Then
                            ' MoveFirst comes before Find because Find only searches forward.
                            rsMHRuns.Fields(fld.Name).Value = fld.Value
                        End If
                End Select
            Next
            rsMHRuns.Update()
            ' Connection media is linked to the new MHRunID, which is read after Update.
            MACPConnectionMediaImport(CLng(rsConnections.Fields("ConnectionID").Value), CLng(rsMHRuns.Fields("MHRunID").Value))
            rsConnections.MoveNext()
        Loop
        ' Relative video paths are worked out against the folder of the exchange file.
        rsMHRuns.Close()
        rsConnections.Close()
        mImportLog.WriteLine("└Imported Manhole Inspection: " & mstrInspectionName & vbNewLine)
    End Sub

End Class
End Namespace
