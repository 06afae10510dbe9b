Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Namespace PT.Media
''' <summary>
''' The pixel and stream helpers of the pipe image classes. Friend, so that it does not clash with
''' the public HelperFunctions (codec strings) of PT.Media.dll.
''' </summary>
Friend Class HelperFunctions

    ''' <summary>
    ''' Copies the pixels of an area of a bitmap, row by row with no padding (Width * BytesPerPixel
    ''' bytes a row).
    ''' </summary>
    Public Shared Function GetDataBytes(ByVal Image As Bitmap, ByVal PixelFormat As PixelFormat, ByVal BytesPerPixel As Integer, ByVal Area As Rectangle) As Byte()
        Dim rowLength As Integer = Area.Width * BytesPerPixel
        Dim data(rowLength * Area.Height - 1) As Byte
        Dim bd As BitmapData = Image.LockBits(Area, ImageLockMode.ReadOnly, PixelFormat)
        Try
            For y As Integer = 0 To Area.Height - 1
                Marshal.Copy(New IntPtr(bd.Scan0.ToInt64 + CLng(y) * bd.Stride), data, y * rowLength, rowLength)
            Next
        Finally
            Image.UnlockBits(bd)
        End Try
        Return data
    End Function

    ''' <summary>
    ''' Writes rows as GetDataBytes gives them into the whole of a bitmap.
    ''' </summary>
    Public Shared Sub SetDataBytes(ByVal Image As Bitmap, ByVal Data As Byte(), ByVal PixelFormat As PixelFormat, ByVal BytesPerPixel As Integer)
        Dim rowLength As Integer = Image.Width * BytesPerPixel
        Dim bd As BitmapData = Image.LockBits(New Rectangle(0, 0, Image.Width, Image.Height), ImageLockMode.WriteOnly, PixelFormat)
        Try
            For y As Integer = 0 To Image.Height - 1
                Marshal.Copy(Data, y * rowLength, New IntPtr(bd.Scan0.ToInt64 + CLng(y) * bd.Stride), rowLength)
            Next
        Finally
            Image.UnlockBits(bd)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the rest of Source into Target.
    ''' </summary>
    Public Shared Sub CopyStream(ByVal Target As Stream, ByVal Source As Stream)
        Source.CopyTo(Target)
    End Sub

    ''' <summary>
    ''' The newest file layout, the highest FileVersion.
    ''' </summary>
    Public Shared Function GetLatestVersion(ByVal Version As PanomorphBitmap.FileVersion) As PanomorphBitmap.FileVersion
        Return [Enum].GetValues(GetType(PanomorphBitmap.FileVersion)).Cast(Of PanomorphBitmap.FileVersion).Max()
    End Function

End Class
End Namespace
