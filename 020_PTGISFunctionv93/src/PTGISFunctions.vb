Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geodatabase
Imports System.Threading
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' ComClass exposes this class to COM under the three GUIDs below. Callers bind to these values, so
''' changing any of them breaks existing clients.
''' </summary>
<ComClass(PTGISFunctions.ClassId, PTGISFunctions.InterfaceId, PTGISFunctions.EventsId)> _
Public Class PTGISFunctions
    Implements IPTGISFunctions

#Region "COM GUIDs"
    Public Const ClassId As String = "b8bbf6f0-9ca1-485c-b320-55bd9dc74747"
    Public Const InterfaceId As String = "09c0367c-55d2-419f-b88d-cad9c8125350"
    Public Const EventsId As String = "3d799641-c9ae-4ad0-b864-8b1ff3533b72"
#End Region

    ''' <summary>
    ''' When True, CheckInstance stores the matching document in mobjMapDocument. When False, it
    ''' only checks for the document and brings its window forward.
    ''' </summary>
    Private mbolGetDocument As Boolean = False
    Private mobjMapDocument As IMxDocument = Nothing

    'Check your license status and set AO init to match licensing
    Public Sub New()
        Try
            ' Tries Basic, then Standard, then Advanced, and initializes the first one that is
            ' available. If none is available, or anything throws, no license is initialized and
            ' construction still succeeds.
            Dim AOLic As IAoInitialize = New AoInitializeClass
            If AOLic.IsProductCodeAvailable(esriLicenseProductCode.esriLicenseProductCodeBasic) = esriLicenseStatus.esriLicenseAvailable Then
                AOLic.Initialize(esriLicenseProductCode.esriLicenseProductCodeBasic)
            ElseIf AOLic.IsProductCodeAvailable(esriLicenseProductCode.esriLicenseProductCodeStandard) = esriLicenseStatus.esriLicenseAvailable Then
                AOLic.Initialize(esriLicenseProductCode.esriLicenseProductCodeStandard)
            ElseIf AOLic.IsProductCodeAvailable(esriLicenseProductCode.esriLicenseProductCodeAdvanced) = esriLicenseStatus.esriLicenseAvailable Then
                AOLic.Initialize(esriLicenseProductCode.esriLicenseProductCodeAdvanced)
            End If
        Catch ex As Exception

        End Try
    End Sub

    'Take the absolute path to a map document and a semi-colon delimited list of layers and applies a filter to them.  
    'The filter is a standard ArcGIS filter statement and should return a single polygon.  Polygon features can have holes.
    'The feature is highlighted by using the screen display of ArcMap. 
    'Highlighting will continue until another feature is selected or the screen is refreshed.
    'The Zoom Level should be an integer and greater or equal to 1000 and less than or equal to 100,000. If Zoom Level is missing, it defaults to 1000.
    Public Function LocateFeatures(ByVal MapPath As String, ByVal LayerNames As String, ByVal WhereClause As String, ByVal ZoomLevel As Single) As Boolean Implements IPTGISFunctions.LocateFeatures
        Dim objEnumSelFeature As IEnumIDs
        Dim objFeature As IFeature
        Dim objEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
        Dim objQFilter As IQueryFilter
        Dim objAV As IActiveView = Nothing
        Dim i As Integer
        Dim bolFoundFeature As Boolean = False
        Dim objFeatureSelection As IFeatureSelection
        Dim enumLayer As IEnumLayer = Nothing
        Dim currentLayer As ILayer = Nothing
        Dim pUID As UID = Nothing
        Dim strLayerToSearch As String
        Dim pFLayer As IFeatureLayer
        Dim area As IArea

        Try
            If String.IsNullOrEmpty(MapPath) Then Return False
            If Not System.IO.File.Exists(MapPath) Then Return False
            If String.IsNullOrEmpty(LayerNames) Then Return False
            If String.IsNullOrEmpty(WhereClause) Then Return False
            ' Only zero or negative values are replaced. Any positive value goes to MapScale as it
            ' is.
            If ZoomLevel <= 0 Then ZoomLevel = 1000

            'get an instance of ArcMap with this file loaded
            Me.mbolGetDocument = True
            ' StartArcMap polls CheckInstance while the flag is True, so the document may already
            ' be stored. The second CheckInstance call makes sure of it.
            If Not Me.CheckInstance(MapPath) Then
                If Not Me.StartArcMap(MapPath) Then Return False
                Me.CheckInstance(MapPath)
            End If
            ' The flag is cleared before any layer work, so later CheckInstance calls from outside
            ' cannot overwrite the stored document.
            Me.mbolGetDocument = False
            If Me.mobjMapDocument Is Nothing Then Return False
            If Me.mobjMapDocument.FocusMap.LayerCount <= 0 Then Return False

            'Set up the expression and get active view of map
            objAV = Me.mobjMapDocument.FocusMap
            Me.mobjMapDocument.FocusMap.ClearSelection() 'a layer's SelectionSet below must hold only this call's features
            objAV.ScreenDisplay.DisplayTransformation.ToMapPoint(0, 0).Envelope.Expand(mobjMapDocument.SearchTolerance, mobjMapDocument.SearchTolerance, False)

            'loop through each layer name
            pUID = New UID
            pUID.Value = "{" & GetType(IFeatureLayer).GUID.ToString & "}"
            ' The True argument makes the search recursive, so feature layers inside group layers
            ' are included.
            enumLayer = Me.mobjMapDocument.FocusMap.Layers(pUID, True) 'Returns the layers that implement the supplied CLSID.
            ' Names are split on ';' and compared case-insensitively. If several selectable layers
            ' share a name, each one is processed, and the last one with a selection sets the
            ' final view.
            For Each strLayerToSearch In LayerNames.Split(";"c)

                'Look at each layer
                enumLayer.Reset()
                currentLayer = enumLayer.Next()
                While Not currentLayer Is Nothing
                    If TypeOf currentLayer Is IFeatureLayer Then
                        pFLayer = currentLayer
                        'Look for the selectable layer with the requested name
                        If pFLayer.Selectable = True And strLayerToSearch.ToUpper = pFLayer.Name.ToUpper Then
                            objQFilter = New QueryFilter
                            objQFilter.WhereClause = WhereClause
                            objAV.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
                            objFeatureSelection = pFLayer

                            ' If SelectFeatures throws, for example because the layer rejects the
                            ' where clause, the error is ignored and the loop finds the
                            ' SelectionSet empty (the map's selection was cleared above).
                            Try
                                objFeatureSelection.SelectFeatures(objQFilter, ESRI.ArcGIS.Carto.esriSelectionResultEnum.esriSelectionResultNew, False)
                            Catch ex As Exception
                            End Try

                            'Return the IDs of the selected features for this layer
                            objEnumSelFeature = objFeatureSelection.SelectionSet.IDs
                            objEnumSelFeature.Reset()

                            'Get the envelope around the selected feature
                            objEnvelope = objAV.Extent
                            ' Builds the union of the feature envelopes. For example,
                            ' (0,0)-(10,10) and (5,-2)-(20,8) give (0,-2)-(20,10).
                            For i = 0 To objFeatureSelection.SelectionSet.Count - 1
                                If objFeatureSelection.SelectionSet.Count > 0 Then bolFoundFeature = True
                                objQFilter.WhereClause = pFLayer.FeatureClass.OIDFieldName & " = " & objEnumSelFeature.Next
                                objFeature = pFLayer.FeatureClass.Search(objQFilter, False).NextFeature
                                If i = 0 Then
                                    objEnvelope = objFeature.Shape.Envelope
                                Else
                                    If objFeature.Shape.Envelope.XMax > objEnvelope.XMax Then objEnvelope.XMax = objFeature.Shape.Envelope.XMax
                                    If objFeature.Shape.Envelope.YMax > objEnvelope.YMax Then objEnvelope.YMax = objFeature.Shape.Envelope.YMax
                                    If objFeature.Shape.Envelope.XMin < objEnvelope.XMin Then objEnvelope.XMin = objFeature.Shape.Envelope.XMin
                                    If objFeature.Shape.Envelope.YMin < objEnvelope.YMin Then objEnvelope.YMin = objFeature.Shape.Envelope.YMin
                                End If
                            Next

                            If objFeatureSelection.SelectionSet.Count > 0 Then
                                ' For more than one feature, the envelope grows by 10% around its
                                ' center. A 20 x 12 envelope becomes 22 x 13.2.
                                If objFeatureSelection.SelectionSet.Count > 1 Then objEnvelope.Expand(1.1, 1.1, True)

                                'Set the map extent to the selected feature.
                                area = objEnvelope
                                objEnvelope.CenterAt(area.Centroid)
                                objAV.Extent = objEnvelope
                                ' The scale is set after the extent, so the extent fixes only the
                                ' center and ZoomLevel decides the final scale.
                                mobjMapDocument.FocusMap.MapScale = ZoomLevel
                            End If

                            objAV.Refresh()
                        End If
                    End If
                    currentLayer = enumLayer.Next
                End While
            Next

            ' This message shows only when no layer returned a feature. MessageBox is modal, so
            ' the COM call does not return until the user closes it.
            If Not bolFoundFeature Then
                MessageBox.Show("A GIS feature where " & WhereClause & " could not be found on the selected layers of this map document.", "No Matching Feature", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show("Error in LocateFeauresv9:" & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' The document reference is cleared on every exit, so each call finds the running
            ' instance again.
            pUID = Nothing
            enumLayer = Nothing
            mbolGetDocument = False
            mobjMapDocument = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True for the first running ArcMap whose Templates list contains MapPath. The
    ''' comparison is case-insensitive but otherwise exact, so the same file written with a
    ''' different path does not match.
    ''' </summary>
    Public Function CheckInstance(ByVal MapPath As String) As Boolean Implements IPTGISFunctions.CheckInstance
        Dim appROT As IAppROT = Nothing
        Dim intApp As Integer, intDoc As Integer
        Dim objState As esriWindowState
        Dim objWinPos As IWindowPosition
        Try
            Try
                appROT = New AppROTClass
            Catch ex As Exception
                Return False
            End Try
            If appROT Is Nothing Then Return False
            If appROT.Count <= 0 Then Return False
            If String.IsNullOrEmpty(MapPath) Then Return False
            If Not System.IO.File.Exists(MapPath) Then Return False

            For intApp = 0 To appROT.Count - 1
                If TypeOf appROT.Item(intApp) Is IMxApplication Then
                    ' appROT lists running applications. Only entries that are IMxApplication are
                    ' searched.
                    For intDoc = 0 To appROT(intApp).Templates.Count - 1
                        If appROT(intApp).Templates(intDoc).ToUpper = MapPath.ToUpper Then
                            objWinPos = CType(appROT(intApp), IWindowPosition)
                            objState = objWinPos.State
                            objWinPos.State = esriWindowState.esriWSMinimize 'Restore is not reliable
                            If objState = esriWindowState.esriWSMaximize Then
                                objWinPos.State = esriWindowState.esriWSMaximize
                            Else
                                objWinPos.State = esriWindowState.esriWSNormal
                            End If
                            objWinPos = Nothing

                            If Me.mbolGetDocument Then Me.mobjMapDocument = CType(appROT(intApp).Document, IMxDocument)
                            Return True
                        End If
                    Next
                End If
            Next
            Return False
        Catch ex As Exception
            MessageBox.Show("Error in CheckInstancev9:" & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Public Function StartArcMap(ByVal MapPath As String) As Boolean Implements IPTGISFunctions.StartArcMap
        Dim mxDocument As IDocument = Nothing
        Try
            If String.IsNullOrEmpty(MapPath) Then Return False
            If Not System.IO.File.Exists(MapPath) Then Return False

            Try
                mxDocument = New MxDocument
            Catch ex As Exception
                Return False
            End Try
            mxDocument.Parent.Visible = True
            ' New MxDocument starts a new ArcMap process, and Parent is that application.
            mxDocument.Parent.OpenDocument(MapPath)
            Dim swWait As Stopwatch = Stopwatch.StartNew
            Try
                ' Polls every 10 ms. CheckInstance catches its own exceptions and returns False,
                ' so the loop ends once the instance lists MapPath, or with False after two
                ' minutes (MapPath written otherwise than ArcMap lists it, or not opened).
                Do Until CheckInstance(MapPath)  'Wait until ESRI finishes opening the document
                    If swWait.Elapsed.TotalMinutes >= 2 Then Return False
                    Thread.Sleep(10)
                Loop
            Catch ex As Exception
                MessageBox.Show("Error:(" & mxDocument.Title & "):" & ex.ToString)
            End Try
            ' True is returned even if the wait loop reported an error.
            Return True
        Catch ex As Exception
            MessageBox.Show("Error in StartArcMapv9:" & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            mxDocument = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Opens the file with MapDocument, without showing ArcMap, and returns the names of feature
    ''' layers that are both selectable and visible, including those inside group layers. Duplicate
    ''' names are kept. Any failure gives an empty array, never Nothing.
    ''' </summary>
    Public Function GISLayers(ByVal MapPath As String) As String() Implements IPTGISFunctions.GISLayers
        Dim objMapDoc As IMapDocument = Nothing
        Dim objEnumLyr As IEnumLayer = Nothing
        Dim objLayer As ILayer = Nothing
        Dim objUID As UID = Nothing
        Dim objFeatureLayer As IFeatureLayer
        Dim lstNames As List(Of String) = Nothing

        Try
            lstNames = New List(Of String)
            If String.IsNullOrEmpty(MapPath) Then Return New String() {}
            If Not System.IO.File.Exists(MapPath) Then Return New String() {}

            Try
                objMapDoc = New MapDocument
            Catch ex As Exception
                Return New String() {}
            End Try
            objMapDoc.Open(MapPath, "")
            If objMapDoc.ActiveView.FocusMap.LayerCount <= 0 Then Return New String() {}

            'Loop through the layers
            objUID = New UID
            objUID.Value = "{" & GetType(IFeatureLayer).GUID.ToString & "}"
            objEnumLyr = objMapDoc.ActiveView.FocusMap.Layers(objUID, True)  'Returns the layers that implement the supplied CLSID.
            objEnumLyr.Reset()
            objLayer = objEnumLyr.Next()
            Do While objLayer IsNot Nothing
                If TypeOf objLayer Is IFeatureLayer Then
                    objFeatureLayer = objLayer
                    If objFeatureLayer.Selectable And objFeatureLayer.Visible Then
                        lstNames.Add(objFeatureLayer.Name)
                    End If
                End If
                objLayer = objEnumLyr.Next
            Loop
            Return lstNames.ToArray
        Catch ex As Exception
            MessageBox.Show("Error in GISLayersv9:" & vbCrLf & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return New String() {}
        Finally
            objLayer = Nothing
            objEnumLyr = Nothing
            objUID = Nothing
            ' Close releases the document opened above. This happens on every exit path, including
            ' the early returns.
            If objMapDoc IsNot Nothing Then objMapDoc.Close()
            objMapDoc = Nothing
        End Try
    End Function

    Public Function VersionOK() As Boolean Implements IPTGISFunctions.VersionOK
        ' If AppROTClass cannot be created, this throws to the caller instead of returning.
        Dim appROT As IAppROT = New AppROTClass
        Return True
    End Function

End Class
