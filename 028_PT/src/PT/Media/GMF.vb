Namespace PT.Media
''' <summary>
''' Bare file name with no directory.
''' </summary>
Friend Module GMF
    'Used to bridge GMF with Ds.Net
    'http://gmfbridge.free.fr/port.htm
    Friend Const GMFBridgeFilename As String = "GMFBridge.dll"
End Module
End Namespace
