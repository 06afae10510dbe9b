''' <summary>
''' One customer's remembered GIS choices and field mappings, kept XML-serialised in
''' My.Settings.CustomerSettings. The lists start empty so that FieldMapping can add to them.
''' </summary>
Public Class CustomerSettings
    Public Property CustomerName As String = ""
    Public Property DBPath As String = ""
    Public Property DefaultGISMap As String = ""
    Public Property DefaultGISLayer As String = ""
    Public Property DefaultGISField As String = ""
    Public Property DefaultGISExactMatch As Boolean = False
    Public Property DefaultZoomLevel As Single = 0
    Public Property LastSearch As String = ""
    Public Property Mappings As List(Of Mapping) = New List(Of Mapping)
    Public Property DefaultGISFeatureHeadings As List(Of GISFeatureHeading) = New List(Of GISFeatureHeading)
End Class

''' <summary>The field links of one map (MapName: the map file's name without extension).</summary>
Public Class Mapping
    Public Property MapName As String = ""
    Public Property Fields As List(Of Pair) = New List(Of Pair)
End Class

''' <summary>A link: MapValue "Layer.Field" of the map, CustomerValue "Table.Column" of the customer's file.</summary>
Public Class Pair
    Public Property MapValue As String = ""
    Public Property CustomerValue As String = ""
End Class

''' <summary>The field whose value names a selected feature of the layer in the segment tree.</summary>
Public Class GISFeatureHeading
    Public Property LayerName As String = ""
    Public Property FieldName As String = ""
End Class
