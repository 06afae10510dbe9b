' Dewarps a fisheye video stream frame by frame inside a DirectShow sample grabber. The
' constructor reads one still frame from the file with MediaDet to size and seed an
' ImagePanoFisheye engine. After that, the graph calls BufferCB for each frame, which feeds the
' pixels to the engine, renders the current view through LastImage and GetBitmapFromURL, and
' writes that view back over the sample. UpdatePanTiltZoom, Tilt and Zoom change or read the view
' through the engine's FunctionCall commands. BufferCB, UpdatePanTiltZoom, Tilt and Zoom all take
' SyncLock on the instance, so view changes and reads do not interleave with rendering a frame.
Imports System.Runtime.InteropServices
Imports ImagePanomorph
Imports System.Drawing.Imaging
Imports DirectShowLib
Imports DirectShowLib.DES


Namespace PT.Media
Friend Class FisheyeSample
    Implements DirectShowLib.ISampleGrabberCB, IDisposable
    Private mImagePanomorph As ImagePanoFisheye = Nothing
    Public Property mAlgorithm As ImagePanoFisheye.InterpolationAlgorithms = ImagePanoFisheye.InterpolationAlgorithms.BiCubic
    ''' <summary>
    ''' Frame size read from the stream's VideoInfoHeader in the constructor, used for GetBitmapBits
    ''' and the engine, and not changed afterwards.
    ''' </summary>
    Dim mWidth As Integer = 0
    Dim mHeight As Integer = 0
    ''' <summary>
    ''' Single output bitmap reused for every rendered frame; LastImage and GetBitmapFromURL return
    ''' this same object, so callers share it and it is disposed with the instance.
    ''' </summary>
    Dim mLastBuffer As Bitmap
    ''' <summary>
    ''' Any failure is rethrown after Finally releases the COM object, the media type and the
    ''' unmanaged buffer, so no engine is created for a file that cannot be read.
    ''' </summary>
    Public Sub New(ByVal Path As String)
        OverlayImageCallback = Nothing
        Dim Source As DirectShowLib.DES.IMediaDet = Nothing
        Dim SampleBits As IntPtr = IntPtr.Zero
        Dim mt As DirectShowLib.AMMediaType = Nothing
        Try
            Source = New DirectShowLib.DES.MediaDet
            Source.put_Filename(Path)
            Dim pInt As Integer = 0

            'find the video stream
            Source.get_OutputStreams(pInt)
            Dim i As Integer
            ' Stops at the first stream whose major type is video; if none is, the loop ends with
            ' the last stream current and the following reads use that stream.
            For i = 0 To pInt - 1
                Source.put_CurrentStream(i)
                Dim majorType As Guid = Nothing
                Source.get_StreamType(majorType)
                If (majorType.Equals(DirectShowLib.MediaType.Video)) Then
                    Exit For
                End If
            Next i

            mt = New DirectShowLib.AMMediaType
            Source.get_StreamMediaType(mt)
            Dim pVideoInfo As New DirectShowLib.VideoInfoHeader
            ' The format block is read as a VideoInfoHeader, so the stream must carry that layout;
            ' width and height come from its bitmap header.
            Marshal.PtrToStructure(mt.formatPtr, pVideoInfo)
            mWidth = pVideoInfo.BmiHeader.Width
            mHeight = pVideoInfo.BmiHeader.Height
            Dim pSize As Integer = pVideoInfo.BmiHeader.Size

            pVideoInfo = Nothing
            ' Freed here and set to Nothing so the Finally block does not free it a second time.
            DirectShowLib.DsUtils.FreeAMMediaType(mt)
            mt = Nothing

            'get buffer size
            Dim BufferSize As Double = 0
            ' Called first with a null pointer so MediaDet only reports the byte size of the frame
            ' at time 0; the second call fills a buffer of exactly that size.
            Source.GetBitmapBits(0, BufferSize, IntPtr.Zero, mWidth, mHeight)
            'get buffer
            SampleBits = Marshal.AllocCoTaskMem(CType(BufferSize, Int32))
            Source.GetBitmapBits(0, BufferSize, SampleBits, mWidth, mHeight)

            ' Upper bound BufferSize - 1 makes an array of exactly BufferSize bytes, e.g. a size
            ' of 100 gives indices 0 to 99.
            Dim buffer(BufferSize - 1) As Byte
            Marshal.Copy(SampleBits, buffer, 0, CType(BufferSize, Int32))

            ' The engine takes the managed copy of the first frame together with the stream size.
            mImagePanomorph = New ImagePanoFisheye(buffer, mWidth, mHeight)
            mImagePanomorph.Algorithm = ImagePanoFisheye.InterpolationAlgorithms.BiCubic
        Catch ex As Exception
            Throw ex
        Finally
            If mt IsNot Nothing Then
                DirectShowLib.DsUtils.FreeAMMediaType(mt)
            End If
            mt = Nothing
            If Not (SampleBits.Equals(IntPtr.Zero)) Then
                Marshal.FreeCoTaskMem(SampleBits)
            End If
            SampleBits = IntPtr.Zero
            If Source IsNot Nothing Then
                Marshal.ReleaseComObject(Source)
            End If
            Source = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Renders the current view through LastImage under the lock, then asks the engine for
    ''' component 2 of GETPANTILTZOOM; no image or a reply that does not parse as a number gives 0.
    ''' </summary>
    Public ReadOnly Property Tilt() As Single
        Get
            Dim result As Single = 0
            SyncLock (Me)
            Dim bitmap As Bitmap = LastImage
            If bitmap IsNot Nothing Then
                If Double.TryParse(mImagePanomorph.FunctionCall(FisheyeFunctionEnum.GETPANTILTZOOM, 2, 0, 0), result) Then
                    Return result
                End If
            End If
            End SyncLock
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Passes a command straight to the engine without taking the lock and returns its string
    ''' reply.
    ''' </summary>
    Public Function Call_Function(ByVal Function_Name As FisheyeFunctionEnum, ByVal Param_Count As Integer, ByVal Param1 As Object, ByVal Param2 As Object) As String
        Dim bitmap As Bitmap = mImagePanomorph.LastImage
        Return mImagePanomorph.FunctionCall(Function_Name, Param_Count, Param1, Param2)
    End Function

    ''' <summary>
    ''' Same as Tilt but reads component 3 of GETPANTILTZOOM.
    ''' </summary>
    Public ReadOnly Property Zoom() As Single
        Get
            Dim result As Single = 0
            SyncLock (Me)
            Dim bitmap As Bitmap = LastImage
            If bitmap IsNot Nothing Then
                If Double.TryParse(mImagePanomorph.FunctionCall(FisheyeFunctionEnum.GETPANTILTZOOM, 3, 0, 0), result) Then
                    Return result
                End If
            End If
            End SyncLock
            Return 0
        End Get
    End Property


    ''' <summary>
    ''' Unlike Tilt and Zoom, reads component 1 without taking the lock or rendering a frame first;
    ''' an unparsable reply gives 0.
    ''' </summary>
    Public ReadOnly Property Pan() As Single
        Get
            Dim result As Single = 0
            If Double.TryParse(mImagePanomorph.FunctionCall(FisheyeFunctionEnum.GETPANTILTZOOM, 1, 0, 0), result) Then
                Return result
            End If
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Optional hook given each rendered bitmap in BufferCB before it is copied back into the
    ''' sample, so anything drawn there appears in the output video.
    ''' </summary>
    Public Property OverlayImageCallback() As IOverlayCallback

    ''' <summary>
    ''' Relative chooses the SETPANTILTZOOMRELATIVE command over SETPANTILTZOOM, each with three
    ''' values; any exception from the engine is discarded, so the caller gets no error for a
    ''' rejected change.
    ''' </summary>
    Public Sub UpdatePanTiltZoom(ByVal panValue As Single, ByVal tiltValue As Single, ByVal zoomValue As Single, ByVal Relative As Boolean)
        Try
            SyncLock (Me)
                If Relative Then
                    mImagePanomorph.FunctionCall(FisheyeFunctionEnum.SETPANTILTZOOMRELATIVE, 3, panValue, tiltValue, zoomValue)
                Else
                    mImagePanomorph.FunctionCall(FisheyeFunctionEnum.SETPANTILTZOOM, 3, panValue, tiltValue, zoomValue)
                End If
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Works on the frame in place: the sample bytes are copied into a managed array, passed to the
    ''' engine with UPDATEIMAGE, the view is rendered, and the rendered pixels are copied back over
    ''' pBuffer. Every exception is discarded and 0 is always returned, so the graph keeps running
    ''' when a frame fails.
    ''' </summary>
    Public Function BufferCB(ByVal SampleTime As Double, ByVal pBuffer As System.IntPtr, ByVal BufferLen As Integer) As Integer Implements DirectShowLib.ISampleGrabberCB.BufferCB
        Dim mBitmap As Bitmap = Nothing
        ' After disposal the engine is Nothing and frames pass through untouched.
        If mImagePanomorph IsNot Nothing Then
            Try
                SyncLock (Me)
                    Dim buffer(BufferLen - 1) As Byte
                    Marshal.Copy(pBuffer, buffer, 0, BufferLen)
                    mImagePanomorph.FunctionCall(FisheyeFunctionEnum.UPDATEIMAGE, 1, buffer, 0)
                    mBitmap = LastImage

                    If OverlayImageCallback IsNot Nothing Then
                        OverlayImageCallback.OverlayImageCB(mBitmap)
                    End If

                    If mBitmap IsNot Nothing Then
                        SyncLock (mBitmap)
                            ' Locking as 24bpp RGB fixes the byte layout that is written back, so
                            ' it has to match the sample format the grabber delivers.
                            Dim bmpData As System.Drawing.Imaging.BitmapData = mBitmap.LockBits(New Rectangle(0, 0, mBitmap.Width, mBitmap.Height), Drawing.Imaging.ImageLockMode.ReadOnly, Drawing.Imaging.PixelFormat.Format24bppRgb)
                            Try
                                ' Stride * Height must not exceed BufferLen, or this copy throws
                                ' and the frame is left as it arrived; the second copy always
                                ' writes exactly BufferLen bytes.
                                System.Runtime.InteropServices.Marshal.Copy(bmpData.Scan0, buffer, 0, bmpData.Stride * bmpData.Height)
                                Marshal.Copy(buffer, 0, pBuffer, BufferLen)
                            Finally
                                mBitmap.UnlockBits(bmpData)
                            End Try
                            Return 0
                        End SyncLock

                    End If

                End SyncLock
            Catch ex As Exception
            End Try
        End If
        Return 0
    End Function
    Public Function SampleCB(ByVal SampleTime As Double, ByVal pSample As DirectShowLib.IMediaSample) As Integer Implements DirectShowLib.ISampleGrabberCB.SampleCB
        Return 0
    End Function

    ''' <summary>
    ''' Static locals keep per-instance state across calls: stURL caches the view string last
    ''' returned by GETURL, and the zoom centre is parsed once from the engine's first URL.
    ''' </summary>
    Private ReadOnly Property LastImage() As Bitmap
        Get
            Dim result As Bitmap = Nothing
            Static stURL As String = ""

            Static ZoomCenterX As Double = 0.0
            Static ZoomCenterY As Double = 0.0

            ' A new view string is requested only when the engine's URL differs from the cached
            ' one; on the first call the cache is empty, so fields 4 and 5 are parsed first, e.g.
            ' "a,b,640,480,0.5,0.25" gives centres 0.5 and 0.25, with field 5 taking the rest of
            ' the string because of the split limit of 6.
            If Not stURL = mImagePanomorph.URL Then
                If stURL = "" Then

                    Dim s As String = mImagePanomorph.URL
                    Dim l As String() = s.Split(New Char() {","c}, 6)
                    ZoomCenterX = Double.Parse(l(4))
                    ZoomCenterY = Double.Parse(l(5))

                End If

                stURL = mImagePanomorph.FunctionCall(FisheyeFunctionEnum.GETURL, 7, ZoomCenterX, ZoomCenterY)
            End If

            ' Rendering happens on every call, even when the view string is unchanged.
            result = GetBitmapFromURL(stURL)

            ' A black bitmap of the engine's output size is created once and kept as the fallback
            ' frame.
            If result Is Nothing Then
                If mLastBuffer Is Nothing Then
                    mLastBuffer = New Bitmap(mImagePanomorph.OutputWidth, mImagePanomorph.OutputHeight)
                    Dim g = Graphics.FromImage(mLastBuffer)
                    g.Clear(Color.Black)
                    g.Dispose()
                    g = Nothing
                End If

                result = mLastBuffer

            End If

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Fields 2 and 3 of the view string give the output width and height; the shared bitmap is
    ''' reallocated only when that size changes, so frames of a steady size reuse one buffer.
    ''' </summary>
    Private Function GetBitmapFromURL(ByVal URL As String) As Bitmap

        Dim bitmap As Bitmap = Nothing

        Dim s As String = mImagePanomorph.URL
        Dim l As String() = URL.Split(New Char() {","c}, 6)

        Dim w As Integer = CInt(l(2))
        Dim h As Integer = CInt(l(3))

        Dim r As New Rectangle(0, 0, w, h)

        If (mLastBuffer Is Nothing) OrElse Not (w = mLastBuffer.Width) OrElse Not (h = mLastBuffer.Height) Then
            ' Dispose of the old image if we have one
            If mLastBuffer IsNot Nothing Then
                mLastBuffer.Dispose()
            End If

            mLastBuffer = New Bitmap(w, h, PixelFormat.Format24bppRgb)

        End If

        bitmap = mLastBuffer

        ' The engine writes the pixels straight into the locked bitmap memory at Scan0 through
        ' GETIMAGE, so the bits stay locked until it returns.
        Dim data As BitmapData = bitmap.LockBits(r, ImageLockMode.WriteOnly, bitmap.PixelFormat)

        Dim bufferSize As Integer = 0
        mImagePanomorph.FunctionCall(FisheyeFunctionEnum.GETIMAGE, 4, data.Scan0, bufferSize)

        bitmap.UnlockBits(data)
        Return bitmap

    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' Set after the first Dispose so later calls free nothing again.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Private Sub FreeResources(ByVal Managed As Boolean)
        ' Only the managed branch releases anything: the engine and the shared output bitmap, so a
        ' bitmap obtained from LastImage or given to the overlay callback is invalid after
        ' disposal.
        If Managed Then
            ' Free other state (managed objects).
            If mImagePanomorph IsNot Nothing Then
                mImagePanomorph.Dispose()
            End If
            mImagePanomorph = Nothing
            If mLastBuffer IsNot Nothing Then
                mLastBuffer.Dispose()
            End If
            mLastBuffer = Nothing
        End If
    End Sub
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                FreeResources(True)
            End If

            ' Free your own state (unmanaged objects).
            ' Set large fields to null.
            FreeResources(False)
        End If
        Me.disposedValue = True
    End Sub

    ' Do not override finalize unless code above needs to executed in case object not properly closed
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
