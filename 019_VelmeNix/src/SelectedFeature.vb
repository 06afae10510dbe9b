' Pairs an ArcGIS feature with the name of the layer it came from, so a collection of selections
' keeps track of each feature's source layer; both values are set by the constructor and can be
' changed later.
Imports System.Windows.Forms

Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Geodatabase

Friend Class SelectedFeature

    Private _Feature As IFeature = Nothing
    ''' <summary>
    ''' Starts as "" so LayerName reads as an empty string rather than Nothing until it is assigned.
    ''' </summary>
    Private _LayerName As String = ""

    Public Property Feature() As ESRI.ArcGIS.Geodatabase.IFeature
        Get
            Return _Feature
        End Get
        Set(ByVal value As ESRI.ArcGIS.Geodatabase.IFeature)
            _Feature = value
        End Set
    End Property

    Public Property LayerName() As String
        Get
            Return _LayerName
        End Get
        Set(ByVal value As String)
            _LayerName = value
        End Set
    End Property

    Public Sub New(ByVal Feature As IFeature, ByVal LayerName As String)

        MyBase.new()

        Me.Feature = Feature
        Me.LayerName = LayerName

    End Sub

End Class
