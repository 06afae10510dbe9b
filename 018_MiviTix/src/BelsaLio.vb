' Wraps a ScanExplorer cInterface object in a COM-visible class so that callers can send it
' WinCan-style text commands and read its parameters. Typed enums are turned into the protocol's
' keywords by indexing parallel string arrays. Each public helper builds a semicolon-separated
' parameter string and funnels it through SendCommand, which is the only path to the scanner's
' MsgFromWinCan. Loading a project also caches its start and end distances from the project file.
' Messages coming back from the scanner are re-raised as the Response event, and Dispose sends
' Close before releasing the scanner.
Imports System.Windows.Forms
Imports TORLATIX.ScanExplorer
<ComClass(BelsaLio.ClassIDGuid, BelsaLio.InterfaceIDGuid, BelsaLio.EventIDGuid)>
Public Class BelsaLio
    Implements IDisposable

#Region "COM GUIDs"
    Public Const ClassIDGuid As String = "33E2911F-6ED7-4CC7-AAB9-2D85FE2A5D36"
    Public Const InterfaceIDGuid As String = "0B92606C-362D-42E3-A913-1DDEE6A0C496"
    Public Const EventIDGuid As String = "9E32AAC4-853E-41F2-A3FB-7EA0FF280AC5"
#End Region

    Public Enum Commands
        Init 'Params = Path;{OEM_ClientName};{OEM_ClientCode}
        Load 'Params = Path Of Project
        Close
        SetPosition 'Params = Distance_Meters;ClockPosition
        CreateGraphic 'Params:See MsgFromWinCan documentation
    End Enum
    ''' <summary>
    ''' Indexed by the Commands value, so its order must match the enum one for one; a reordered or
    ''' inserted member would send the wrong keyword.
    ''' </summary>
    Private mCommandStrings As String() = {"INIT", "LOADPROJECT", "CLOSE", "SETPOSITION", "CREATEGRAPHIC"}

    Public Enum Params
        NextGraphicID
        Version
        Distance_M
        Clock
        Photo1
        Photo2
        Photo_SideScan
        Photo_FrontView
        Photo_3DView
        Photo_PanoView
        SnapShot
        GAUGE
        pnLeftVideoJPG
        pnRightVideoJPG
        pnStereoVideoJPG
        pnFrontViewVideoJPG
        pnPanoramaVideoJPG
        pnSideScanVideoJPG
    End Enum
    ''' <summary>
    ''' Parallel to the Params enum by position, as with the command strings; note that Clock maps
    ''' to "CLOCKH" and Distance_M to "DISTANCEM".
    ''' </summary>
    Private mParamStrings As String() = {"NEXTGRAPHICID", "VERSION", "DISTANCEM", "CLOCKH", "PHOTO1", "PHOTO2", "PHOTO_SIDESCAN", "PHOTO_FRONTVIEW", "PHOTO_3DVIEW", "PHOTO_PANOVIEW", "SNAPSHOT", "GAUGE", "PNLEFTVIDEOJPG", "PNRIGHTVIDEOJPG", "PNSTEREOVIDEOJPG", "PNFRONTVIEWVIDEOJPG", "PNPANORAMAVIDEOJPG", "PNSIDESCANVIDEOJPG"}

    Public Enum GraphicTypes
        Point       '0=Point
        Polyline    '1=Polyline
        Polygon     '2=Polygon
        Rectangle   '3=Rectangle
        Ellipse     '4=Ellipse
        WaterLevel  '5=Water Level
        Measure2D   '6=Measure2D
        Measure3D   '7=Measure3D
    End Enum
    ''' <summary>
    ''' Lower-case keywords sent in CreateGraphic's second field, indexed by GraphicTypes, so the
    ''' order must follow the enum.
    ''' </summary>
    Private mGraphicTypes As String() = {"point", "polyline", "polygon", "rectangle", "ellipse", "waterlevel", "measure2d", "measure3d"}

    Public Enum DashStyles
        Solid
        Dot
        Dash
        DashDot
        DashDotDot
    End Enum
    Private mDashStyles As String() = {"solid", "dot", "dash", "dashdot", "dashdotdot"}

    ''' <summary>
    ''' Starts at 1, unlike the other enums, and is never used as an array index; CreateGraphic
    ''' sends its integer value directly at the end of the FLAGS field.
    ''' </summary>
    Public Enum FrameSizes
        Top4x3 = 1
        Bottom4x3 = 2
        Top3x2 = 3
        Bottom3x2 = 4
        Top5x4 = 5
        Bottom5x4 = 6
    End Enum

    Public Enum DrawingModes
        SideScan
        CrossSection
    End Enum
    ''' <summary>
    ''' Indexed by DrawingModes; CrossSection is sent as the shortened keyword "crosssect".
    ''' </summary>
    Private mDrawingModes As String() = {"sidescan", "crosssect"}

    Public Enum Clock
        One = 1
        Two = 2
        Three = 3
        Four = 4
        Five = 5
        Six = 6
        Seven = 7
        Eight = 8
        Nine = 9
        Ten = 10
        Eleven = 11
        Twelve = 12
    End Enum

    Public Delegate Sub ResponseEventHandler(ByVal Message As String, ByVal Params As String)
    Public Event Response As ResponseEventHandler

    ''' <summary>
    ''' Created in the constructor and set to Nothing only by Dispose, so any call made after
    ''' disposal has no scanner to reach.
    ''' </summary>
    Private WithEvents mcdScanner As cInterface = Nothing
    ''' <summary>
    ''' Filled only by a successful LoadProject, in meters, and left at their previous values when
    ''' the project file lacks a key.
    ''' </summary>
    Private msngCurrentStartDistanceM As Single = 0
    Private msngCurrentEndDistanceM As Single = 0

    Public ReadOnly Property CurrentStartDistance_M As Single
        Get
            Return msngCurrentStartDistanceM
        End Get
    End Property

    Public ReadOnly Property CurrentEndDistance_M As Single
        Get
            Return msngCurrentEndDistanceM
        End Get
    End Property

    Public Sub New()
        mcdScanner = New cInterface()
    End Sub

    Public Class Point
        Public Distance_mm As Single = 0
        ''' <summary>
        ''' A new Point defaults to the twelve o'clock position, with zero distance and radius.
        ''' </summary>
        Public ClockPosition As Single = 12
        Public Radius_mm As Single = 0

        ''' <summary>
        ''' Shadows rather than overrides, so this format applies only when the call is made through
        ''' a Point-typed reference, as in CreateGraphic's loop. For example, (1000, 3, 50) gives
        ''' "1000;3;50".
        ''' </summary>
        Public Shadows Function ToString() As String
            Return Distance_mm & ";" & ClockPosition & ";" & Radius_mm
        End Function

        Public Sub New()
        End Sub

        Public Sub New(ByVal Distance As Single, ByVal Clock As Single, ByVal Radius As Single)
            Distance_mm = Distance
            ClockPosition = Clock
            Radius_mm = Radius
        End Sub
    End Class
    Public Function SendCommand(ByVal Command As Commands, ByVal Params As String) As Boolean
        ' Load is the only command with extra work: after the scanner accepts it, Params is read
        ' again as a file path to pick up the distance keys.
        If Command = Commands.Load Then
            Dim mblnSuccess As Boolean = False
            Try
                mblnSuccess = mcdScanner.MsgFromWinCan(mCommandStrings(Command), Params)

                ' Load current distances from file
                If mblnSuccess Then
                    Dim mblnLoadedStart As Boolean = False
                    Dim mblnLoadedEnd As Boolean = False
                    ' Keys are matched case-insensitively and are in millimeters; Val reads the
                    ' leading number, so "DISTANCE_START=12500" gives 12.5 m and non-numeric text
                    ' gives 0.
                    For Each txtLine As String In System.IO.File.ReadAllLines(Params)
                        Select Case True
                            Case txtLine.ToUpper.StartsWith("DISTANCE_START=")
                                msngCurrentStartDistanceM = Val(txtLine.Substring("DISTANCE_START=".Length)) / 1000
                                mblnLoadedStart = True
                            Case txtLine.ToUpper.StartsWith("DISTANCE_END=")
                                msngCurrentEndDistanceM = Val(txtLine.Substring("DISTANCE_END=".Length)) / 1000
                                mblnLoadedEnd = True
                        End Select
                        ' Stops once both keys have been found; if one is missing, the whole file
                        ' is scanned.
                        If mblnLoadedStart And mblnLoadedEnd Then Exit For
                    Next
                End If
            Catch ex As Exception

            End Try
            Return mblnSuccess
        Else
            Return mcdScanner.MsgFromWinCan(mCommandStrings(Command), Params)
        End If
    End Function

    Public Function GetParam(ByVal Param As Params) As String
        Return mcdScanner.GetScanExParam(mParamStrings(Param))
    End Function

    Public Function CreateGraphic(ByVal Type As GraphicTypes, ByVal Color As System.Drawing.Color, ByVal Width As Integer, ByVal DashStyle As DashStyles, ByVal Label As String, ByVal OpCode As String, ByVal IsLateral As Boolean, ByVal IsInWinCan As Boolean, ByVal ShowMeasureSS As Boolean, ByVal ShowMeasureFV As Boolean, ByVal MeasureAsDiameter As Boolean, ByVal FrameSize As FrameSizes, ByVal DrawingMode As DrawingModes, ByVal Points() As Point, Optional ByVal Layer As String = "Standard") As Boolean
        ' Passes the colour channels in R, B, G order to match the byte overload's Red, Blue,
        ' Green parameters.
        Return CreateGraphic(Type, Color.R, Color.B, Color.G, Width, DashStyle, Label, OpCode, IsLateral, IsInWinCan, ShowMeasureSS, ShowMeasureFV, MeasureAsDiameter, FrameSize, DrawingMode, Points, Layer)
    End Function

    Public Function CreateGraphic(ByVal Type As GraphicTypes, ByVal Red As Byte, ByVal Blue As Byte, ByVal Green As Byte, ByVal Width As Integer, ByVal DashStyle As DashStyles, ByVal Label As String, ByVal OpCode As String, ByVal IsLateral As Boolean, ByVal IsInWinCan As Boolean, ByVal ShowMeasureSS As Boolean, ByVal ShowMeasureFV As Boolean, ByVal MeasureAsDiameter As Boolean, ByVal FrameSize As FrameSizes, ByVal DrawingMode As DrawingModes, ByVal Points() As Point, Optional ByVal Layer As String = "Standard") As Boolean
        ' Asks the scanner for the next free ID each time; Convert.ToInt32 throws if the returned
        ' text is not an integer.
        Dim mintGraphicID As Integer = Convert.ToInt32(Me.GetParam(Params.NextGraphicID))
        Dim mstrPoints As String = ""
        ' Joins every point's three fields with semicolons and no leading separator, so two points
        ' (1000,3,50) and (2000,9,0) give "1000;3;50;2000;9;0".
        For Each mPoint As Point In Points
            If mstrPoints.Length > 0 Then
                mstrPoints &= ";" & mPoint.ToString
            Else
                mstrPoints &= mPoint.ToString
            End If
        Next

        ' Booleans concatenate as "True" or "False" inside FLAGS. NUM20 carries the point count so
        ' that the receiver can split the flat list into triples that follow it.
        Return Me.SendCommand(Commands.CreateGraphic, mintGraphicID & ";" & mGraphicTypes(Type) & ";" & Red & ";" & Blue & ";" & Green & ";" & Width & ";" & Convert.ToInt32(DashStyle) & ";" & Label & ";" & OpCode & ";FLAGS=" & IsLateral & "," & IsInWinCan & "," & ShowMeasureSS & "," & ShowMeasureFV & "," & MeasureAsDiameter & "," & Convert.ToInt32(FrameSize) & ";" & Layer & ";0;0;" & mDrawingModes(DrawingMode) & ";NUM20=" & Points.Length & ";" & mstrPoints)
    End Function

    Public Function Close() As Boolean
        Return Me.SendCommand(Commands.Close, "")
    End Function

    Public Function SetPosition(ByVal Distance_Meters As Single, ByVal ClockPosition As Clock) As Boolean
        ' The clock is sent as its number 1 to 12, after the distance in meters.
        Return Me.SendCommand(Commands.SetPosition, Distance_Meters.ToString & ";" & Convert.ToInt32(ClockPosition))
    End Function

    Public Function LoadProject(ByVal Path As String) As Boolean
        Return Me.SendCommand(Commands.Load, Path)
    End Function

    Public Function InitializeStandard(ByVal Path As String) As Boolean
        ' Fills the Init format's OEM client name and code fields with fixed values.
        Return Me.SendCommand(Commands.Init, Path & ";OEM_CLIENT;USA")
    End Function

    ''' <summary>
    ''' Returns the chosen path, or an empty string on cancel or on any exception; Multiselect is
    ''' off, so FileName holds a single path.
    ''' </summary>
    Public Function OpenFileDialog(ByVal Title As String, ByVal Filter As String, ByVal InitialDirectory As String, ByVal CheckIfFileExists As Boolean) As String
        Try
            Using mdlgOpenDialog As New System.Windows.Forms.OpenFileDialog
                With mdlgOpenDialog
                    .CheckFileExists = CheckIfFileExists
                    .Filter = Filter
                    ' A missing folder is skipped rather than passed on, leaving the dialog's
                    ' default start location.
                    If System.IO.Directory.Exists(InitialDirectory) Then
                        .InitialDirectory = InitialDirectory
                    End If
                    .Multiselect = False
                    .Title = Title
                    If .ShowDialog = DialogResult.Cancel Then
                        Return ""
                    Else
                        Return .FileName
                    End If
                End With
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Relays every scanner message unchanged, so Response fires on whatever thread the scanner
    ''' raises it.
    ''' </summary>
    Private Sub mcdScanner_MsgFromScanExplorer(ByVal msg As String, ByVal parms As String) Handles mcdScanner.MsgFromScanExplorer
        RaiseEvent Response(msg, parms)
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If mcdScanner IsNot Nothing Then
                    ' Close must run before the scanner is disposed and cleared, because it goes
                    ' through SendCommand, which uses mcdScanner.
                    Close()
                    mcdScanner.Dispose()
                    mcdScanner = Nothing
                End If
            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) does nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
