' Declares a COM-visible contract, pinned to a fixed GUID so COM clients keep binding to it, for
' checking a map document's layers and ArcMap instance and locating features by layer names, a
' where clause and a zoom level.
Imports System
Imports System.Runtime.InteropServices
Imports System.Drawing.Graphics
Imports OleDb

<Guid("12BD9922-A050-4dc2-A18E-8BF5EF27A961")> _
<ComVisible(True)> _
Public Interface IPTGISFunctions

    Function VersionOK() As Boolean

    Function GISLayers(ByVal MapPath As String) As String()

    Function CheckInstance(ByVal MapPath As String) As Boolean

    Function StartArcMap(ByVal MapPath As String) As Boolean

    Function LocateFeatures(ByVal MapPath As String, ByVal LayerNames As String, ByVal WhereClause As String, ByVal ZoomLevel As Single) As Boolean

End Interface
