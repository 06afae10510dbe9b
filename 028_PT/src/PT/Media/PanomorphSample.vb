' Dewarps panomorph video in a DirectShow sample grabber through the typed methods of an
' ImagePanomorph engine. The constructor opens the file with MediaDet and reads the frame at time
' 0 of the video stream to size and seed the engine. BufferCB then runs for every frame, feeds it
' to the engine at the current pan, tilt and zoom, and copies the engine's LastImage back into the
' sample. UpdatePanTiltZoom and BufferCB lock the instance, so view changes never land halfway
' through a frame.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ImagePanomorph


Namespace PT.Media
Friend Class PanomorphSample
    Implements DirectShowLib.ISampleGrabberCB, IDisposable
    Private mImagePanomorph As ImagePanomorph.ImagePanomorph = Nothing
    Private mWidth As Integer = 0
    Private mHeight As Integer = 0
    ''' <summary>
    ''' Uses the same stream discovery and two-step GetBitmapBits read as FisheyeSample; any failure
    ''' is rethrown after the COM object, the media type and the unmanaged buffer are released.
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
            Marshal.PtrToStructure(mt.formatPtr, pVideoInfo)
            mWidth = pVideoInfo.BmiHeader.Width
            mHeight = pVideoInfo.BmiHeader.Height
            Dim pSize As Integer = pVideoInfo.BmiHeader.Size

            pVideoInfo = Nothing
            DirectShowLib.DsUtils.FreeAMMediaType(mt)
            mt = Nothing

            'get buffer size
            Dim BufferSize As Double = 0
            ' The first call with a null pointer only returns the needed size; the second fills
            ' the buffer allocated for it.
            Source.GetBitmapBits(0, BufferSize, IntPtr.Zero, mWidth, mHeight)
            'get buffer
            SampleBits = Marshal.AllocCoTaskMem(CType(BufferSize, Int32))
            Source.GetBitmapBits(0, BufferSize, SampleBits, mWidth, mHeight)

            Dim buffer(BufferSize - 1) As Byte
            Marshal.Copy(SampleBits, buffer, 0, CType(BufferSize, Int32))

            ' The engine is seeded with the first frame, its size and three fixed constants.
            mImagePanomorph = New ImagePanomorph.ImagePanomorph(buffer, mWidth, mHeight, 0.0F, 0.0F, 158.8F)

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
    ''' Pan, tilt and zoom are read from the engine directly, without taking the lock.
    ''' </summary>
    Public ReadOnly Property Tilt() As Single
        Get
            Return mImagePanomorph.Tilt
        End Get
    End Property
    Public ReadOnly Property Zoom() As Single
        Get
            Return mImagePanomorph.Zoom
        End Get
    End Property
    Public ReadOnly Property Pan() As Single
        Get
            Return mImagePanomorph.Pan
        End Get
    End Property
    Public Property OverlayImageCallback() As IOverlayCallback

    ''' <summary>
    ''' Relative picks the engine's relative update over the absolute one; exceptions are discarded,
    ''' so callers get no error for a failed change.
    ''' </summary>
    Public Sub UpdatePanTiltZoom(ByVal panValue As Single, ByVal tiltValue As Single, ByVal zoomValue As Single, ByVal Relative As Boolean)
        Try
            SyncLock (Me)
                If Relative Then
                    mImagePanomorph.UpdatePanTiltZoomRelative(panValue, tiltValue, zoomValue)
                Else
                    mImagePanomorph.UpdatePanTiltZoom(panValue, tiltValue, zoomValue)
                End If
            End SyncLock
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Re-renders each frame at the engine's current pan, tilt and zoom, so only UpdatePanTiltZoom
    ''' moves the view. Every exception is discarded and 0 is returned, so a failed frame goes
    ''' downstream as it arrived.
    ''' </summary>
    Public Function BufferCB(ByVal SampleTime As Double, ByVal pBuffer As System.IntPtr, ByVal BufferLen As Integer) As Integer Implements DirectShowLib.ISampleGrabberCB.BufferCB
        Dim mBitmap As Bitmap = Nothing
        ' After disposal the engine is Nothing and frames pass through untouched.
        If mImagePanomorph IsNot Nothing Then
            Try
                SyncLock (Me)
                    Dim buffer(BufferLen - 1) As Byte
                    Marshal.Copy(pBuffer, buffer, 0, BufferLen)
                    mImagePanomorph.UpdateImage(buffer, mImagePanomorph.Pan, mImagePanomorph.Tilt, mImagePanomorph.Zoom)
                    mBitmap = mImagePanomorph.LastImage
                    ' The overlay callback draws on LastImage before it is copied out, so its
                    ' drawing becomes part of the output video.
                    If OverlayImageCallback IsNot Nothing Then
                        OverlayImageCallback.OverlayImageCB(mBitmap)
                    End If
                    ' If LastImage is Nothing, this throws and the catch leaves the sample
                    ' unchanged.
                    Dim bmpData As System.Drawing.Imaging.BitmapData = mBitmap.LockBits(New Rectangle(0, 0, mBitmap.Width, mBitmap.Height), Drawing.Imaging.ImageLockMode.ReadOnly, Drawing.Imaging.PixelFormat.Format24bppRgb)
                    ' Copies Stride * Height bytes as 24-bit RGB, rows padded to 4 bytes as in the sample. For
                    ' example, 640 x 480 gives 921,600 bytes, and that must fit within BufferLen.
                    Try
                        System.Runtime.InteropServices.Marshal.Copy(bmpData.Scan0, buffer, 0, bmpData.Stride * bmpData.Height)
                        ' Always writes exactly BufferLen bytes back over the sample.
                        Marshal.Copy(buffer, 0, pBuffer, BufferLen)
                    Finally
                        mBitmap.UnlockBits(bmpData)
                    End Try
                    mBitmap = Nothing
                End SyncLock
            Catch ex As Exception

            End Try
        End If
        Return 0
    End Function
    Public Function SampleCB(ByVal SampleTime As Double, ByVal pSample As DirectShowLib.IMediaSample) As Integer Implements DirectShowLib.ISampleGrabberCB.SampleCB
        Return 0
    End Function
#Region "IDisposable Support"
    ''' <summary>
    ''' Set after the first Dispose so later calls free nothing again.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Private Sub FreeResources(ByVal Managed As Boolean)
        ' Only the managed branch frees anything; the engine is disposed and cleared, which also
        ' makes BufferCB pass later frames through.
        If Managed Then
            ' Free other state (managed objects).
            If mImagePanomorph IsNot Nothing Then
                mImagePanomorph.Dispose()
            End If
            mImagePanomorph = Nothing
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
