' Wraps one DirectShow device entry and keeps the choices made on it. The list of video formats is
' read once from the device's capture pin and then cached. The crossbar, when set from outside,
' supplies the input pin names, and choosing a pin routes one crossbar output to that input. Two
' instances are equal when their device paths match, so a saved choice can be found again in a
' fresh device list.
Imports System.Runtime.InteropServices.ComTypes
Imports DirectShowLib

Namespace PT.Media
    ''' <summary>
    ''' A video or audio capture device with the choices PTLive and the Properties dialog make on
    ''' it: format (media type and frame rate) and crossbar input pin.
    ''' </summary>
    Public Class PTCaptureDevice
        Implements IDisposable

        ''' <summary>
        ''' Device entry that supplies the name, path and moniker; it is set once in the
        ''' constructor.
        ''' </summary>
        Private mdev As DsDevice
        Private mPin As PinInfo = Nothing
        ''' <summary>
        ''' Cache for MediaTypes; stays Nothing until the first read, and after that is never
        ''' rebuilt, even if that read failed.
        ''' </summary>
        Private mMediaTypes As MediaType() = Nothing
        Private mxbCrossbar As IAMCrossbar = Nothing

        Public Property CurrentMediaType As MediaType = MediaType.Empty
        Public Property FrameRate As Single = 0
        ''' <summary>The PTLive that uses this device, Nothing when none.</summary>
        Public Property Live As PTLive

        Public Sub New(ByVal Device As DsDevice)
            mdev = Device
        End Sub

        ''' <summary>
        ''' Wraps each entry in order; a Nothing array gives an empty result instead of an
        ''' exception.
        ''' </summary>
        Public Shared Function Devices(ByVal DsDevices As DsDevice()) As PTCaptureDevice()
            Dim lst As New List(Of PTCaptureDevice)
            If DsDevices IsNot Nothing Then
                For Each d As DsDevice In DsDevices
                    lst.Add(New PTCaptureDevice(d))
                Next
            End If
            Return lst.ToArray
        End Function

        ''' <summary>The DirectShow subtype of a MediaType.DSMediaSubType.</summary>
        Public Shared Function ColorSpaceGUID(ByVal SubType As MediaType.DSMediaSubType) As Guid
            ' Only four subtypes map to a GUID; Empty and any other value give Guid.Empty.
            ' MediaTypes relies on this, because no real subtype GUID ever matches Empty.
            Select Case SubType
                Case MediaType.DSMediaSubType.RGB24 : Return MediaSubType.RGB24
                Case MediaType.DSMediaSubType.RGB555 : Return MediaSubType.RGB555
                Case MediaType.DSMediaSubType.YUY2 : Return MediaSubType.YUY2
                Case MediaType.DSMediaSubType.I420 : Return MediaSubType.I420
                Case Else : Return Guid.Empty
            End Select
        End Function

        Public ReadOnly Property FriendlyName As String
            Get
                Return mdev.Name
            End Get
        End Property

        Public ReadOnly Property MonikerString As String
            Get
                Return mdev.DevicePath
            End Get
        End Property

        Public ReadOnly Property Mon As IMoniker
            Get
                Return mdev.Mon
            End Get
        End Property

        ''' <summary>The crossbar in front of the device (set by PTLive once the graph is built).</summary>
        Public Property Crossbar As IAMCrossbar
            Get
                Return mxbCrossbar
            End Get
            Set(value As IAMCrossbar)
                mxbCrossbar = value
            End Set
        End Property

        ''' <summary>The crossbar inputs, by index and name.</summary>
        Public ReadOnly Property Pins As PinInfo()
            Get
                Dim lst As New List(Of PinInfo)
                ' With no crossbar yet, the result is an empty array, never Nothing.
                If mxbCrossbar Is Nothing Then Return lst.ToArray
                Dim outs, ins As Integer
                mxbCrossbar.get_PinCounts(outs, ins)
                For i As Integer = 0 To ins - 1
                    Dim related As Integer, pt As PhysicalConnectorType
                    ' True asks for input pins; the related pin and connector type come back
                    ' through the ByRef arguments.
                    mxbCrossbar.get_CrossbarPinInfo(True, i, related, pt)
                    Dim name As String = pt.ToString
                    ' Drops the prefix up to the first underscore, so Video_Composite becomes
                    ' Composite; names without an underscore stay as they are.
                    If name.Contains("_") Then name = name.Substring(name.IndexOf("_"c) + 1)
                    lst.Add(New PinInfo(i, name))
                Next
                Return lst.ToArray
            End Get
        End Property

        ''' <summary>The chosen crossbar input; setting it routes the crossbar's video output to it.</summary>
        Public Property Pin As PinInfo
            Get
                Return mPin
            End Get
            Set(value As PinInfo)
                ' The value is stored even when it can't be applied yet (no crossbar, or a
                ' negative index), so the getter returns it anyway.
                mPin = value
                If mPin Is Nothing OrElse mxbCrossbar Is Nothing OrElse mPin.Index < 0 Then Exit Property
                Dim outs, ins As Integer
                mxbCrossbar.get_PinCounts(outs, ins)
                For o As Integer = 0 To outs - 1
                    ' Uses the first output whose CanRoute gives 0 (S_OK) and stops there, so at
                    ' most one output is switched to this input.
                    If mxbCrossbar.CanRoute(o, mPin.Index) = 0 Then mxbCrossbar.Route(o, mPin.Index) : Exit For
                Next
            End Set
        End Property

        ''' <summary>The video formats the device offers (VideoInfo stream capabilities); empty for audio devices.</summary>
        Public ReadOnly Property MediaTypes As MediaType()
            Get
                ' Returns the cache, including an empty cache left by a failed read.
                If mMediaTypes IsNot Nothing Then Return mMediaTypes
                Dim lst As New List(Of MediaType)
                Dim obj As Object = Nothing
                Try
                    ' Creates the device filter from the moniker only to ask its pin for
                    ' capabilities; Finally releases it.
                    mdev.Mon.BindToObject(Nothing, Nothing, GetType(IBaseFilter).GUID, obj)
                    Dim cfg As IAMStreamConfig = Nothing
                    If obj IsNot Nothing Then
                        Dim pin As IPin = DsFindPin.ByCategory(DirectCast(obj, IBaseFilter), PinCategory.Capture, 0)
                        ' Falls back to the first output pin when no pin has the Capture category.
                        If pin Is Nothing Then pin = DsFindPin.ByDirection(DirectCast(obj, IBaseFilter), PinDirection.Output, 0)
                        cfg = TryCast(pin, IAMStreamConfig)
                    End If
                    If cfg IsNot Nothing Then
                        Dim count, size As Integer
                        cfg.GetNumberOfCapabilities(count, size)
                        ' The buffer is at least as big as VideoStreamConfigCaps, even when the
                        ' driver reports a smaller size, because PtrToStructure reads a whole
                        ' structure from it.
                        Dim scc As IntPtr = Marshal.AllocCoTaskMem(Math.Max(size, Marshal.SizeOf(GetType(VideoStreamConfigCaps))))
                        Try
                            For i As Integer = 0 To count - 1
                                Dim mt As AMMediaType = Nothing
                                ' Capabilities that fail or give no media type are skipped, and
                                ' the remaining ones are still read.
                                If cfg.GetStreamCaps(i, mt, scc) <> 0 OrElse mt Is Nothing Then Continue For
                                If mt.formatType = FormatType.VideoInfo Then
                                    Dim caps As New VideoStreamConfigCaps
                                    Marshal.PtrToStructure(scc, caps)
                                    Dim vih As New VideoInfoHeader
                                    Marshal.PtrToStructure(mt.formatPtr, vih)
                                    Dim st As MediaType.DSMediaSubType = MediaType.DSMediaSubType.Empty
                                    For Each s As MediaType.DSMediaSubType In [Enum].GetValues(GetType(MediaType.DSMediaSubType))
                                        ' Reverse lookup through ColorSpaceGUID: any subtype
                                        ' outside the four known ones stays Empty.
                                        If s <> MediaType.DSMediaSubType.Empty AndAlso ColorSpaceGUID(s) = mt.subType Then st = s
                                    Next
                                    ' PAL_M is tested before NTSC_M, so a capability that allows
                                    ' both is recorded as PAL_M.
                                    Dim std As MediaType.DSAnalogVideoStandard = If(caps.VideoStandard And AnalogVideoStandard.PAL_M, MediaType.DSAnalogVideoStandard.PAL_M, If(caps.VideoStandard And AnalogVideoStandard.NTSC_M, MediaType.DSAnalogVideoStandard.NTSC_M, MediaType.DSAnalogVideoStandard.None))
                                    ' Frame intervals are in 100 ns units, so the longest interval
                                    ' gives the lowest rate: 666666 gives 15 fps and 333333 gives
                                    ' 30 fps. An interval of 0 gives a rate of 0 instead of a
                                    ' division by zero.
                                    Dim minRate As Single = If(caps.MaxFrameInterval > 0, CSng(10000000.0 / caps.MaxFrameInterval), 0)
                                    Dim maxRate As Single = If(caps.MinFrameInterval > 0, CSng(10000000.0 / caps.MinFrameInterval), 0)
                                    ' Height is made positive because a negative bitmap height
                                    ' only marks top-down rows.
                                    Dim m As New MediaType(st, vih.BmiHeader.Width, Math.Abs(vih.BmiHeader.Height), std, minRate, maxRate)
                                    ' Capabilities that differ only in fields MediaType does not
                                    ' compare collapse into one entry.
                                    If Not lst.Exists(Function(x) x.Equals(m)) Then lst.Add(m)
                                End If
                                ' Frees every media type returned by a successful GetStreamCaps,
                                ' including ones that are not VideoInfo.
                                DsUtils.FreeAMMediaType(mt)
                            Next
                        Finally
                            Marshal.FreeCoTaskMem(scc)
                        End Try
                    End If
                Catch ex As Exception
                Finally
                    If obj IsNot Nothing Then Marshal.ReleaseComObject(obj)
                End Try
                mMediaTypes = lst.ToArray
                Return mMediaTypes
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return FriendlyName
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, PTCaptureDevice)
            ' Identity is the device path alone, so two wrappers of the same device are equal.
            Return o IsNot Nothing AndAlso o.MonikerString = MonikerString
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Hashes the same string that Equals compares; a Nothing path hashes like an empty
            ' string.
            Return If(MonikerString, "").GetHashCode
        End Function

        Public Shared Operator =(ByVal a As PTCaptureDevice, ByVal b As PTCaptureDevice) As Boolean
            ' Two Nothing values are equal; Nothing and an instance are not.
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(ByVal a As PTCaptureDevice, ByVal b As PTCaptureDevice) As Boolean
            Return Not a = b
        End Operator

        ''' <summary>
        ''' Only clears the crossbar and Live references held here.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            mxbCrossbar = Nothing
            Live = Nothing
        End Sub
    End Class
End Namespace
