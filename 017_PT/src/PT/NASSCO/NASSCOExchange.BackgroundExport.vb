Option Explicit On
Option Strict On


Imports Microsoft.VisualBasic

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ComponentModel


Namespace PT.NASSCO

Partial Public Class NASSCOExchange
    Implements IDisposable

#Region "Member Variables"
    'MACP Loging

#End Region

#Region "MACP Export Functions"
    'This routine is made to be run in a background thread within the BGWExport backgroundworker object
    Private Sub BGMACPExport()
        ' Any run-time error jumps to errProcExit. The codes handled there with Resume Next carry
        ' on at the statement after the one that failed.
        On Error GoTo errProcExit

        'Initialize routine flags
        mbolAbort = False           'Set to True to abort
        mbolExporting = True        'set to True to disable re-entrancy

        'declare and instantiate Database Recordsets
        mrsPTMHInspections = New ADOR.Recordset
        mrsMACPInspections = New ADOR.Recordset

        'Declare local variables
        Dim bCreatingLogFile As Boolean
        Dim strLogHead As String
        Dim strError As String
        Dim strSQL As String

        'Open MACP_Aux Inspections table
        strSQL = "SELECT * FROM Manholes"
        ' The filter clause is added only when mstrMHIDFilter is non-empty. Otherwise every
        ' manhole is selected.
        If mstrMHIDFilter IsNot Nothing Then
            If mstrMHIDFilter.Length > 0 Then strSQL &= WHEREClause()
        End If

        If PTFileConnect(True) Then
            mrsPTMHInspections.Open(strSQL, mconPT, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            ' A static cursor gives a real RecordCount, so the progress total is the number of
            ' manholes selected.
            mExchangeItemTotal = mrsPTMHInspections.RecordCount

            If Not mbolAbort Then

                ' The log path is always reset to the fixed temp-folder file, replacing any
                ' earlier value.
                mstrExportLogFilePath = My.Computer.FileSystem.SpecialDirectories.Temp & "\MACP Export.log"

                'Check to see if the log is already bining written to...
                If mExportLog Is Nothing Then
                    ' mbolAppendToLogs decides whether earlier runs stay in the log or are
                    ' overwritten.
                    mExportLog = New StreamWriter(mstrExportLogFilePath, mbolAppendToLogs)
                    bCreatingLogFile = True
                End If


                'write the log file header
                strLogHead = "***Begin MACP Export Process " & Now & " [v" & My.Application.Info.Version.ToString & "]" & vbCrLf
                strLogHead &= "      Souce:   LorriLia Data File [" & mstrPTFilePath & "]" & vbCrLf
                strLogHead &= "Destination: NASSCO Exchange File [" & mstrMACPFilePath & "]"

                mExportLog.WriteLine(strLogHead)

                If MACPFileConnect(False) Then

                    'Open recordset for Inspections and write the log file header
                    strSQL = "SELECT * FROM MH_Inspections"
                    ' A keyset cursor with pessimistic locking allows rows to be edited through
                    ' this recordset.
                    mrsMACPInspections.Open(strSQL, mconMACP, ADOR.CursorTypeEnum.adOpenKeyset, ADOR.LockTypeEnum.adLockPessimistic)

                    ExportMHInspections()
                End If

                'update the log file with abort/success information 
                If mbolAbort Then
                    mExportLog.WriteLine("***  Export Process Aborted " & Now & vbCrLf)
                Else
                    mExportLog.WriteLine("***  End Export Process " & Now & vbCrLf)
                End If

                'close the log file if the current process is the one that opened it to begin with
                If bCreatingLogFile Then
                    mExportLog.Close()
                    mExportLog = Nothing
                End If

            End If

        End If

        mrsPTMHInspections.Close()
        ' Closing only open recordsets avoids error 3704.
        If mrsMACPInspections.State = ADOR.ObjectStateEnum.adStateOpen Then mrsMACPInspections.Close()
        If mrsPTMHInspections.State = ADOR.ObjectStateEnum.adStateOpen And Not mbolInvalidHeader Then mrsPTMHInspections.Close()

        mrsPTMHInspections = Nothing
        mrsMACPInspections = Nothing

        'dispose of the database objects
        CloseConnections()
        Exit Sub

errProcExit:
        Select Case Err.Number
            ' Error 94 is Invalid use of Null. The run continues past it.
            Case Is = 94
                Resume Next
            Case Is = 5
                ' Erl gives 0 unless the failing statement carries a line number.
                MsgBox(Err.Description & vbCrLf & "in procedure MACPExport at line " & Erl)
                mbSuccess = False

            Case Is = 70
                'user has tried to export to a location that is not writeable
                MsgBox("Invalid Destination.  Specify a writeable target filename and try again.", MsgBoxStyle.Critical)
                ' Marking the run as aborted makes the completion event report the failed
                ' destination as an abort.
                mbolAbort = True
            Case Is = &H80040E3E
                Resume Next
            Case Is = &H80004005
                'Not a valid LorriLia file
                MsgBox(mstrPTFilePath & " is not a valid LorriLia data file.", MsgBoxStyle.Critical, "Exchange Failed")
                mbolAbort = True
                mbSuccess = False
            Case Is = &H80040E37
                MsgBox(Err.Description & vbCrLf & "in procedure MACPExport at line " & Erl, MsgBoxStyle.Critical, "Exchange Failed")
                mbolAbort = True
                mbSuccess = False
            Case Is = 3704
                'Runtime error 3704 is Operation on Closed Database
                Resume Next
            Case Is = 3219
                MsgBox(Err.Description & vbCrLf & "in procedure MACPExport at line " & Erl)
            ' Error 91 is an object variable not set. The run continues past it.
            Case Is = 91
                Resume Next
            Case Is = 57
                strError = "The MACP Export log file is being used by another process." & vbCrLf & "Ensure the log file is closed and try again."
                ' Retry re-runs the statement that raised error 57, usually opening the log file
                ' once the other process lets it go. Cancel falls through to the cleanup below.
                If MessageBox.Show(strError, "Access Denied", MessageBoxButtons.RetryCancel) = DialogResult.Retry Then Resume
            Case Else
                MsgBox(Err.Description & vbCrLf & "in procedure MACPExport at line " & Erl)
                mbSuccess = False
        End Select

        ' From here on each failed close is ignored, so cleanup runs to the end even if a
        ' connection or recordset is already gone.
        On Error Resume Next


        'Dispose of the Recordset objects
        If mrsPTMHInspections IsNot Nothing Then
            If mrsPTMHInspections.State = ADOR.ObjectStateEnum.adStateOpen Then mrsPTMHInspections.Close()
            mrsPTMHInspections = Nothing
        End If

        If mrsMACPInspections IsNot Nothing Then
            If mrsMACPInspections.State = ADOR.ObjectStateEnum.adStateOpen Then mrsMACPInspections.Close()
            mrsMACPInspections = Nothing
        End If

        If mconPT IsNot Nothing Then
            If mconPT.State = ADODB.ObjectStateEnum.adStateOpen Then mconPT.Close()
            mconPT = Nothing
        End If

        If mconMACP IsNot Nothing Then
            If mconMACP.State = ADODB.ObjectStateEnum.adStateOpen Then mconMACP.Close()
            mconMACP = Nothing
        End If

        'close the log file if the current process is the one that opened it to begin with
        If bCreatingLogFile Then
            mExportLog.Close()
            mExportLog = Nothing
        End If

    End Sub

    Private Sub mBGWExport_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles mBGWExport.ProgressChanged
        ' This forwards the worker's percentage to callers through this class's own event.
        RaiseEvent ExchangeProgressChanged(e.ProgressPercentage)
    End Sub

    Private Sub mBGWExport_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mBGWExport.RunWorkerCompleted
        ' The completion event reports whichever file path matches mbMACPFile, along with the
        ' abort flag.
        If mbMACPFile Then
            RaiseEvent InspectionsExchanged(mstrMACPFilePath, mbolAbort)
        Else
            RaiseEvent InspectionsExchanged(mstrPLACPFilePath, mbolAbort)
        End If
    End Sub

#End Region

#Region "Stubbed routines that may or not come back"
    Private Sub mBGWImport_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mBGWImport.DoWork

    End Sub

#End Region

#Region "Asynchronous Readback and Progress Reporting"

    ''' <summary>
    ''' Passed to DoDBExchange to override behavior when dealing with duplicate INs
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum DuplicateBehaviorConstants
        dupeSkip
        dupeOverwrite
        dupeImport
        dupeAsk
    End Enum

    Public Enum MediaHandlingConstants
        mediaLeave
        mediaMove
        mediaCopy
    End Enum

    Public Enum InspectionTypes
        'Determines the type of inspection records to export
        itUndefined = 0     'Default value, no inspections will be exported
        itManhole = 1       'manhole inspections
        itMainline = 2      'mainline inspections
        itLateral = 4       'lateral inspections
    End Enum

#End Region

#Region "Helper Classes"

    Private Enum RegReturnType
        rrBoolean = 3
        rrString = 18
        rrNumeric = 0
    End Enum


#End Region 'Structures and Enums

#Region "Events"

#End Region 'Events

End Class

End Namespace
