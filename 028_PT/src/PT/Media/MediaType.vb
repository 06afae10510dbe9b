Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.ComponentModel

Namespace PT.Media
    ''' <summary>
    ''' Represents the Media video format.
    ''' <h3>Platform Note: Platform Safe for x86 and x64</h3>
    ''' </summary>
    ''' <PlatformSafe Cpu="AnyX64; AnyX86">
    ''' Support for x86/x64
    ''' </PlatformSafe>
    <ComClass(MediaType.ClassId, MediaType.InterfaceId, MediaType.EventsId)>
    Public Class MediaType
        Implements IEquatable(Of MediaType)

        ' These GUIDs uniquely identify the .NET class.
        Public Const ClassId As String = "72B3889E-80C8-4630-A3BE-5BA585383611"
        Public Const InterfaceId As String = "1C20E9B0-EA61-429c-949E-AA98953CF63E"
        Public Const EventsId As String = "E75517F9-65FF-44ab-AAD4-67FE3A62CC37"

#Region "Declarations"
        ''' <summary>
        ''' Video format structure Resolution.Width value.
        ''' </summary>            
        Public Property ResolutionWidth As Integer
            Get
                Return Resolution.Width
            End Get
            Set(value As Integer)
                ' Size is a structure and the property returns a copy. The copy is changed and
                ' assigned back, because Resolution.Width cannot be the target of an assignment in
                ' VB.
                Dim val As Size = Resolution
                val.Width = value
                Resolution = val
            End Set
        End Property

        ''' <summary>
        ''' Video format structure Resolution.Height value.
        ''' </summary>            
        Public Property ResolutionHeight As Integer
            Get
                Return Resolution.Height
            End Get
            Set(value As Integer)
                Dim val As Size = Resolution
                val.Height = value
                Resolution = val
            End Set
        End Property

        ''' <summary>
        ''' Sub type of media.
        ''' </summary>
        ''' <remarks>
        ''' The <see cref="MediaSubType"/>, <see cref="Resolution"/>,
        ''' <see cref="VideoStandard"/>, <see cref="FrameRateMax"/> and <see cref="FrameRateMin"/>
        ''' members of the VIDEOINFOHEADER.
        ''' </remarks>  
        Public Property MediaSubType As DSMediaSubType = DSMediaSubType.Empty

        ''' <summary>
        ''' The type of analog video standard used, or specifies that the format does not use an analog video standard.
        ''' </summary>            
        Public Property VideoStandard As DSAnalogVideoStandard = DSAnalogVideoStandard.None

        ''' <summary>
        ''' Minimum and maximum frame rate, in frames per second, supported by this format.
        ''' </summary>
        Public Property FrameRateMin As Single = 0

        ''' <summary>
        ''' Minimum and maximum frame rate, in frames per second, supported by this format.
        ''' </summary>            
        Public Property FrameRateMax As Single = 0

        ''' <summary>
        ''' Size of format resolution.
        ''' </summary>
        ''' <remarks>
        ''' The <see cref="Size"/>, <see cref="ResolutionWidth"/>,
        ''' <see cref="ResolutionHeight"/> users type structure <see cref="System.Drawing.Size"/>
        ''' and equal members of the VIDEOINFOHEADER.
        ''' </remarks>
        <ComVisible(False)>
        Public Property Resolution As Size

#End Region

