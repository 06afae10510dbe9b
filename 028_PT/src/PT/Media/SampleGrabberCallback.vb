Imports DirectShowLib
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace PT.Media
''' <summary>
''' Class for sample grabbing
''' </summary>
Friend Class SampleGrabberCallback
    Implements ISampleGrabberCB, IDisposable, IOverlayCallback
    Private mLastImage As Byte() = Nothing
    Private mbmpLastImage As Bitmap = Nothing
    Private mLastOverlayedImage As Byte() = Nothing
    Private mbmpLastOverlayedImage As Bitmap = Nothing
    Private mbmpOverlayImage As Bitmap = Nothing
    Private mintOverlayImageWidth As Integer = 0
    Private mintOverlayImageHeight As Integer = 0
    Friend Property OverlayImageFormat As PixelFormat = PixelFormat.Format24bppRgb
    ''' <summary>
    ''' Sets/Gets the overlay image
    ''' </summary>
    Friend Property OverlayImage() As Bitmap
        Get
            Return mbmpOverlayImage
        End Get
        Set(ByVal value As Bitmap)
            ' Width and height are cached so BufferCB can size its frame bitmap without reading
            ' the shared overlay bitmap.
            SyncLock Me
                mbmpOverlayImage = value
                If Not mbmpOverlayImage Is Nothing Then
                    mintOverlayImageWidth = mbmpOverlayImage.Width
                    mintOverlayImageHeight = mbmpOverlayImage.Height
                Else
                    mintOverlayImageWidth = 0
                    mintOverlayImageHeight = 0
                End If
            End SyncLock
        End Set
    End Property
    ''' <summary>
    ''' Gets the last bitmap grabbed
    ''' </summary>
    Friend ReadOnly Property LastBitmapImage() As Bitmap
        Get
            Return mbmpLastImage
        End Get
    End Property
    ''' <summary>
    ''' Gets the last bitmap grabbed and overlayed with the supplied overlay
    ''' </summary>
    Friend ReadOnly Property LastBitmapOverlayedImage() As Bitmap
        Get
            Return mbmpLastOverlayedImage
        End Get
    End Property
    ''' <summary>
    ''' Gets the last image grabbed
    ''' </summary>
    Friend ReadOnly Property LastImage() As Byte()
        Get
            Dim bytImageData As Byte()

            ' Returns the array itself, not a copy. BufferCB allocates a new array per frame, so a
            ' returned array is never changed by later frames.
            SyncLock Me
                bytImageData = mLastImage
            End SyncLock

            Return bytImageData
        End Get
    End Property
    ''' <summary>
    ''' Gets the last image grabbed and overlayed with the supplied overlay
    ''' </summary>
    Friend ReadOnly Property LastOverlayedImage() As Byte()
        Get
            Dim bytImageData As Byte()

            SyncLock Me
                bytImageData = mLastOverlayedImage
            End SyncLock

            Return bytImageData
        End Get
    End Property
    ''' <summary>
    ''' Called from the SampleGrabber filter when a new sample is ready
    ''' </summary>
    Public Function BufferCB(ByVal SampleTime As Double, ByVal pBuffer As System.IntPtr, ByVal BufferLen As Integer) As Integer Implements DirectShowLib.ISampleGrabberCB.BufferCB
        Try
            SyncLock Me
                ReDim mLastImage(BufferLen - 1)
                Marshal.Copy(pBuffer, mLastImage, 0, BufferLen)
                ' Without an overlay only the raw frame is kept, and LastOverlayedImage keeps its
                ' earlier value.
                If mbmpOverlayImage Is Nothing Then
                    Return 0
                End If

                ' Assumes the buffer holds exactly one frame of the overlay's size in
                ' OverlayImageFormat, e.g. 640x480 at 24bpp is 921,600 bytes. A different length
                ' or size breaks the copies.
                Dim bmpTemp As New Bitmap(mintOverlayImageWidth, mintOverlayImageHeight, OverlayImageFormat)

                Dim d As BitmapData = bmpTemp.LockBits(New Rectangle(0, 0, bmpTemp.Width, bmpTemp.Height), ImageLockMode.ReadWrite, bmpTemp.PixelFormat)
                Marshal.Copy(mLastImage, 0, d.Scan0, BufferLen)
                bmpTemp.UnlockBits(d)

                ' RGB samples are stored bottom-up, so flipping puts the top row first and the
                ' overlay lands at the visible top-left. The second flip restores buffer order.
                bmpTemp.RotateFlip(RotateFlipType.RotateNoneFlipY)

                Using D1 As Graphics = Graphics.FromImage(bmpTemp)
                    ' Locked so the overlay is not drawn while other code holding the same lock
                    ' changes it.
                    SyncLock mbmpOverlayImage
                        D1.DrawImage(mbmpOverlayImage, New Point(0, 0))
                    End SyncLock
                End Using

                bmpTemp.RotateFlip(RotateFlipType.RotateNoneFlipY)

                d = bmpTemp.LockBits(New Rectangle(0, 0, bmpTemp.Width, bmpTemp.Height), ImageLockMode.ReadWrite, bmpTemp.PixelFormat)

                ReDim mLastOverlayedImage(BufferLen - 1)
                Marshal.Copy(d.Scan0, mLastOverlayedImage, 0, BufferLen)
                ' Writing back into pBuffer makes the overlay part of the sample passed
                ' downstream.
                Marshal.Copy(mLastOverlayedImage, 0, pBuffer, BufferLen)

                bmpTemp.UnlockBits(d)
                bmpTemp.Dispose()
                bmpTemp = Nothing
            End SyncLock
        Catch ex As Exception

        Finally

        End Try

        Return 0
    End Function
    ''' <summary>
    ''' Not implemented
    ''' </summary>
    Public Function SampleCB(ByVal SampleTime As Double, ByVal pSample As DirectShowLib.IMediaSample) As Integer Implements DirectShowLib.ISampleGrabberCB.SampleCB

        Return 0
    End Function
    ''' <summary>
    ''' Called from the OverlayCallback when a new sample is ready
    ''' </summary>
    Public Sub OverlayImageCB(ByVal image As System.Drawing.Bitmap) Implements IOverlayCallback.OverlayImageCB
        Try
            SyncLock Me
                ' Cloned before drawing so LastBitmapImage holds the frame without the overlay.
                ' The caller's image is changed in place. The previous frame's clones are disposed.
                If Not mbmpLastImage Is Nothing Then mbmpLastImage.Dispose()
                mbmpLastImage = image.Clone

                If mbmpOverlayImage Is Nothing Then
                    Return
                End If

                image.RotateFlip(RotateFlipType.RotateNoneFlipY)

                Using D1 As Graphics = Graphics.FromImage(image)
                    SyncLock mbmpOverlayImage
                        D1.DrawImage(mbmpOverlayImage, New Point(0, 0))
                    End SyncLock
                End Using

                image.RotateFlip(RotateFlipType.RotateNoneFlipY)

                If Not mbmpLastOverlayedImage Is Nothing Then mbmpLastOverlayedImage.Dispose()
                mbmpLastOverlayedImage = image.Clone
            End SyncLock
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Frees all resources
    ''' </summary>
    Private Sub FreeResources(ByVal Managed As Boolean)
        Try
            If Managed = True Then
                mLastImage = Nothing
                mLastOverlayedImage = Nothing

                If Not mbmpLastImage Is Nothing Then
                    mbmpLastImage.Dispose()
                    mbmpLastImage = Nothing
                End If

                If Not mbmpLastOverlayedImage Is Nothing Then
                    mbmpLastOverlayedImage.Dispose()
                    mbmpLastOverlayedImage = Nothing
                End If

                ' The overlay set through OverlayImage is disposed too, so it must not be used
                ' after Dispose.
                If Not mbmpOverlayImage Is Nothing Then
                    mbmpOverlayImage.Dispose()
                    mbmpOverlayImage = Nothing
                End If
            End If
        Catch Ex As Exception

        End Try
    End Sub
    Private disposedValue As Boolean = False        ' To detect redundant calls
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Free other state (managed objects).
                FreeResources(True)
            End If

            ' Free your own state (unmanaged objects).
            FreeResources(False)
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
End Namespace
