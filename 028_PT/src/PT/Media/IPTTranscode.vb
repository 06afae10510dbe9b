' Defines the COM-visible contract for a transcode job, which can be started, completed, cancelled
' and disposed. The Complete event reports the outcome through its Success flag.
Imports System.Runtime.InteropServices
Imports System.Security

Namespace PT.Media
    <ComVisible(True), Guid("385E0C6C-7F17-427C-92AE-863299E2F91B")>
    Public Interface IPTTranscode
        Event Complete As CompleteDelegate
        Function StartTranscode() As Boolean
        Function CompleteTranscode() As Boolean
        Function CancelTranscode() As Boolean
        Sub Dispose()
        Delegate Sub CompleteDelegate(ByVal Success As Boolean)
        Enum TranscodingState
            Idle
            Transcoding
        End Enum

    End Interface


End Namespace