#Region "Constructors"        
        ''' <summary>
        ''' Initialises a new instance <see cref="MediaType"/> class.
        ''' </summary>
        ''' <param name="FromString">Format string.</param>
        Public Sub New(ByVal FromString As String)
            ' default settings
            Resolution = New Size()

            ' An empty string or Nothing leaves every member at its default.
            If String.IsNullOrEmpty(FromString) Then
                Exit Sub
            End If

            Dim tempInt As Integer
            Dim tempFloat As Single
            Dim tempSize As Integer

            ' Split always returns at least one element, so this branch always runs for a
            ' non-empty string.
            If FromString.Split(New Char() {":"c}).Length >= 1 Then
                ' TryParse writes 0 on failure, so an unparsable field becomes 0, not this seeded
                ' value.
                tempInt = MediaSubType

                Integer.TryParse(FromString.Split(New Char() {":"c})(0), tempInt)

                ' There is no range check, so any integer is stored even if it names no enum
                ' member.
                MediaSubType = tempInt
            End If
            If FromString.Split(New Char() {":"c}).Length >= 2 Then
                tempInt = VideoStandard

                Integer.TryParse(FromString.Split(New Char() {":"c})(1), tempInt)

                VideoStandard = tempInt
            End If
            ' Width and height are read only as a pair. A string with three fields leaves
            ' Resolution at 0x0.
            If FromString.Split(New Char() {":"c}).Length >= 4 Then
                tempSize = 0
                Dim tempSize2 As Integer = 0
                Integer.TryParse(FromString.Split(New Char() {":"c})(2), tempSize)
                Integer.TryParse(FromString.Split(New Char() {":"c})(3), tempSize2)
                Resolution = New Size(tempSize, tempSize2)
            End If
            If FromString.Split(New Char() {":"c}).Length >= 5 Then
                tempFloat = FrameRateMin
                ' This parses with the current culture, and ToString formats with it too. A
                ' fractional rate written under one decimal separator may not read back under
                ' another.
                Single.TryParse(FromString.Split(New Char() {":"c})(4), tempFloat)
                FrameRateMin = tempFloat
            End If
            ' Fields after the sixth are ignored.
            If FromString.Split(New Char() {":"c}).Length >= 6 Then
                tempFloat = FrameRateMax
                Single.TryParse(FromString.Split(New Char() {":"c})(5), tempFloat)
                FrameRateMax = tempFloat
            End If
        End Sub

        ''' <summary>
        ''' Initialises a new instance <see cref="MediaType"/> class.
        ''' </summary>
        ''' <param name="SubType">Sub type of media. <seealso cref="DSMediaSubType"/></param>
        ''' <param name="Size">Size of resolution.</param>
        ''' <param name="Standard">The type of analog video standard used, or specifies that the format does not use an analog video standard. <seealso cref="DSAnalogVideoStandard"/></param>
        ''' <param name="MinRate">Minimum frame rate, in frames per second.</param>
        ''' <param name="MaxRate">Maximum frame rate, in frames per second.</param>
        Public Sub New(ByVal SubType As DSMediaSubType, ByVal Size As Size, ByVal Standard As DSAnalogVideoStandard, ByVal MinRate As Single, ByVal MaxRate As Single)
            ' default settings
            Resolution = New Size()

            ' parameters
            MediaSubType = SubType
            Resolution = Size
            VideoStandard = Standard
            FrameRateMax = MaxRate
            FrameRateMin = MinRate
        End Sub

        ''' <summary>
        ''' Initialises a new instance <see cref="MediaType"/> class.
        ''' </summary>
        ''' <param name="SubType">Sub type of media. <seealso cref="DSMediaSubType"/></param>
        ''' <param name="Width">Resolution width.</param>
        ''' <param name="Height">Resolution height.</param>
        ''' <param name="Standard">The type of analog video standard used, or specifies that the format does not use an analog video standard. <seealso cref="DSAnalogVideoStandard"/></param>
        ''' <param name="MinRate">Minimum frame rate, in frames per second.</param>
        ''' <param name="MaxRate">Maximum frame rate, in frames per second.</param>
        Public Sub New(ByVal SubType As DSMediaSubType, ByVal Width As Integer, ByVal Height As Integer, ByVal Standard As DSAnalogVideoStandard, ByVal MinRate As Single, ByVal MaxRate As Single)
            ' default settings
            Resolution = New Size()

            ' parameters
            MediaSubType = SubType
            Resolution = New Size(Width, Height)
            VideoStandard = Standard
            FrameRateMax = MaxRate
            FrameRateMin = MinRate
        End Sub
#End Region

        ''' <summary>
        ''' Represents a <see cref="MediaType"/> that has each member with it's default value.
        ''' </summary>
        ''' <PlatformSafe Cpu="AnyX64; AnyX86">Support for x86/x64</PlatformSafe>
        Public Shared ReadOnly Property Empty As MediaType
            Get
                ' A new instance is built on each call, so comparing with Is never matches. Use
                ' Equals or IsEmpty instead.
                Return New MediaType(DSMediaSubType.Empty, Size.Empty, DSAnalogVideoStandard.None, 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether this instance and a specified <see cref="MediaType"/> are equal.
        ''' </summary>
        ''' <param name="obj">Another <see cref="MediaType"/> to compare.</param>
        ''' <returns>True if all members is equal.</returns>
        ''' <PlatformSafe Cpu="AnyX64; AnyX86">Support for x86/x64</PlatformSafe>
        Public Overloads Function [Equals](ByVal obj As MediaType) As Boolean Implements IEquatable(Of MediaType).Equals
            If obj Is Nothing Then
                Return False
            End If
            ' All five members must match. The frame rates are compared exactly as Single values.
            If obj.MediaSubType = MediaSubType And obj.Resolution = Resolution And obj.VideoStandard = VideoStandard And obj.FrameRateMin = FrameRateMin And obj.FrameRateMax = FrameRateMax Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns a value which checked a <see cref="MediaType"/>  that has each member with it's default value.
        ''' </summary>
        ''' <returns>True if the MediaType has all member are zer or Nothing.</returns>
        ''' <PlatformSafe Cpu="AnyX64; AnyX86">Support for x86/x64</PlatformSafe>
        Public Overloads Function IsEmpty() As Boolean
            Return [Equals](Empty)
        End Function

        ''' <summary>
        ''' Returns a value which checked a <see cref="MediaType"/>  that has each member with it's default value.
        ''' </summary>
        ''' <param name="obj">A <see cref="MediaType"/> is checked.</param>
        ''' <returns>True if the MediaType has all member are zer or Nothing.</returns>
        ''' <PlatformSafe Cpu="AnyX64; AnyX86">Support for x86/x64</PlatformSafe>
        Public Overloads Shared Function IsEmpty(ByVal obj As MediaType) As Boolean
            ' Passing Nothing throws a NullReferenceException.
            Return obj.IsEmpty()
        End Function

        ''' <summary>
        ''' Returns the string as sequence of format members.
        ''' </summary>
        ''' <returns>String as sequence of format members.</returns>
        ''' <PlatformSafe Cpu="AnyX64; AnyX86">Support for x86/x64</PlatformSafe>
        Public Overrides Function ToString() As String
            ' The field order must match the string constructor. For example, YUY2, NTSC_M,
            ' 640x480, 15 to 30 fps gives "3:1:640:480:15:30".
            Return CInt(MediaSubType) & ":" & CInt(VideoStandard) & ":" & Resolution.Width & ":" & Resolution.Height & ":" & FrameRateMin & ":" & FrameRateMax
        End Function

#Region "ENUMs"
        ''' <summary>
        ''' Enumerated type from MSDN.
        ''' The following table shows the possible values.
        ''' </summary>
        Enum DSAnalogVideoStandard
            ''' <summary>AnalogVideo_None</summary>
            <Description("None")>
            None = &H0

            ''' <summary>AnalogVideo_NTSC_M</summary>
            <Description("NTSC")>
            NTSC_M = &H1

            ''' <summary>AnalogVideo_PAL_M</summary>
            <Description("PAL")>
            PAL_M = &H200
        End Enum

        ''' <summary>
        ''' Represents the type of media structure is used.
        ''' </summary>
        Enum DSMediaSubType
            ''' <summary>
            ''' Member order sets the values 0 to 4 used in the string form. Reordering changes what
            ''' stored strings mean.
            ''' </summary>
            <Description("Empty")>
            Empty
            <Description("RGB24")>
            RGB24

            <Description("RGB555")>
            RGB555

            <Description("YUY2")>
            YUY2

            <Description("I420")>
            I420
        End Enum
#End Region
    End Class
End Namespace
