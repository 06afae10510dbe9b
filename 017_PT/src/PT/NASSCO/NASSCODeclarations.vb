Imports System.Runtime.InteropServices

Namespace PT
    ''' <summary>
    ''' NASSCO certifications held, as flags (the /config NASSCOCertifications= value; 7 = all three).
    ''' </summary>
    <Flags()>
    Public Enum eNASSCOCertifications
        PACP = 1
        MACP = 2
        LACP = 4
    End Enum
End Namespace

Namespace PT.NASSCO

    ''' <summary>
    ''' The saved grading scope (My.Settings.GradeScope); the same values as SystemScope.
    ''' </summary>
    Public Enum GradeScopeConstants
        gsPT = 1
        gsNASSCO = 2
        gsBoth = 3
    End Enum

    ''' <summary>
    ''' The inspection type stored with each data problem; the values of InspectionTypes.
    ''' </summary>
    Public Enum MHLatMain
        MH = 1
        Main = 2
        Lateral = 4
    End Enum

    Public Delegate Sub InspectionExportedDelegate(ByVal inspectionName As String)
    Public Delegate Sub InspectionImportedDelegate(ByVal inspectionName As String)
    Public Delegate Sub InspectionGradedDelegate()
    Public Delegate Sub InspectionsExchangedDelegate(ByVal dbPath As String, ByVal bAborted As Boolean)
    Public Delegate Sub ExchangeProgressChangedDelegate(ByVal percentage As Integer)

    ''' <summary>
    ''' The events NASSCOExchange raises to a COM client.
    ''' </summary>
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface INASSCOExchangeEvents
        Sub InspectionExported(ByVal inspectionName As String)
        Sub InspectionImported(ByVal inspectionName As String)
        Sub InspectionGraded()
        Sub InspectionsExchanged(ByVal dbPath As String, ByVal bAborted As Boolean)
        Sub ExchangeProgressChanged(ByVal percentage As Integer)
    End Interface

    ''' <summary>
    ''' The events NASSCOValidate raises to a COM client.
    ''' </summary>
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface INASSCOValidateEvents
        Sub ProgressChangedProc(ByVal percentage As Integer)
        Sub ProgressChangedStruct(ByVal percentage As Integer)
        Sub FileValidated(ByVal dataFile As String, ByVal aborted As Boolean)
        Sub InvalidInspectionDetected(ByVal inspectionType As Integer, ByVal InspectionID As Long)
        Sub InvalidSourceDetected()
        Sub NonCompliantSourceDetected()
        Sub InspectionAnalyzed(ByVal SegmentID As String)
    End Interface

    ''' <summary>
    ''' Waits for the end of a headless pipe export (/placpexport).
    ''' </summary>
    Public Class CloseHandler
        Public mblnProcessed As Boolean

        Public Sub HandleProcessComplete(ByVal dbPath As String, ByVal bAborted As Boolean)
            mblnProcessed = True
        End Sub
    End Class

    ''' <summary>
    ''' Waits for the end of a headless manhole export (/macpexport).
    ''' </summary>
    Public Class ManholeCloseHandler
        Public mblnProcessed As Boolean

        Public Sub HandleProcessComplete(ByVal dbPath As String, ByVal bAborted As Boolean)
            mblnProcessed = True
        End Sub
    End Class

End Namespace
