Imports System.Runtime.InteropServices

''' <summary>
''' Event delegate raised when a detection error occurs.
''' </summary>
''' <param name="Error"></param>
''' <remarks></remarks>
Public Delegate Sub DetectionErrorDelegate(ByVal [Error] As ILocationChanged.ErrorType, ByVal Overlay As IGOB.OverlayTypes, _
                                           ByVal CommPort As String, ByVal OtherInfo As String)
