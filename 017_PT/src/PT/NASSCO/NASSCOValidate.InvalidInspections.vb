' Reports which inspections failed validation and checks how a manhole's pipe connections are
' numbered. The mainline, lateral and manhole index lists are exposed as counts or as a
' pipe-delimited string. The private numbering check reads one manhole's connection rows from
' mconSource. It reports each rule it finds broken through LogDataProblem as a procedural problem
' against that manhole.
#Region "Imports statements"
Imports ADODB
Imports ADOR
#End Region

Namespace PT.NASSCO
Partial Public Class NASSCOValidate

#Region "Private declarations used by multiple public routines"

#End Region

#Region "Public property used to retrieve the list of Invalid Inspection indices"

    ''' <summary>
    ''' When bMH is false the result is the lateral count plus the mainline count; any exception
    ''' while reading the lists yields 0 instead of propagating.
    ''' </summary>
    Public Function InvalidInspectionCount(ByVal bMH As Boolean) As Long
        Try
            If bMH Then
                Return mlstInvalidInspectionsMH.Count
            Else
                Return mlstInvalidInpsectionsLat.Count + mlstInvalidInspectionsMain.Count
            End If
        Catch Excep As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Indices are wrapped in separators, so 3 and 7 give "|3|7|"; a type value matching no listed
    ''' case falls back to the mainline list.
    ''' </summary>
    Public Function InvalidInspections(ByVal it As Integer) As String
        Dim itp As InspectionTypes
        Dim lValue As Integer
        Dim sData As String

        sData = "|"

        itp = it

        Select Case itp
            Case InspectionTypes.itMainline
                For Each lValue In mlstInvalidInspectionsMain
                    sData = sData & lValue & "|"
                Next

            Case InspectionTypes.itLateral
                For Each lValue In mlstInvalidInpsectionsLat
                    sData = sData & lValue & "|"
                Next

            Case InspectionTypes.itManhole
                For Each lValue In mlstInvalidInspectionsMH
                    sData = sData & lValue & "|"
                Next

            Case Else
                For Each lValue In mlstInvalidInspectionsMain
                    sData = sData & lValue & "|"
                Next
        End Select

        ' A length of 1 means only the leading separator was written, so an empty list returns
        ' Nothing rather than "|".
        If sData.Length > 1 Then
            Return sData
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region "Private routines used by the public validation functions"

    Private Sub MHConnectionPipeNumberValidate(ByVal MHID As Long)
        Dim bIsOut As Boolean
        Dim iSeq As Integer
        Dim iSeqOut As Integer
        Dim iSeqOutPrev As Integer
        Dim bClock6 As Boolean
        Dim sConnectionName As String
        Dim rsConnections As ADOR.Recordset
        Dim sDirectionField As String
        Dim sSQL As String
        Dim sLogString As String

        rsConnections = New ADOR.Recordset

        Try
            ' The two table layouts mark direction differently, a boolean Outgoing field versus a
            ' Direction text equal to "Out". The chosen field name also decides how bIsOut is read
            ' below. Sorting by Pipe_Number lets the loop compare each row only with the one
            ' before it.
            If mbValidateLorriLia Then
                sSQL = "SELECT * FROM MHRuns WHERE MHID = " & MHID & " ORDER BY Pipe_Number"
                sDirectionField = "Outgoing"
            Else
                sSQL = "SELECT * FROM MH_Connections WHERE InspectionID = " & MHID & " ORDER BY Pipe_Number"
                sDirectionField = "Direction"
            End If

            rsConnections.Open(sSQL, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            While Not rsConnections.EOF
                iSeq = iSeq + 1
                sConnectionName = MACPConnectionName(rsConnections.Fields("Pipe_Number"), rsConnections.Fields(sDirectionField))

                If sDirectionField = "Outgoing" Then
                    bIsOut = rsConnections.Fields("Outgoing").Value
                Else
                    bIsOut = rsConnections.Fields("Direction").Value.ToString = "Out"
                End If

                If bIsOut Then iSeqOut = iSeqOut + 1

                ' Only the first row is tested for being number 1, for being outgoing and for its
                ' clock position; each later row must be exactly one above the previous, so 1, 2,
                ' 4 logs once at 4 and Exit While skips the rest.
                If iSeq = 1 Then
                    If CInt(rsConnections.Fields("Pipe_Number").Value) <> 1 Then
                        sLogString = "The first pipe connection should be assigned number 1."
                        LogDataProblem(mCurrentInspectionNameProc, sLogString, DataProblem.dpProcedural, True, _
                            InspectionTypes.itMHConnection, MHID)
                    End If

                    bClock6 = (CInt(rsConnections.Fields("Clock_Position").Value) = 6)

                    If Not bIsOut Then
                        sLogString = "Pipe connections are numbered starting at the outgoing pipe.  " & _
                            "The first pipe connection should not be an inlet."
                        LogDataProblem(mCurrentInspectionNameProc, sLogString, DataProblem.dpProcedural, True, _
                            InspectionTypes.itMHConnection, MHID)
                    End If

                    iSeqOutPrev = CInt(rsConnections.Fields("Pipe_Number").Value)
                Else
                    If CInt(rsConnections.Fields("Pipe_Number").Value) <> iSeqOutPrev + 1 Then
                        sLogString = "Pipe connections should be numbered consecutively."
                        LogDataProblem(mCurrentInspectionNameProc, sLogString, DataProblem.dpProcedural, True, _
                            InspectionTypes.itMHConnection, MHID)
                        Exit While
                    Else
                        iSeqOutPrev = iSeqOutPrev + 1
                    End If
                End If

                rsConnections.MoveNext()
            End While

            ' Because of the early exit, iSeqOut counts outgoing pipes only up to the first
            ' numbering gap; with no rows it stays 0 and this rule is not logged.
            If iSeqOut = 1 And bClock6 = False Then
                sLogString = "Outlet Pipe 1 is logged at 6 o'clock by convention."
                LogDataProblem(mCurrentInspectionNameProc, sLogString, DataProblem.dpProcedural, True, _
                    InspectionTypes.itMHConnection, MHID)
            End If

            rsConnections.Close()
        Catch ex As Exception
            ' Failures such as a missing field or a value CInt cannot convert are logged as a
            ' problem for this manhole rather than thrown to the caller.
            sLogString = "Pipe connection numbering could not be checked: " & ex.Message
            LogDataProblem(mCurrentInspectionNameProc, sLogString, DataProblem.dpProcedural, True, _
                InspectionTypes.itMHConnection, MHID)
        Finally
            ' Needed because an exception can skip the Close above, leaving the recordset open.
            If rsConnections.State = ADODB.ObjectStateEnum.adStateOpen Then rsConnections.Close()
        End Try
    End Sub

#End Region

End Class
End Namespace
