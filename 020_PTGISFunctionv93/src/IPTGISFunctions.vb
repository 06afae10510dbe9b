' Declares a COM-visible interface with a fixed GUID, so COM clients can bind to these
' map-document functions.
Imports System.Runtime.InteropServices

<ComVisible(True)> _
<Guid("12BD9922-A050-4dc2-A18E-8BF5EF27A961")> _
Public Interface IPTGISFunctions

    Function VersionOK() As Boolean

    Function GISLayers(ByVal MapPath As String) As String()
    
    Function CheckInstance(ByVal MapPath As String) As Boolean

    Function StartArcMap(ByVal MapPath As String) As Boolean

    ''' <summary>
    ''' The implementation treats a ZoomLevel of zero or less as a map scale of 1000.
    ''' </summary>
    Function LocateFeatures(ByVal MapPath As String, ByVal LayerNames As String, ByVal WhereClause As String, ByVal ZoomLevel As Single) As Boolean

End Interface
