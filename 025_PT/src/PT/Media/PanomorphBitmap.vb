' Holds a panomorph picture as an array of bitmap tiles, together with a Unicode data string and
' the overall width and height. The tiles are square slices, TotalWidth on a side, cut from the
' top, and the last slice may be shorter. Instances come either from the stream and path
' constructors, which parse the container format in Initialize, or from the shared factories,
' which cut up or adopt bitmaps already in memory. ToStream writes only the version 2 layout:
' ASCII marker, Int32 header length, version byte, width, height, tile count byte, one Int64
' length per tile, the data string, then the encoded tiles back to back. Disposing the instance
' disposes every tile it holds.
Imports System.Drawing.Drawing2D
Imports System.Collections.Generic
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Text
Imports System.Runtime.InteropServices

Namespace PT.Media
''' <summary>
''' Exposed to COM under the three identifiers below. Members that take or return Bitmap or Stream
''' are hidden from COM with ComVisible(False); members such as ToFile, TotalWidth and Data stay
''' visible.
''' </summary>
<ComClass(PanomorphBitmap.ClassId, PanomorphBitmap.InterfaceId, PanomorphBitmap.EventsId)> _
Public Class PanomorphBitmap
    Inherits Object
    Implements IDisposable

    ''' <summary>
    ''' These are fixed COM identifiers, so changing any of them detaches clients that registered
    ''' against the old values.
    ''' </summary>
    Public Const ClassId As String = "7535F842-1149-4AC5-AAE3-7E59F25DD8FB"
    Public Const InterfaceId As String = "4060F35E-CE23-40EA-9634-95D4DBF9D823"
    Public Const EventsId As String = "DD8AEA5A-36ED-444B-B568-9F9150044D2B"
    ''' <summary>
    ''' Marker of the single-file layout, six characters long. Initialize reads exactly this many
    ''' bytes first, so both markers must be told apart within those six bytes.
    ''' </summary>
    Private Const mcHeaderIndicator As String = "PTPANO"
    ''' <summary>
    ''' Marker of the layouts that carry a version byte. Its seventh letter falls outside the first
    ''' six-byte read, so Initialize consumes it separately before reading the header length.
    ''' </summary>
    Private Const mcHeaderIndicatorVersion1 As String = "PTMORPH"
    ''' <summary>
    ''' These values are what gets written as the version byte. LatestVersion itself is never
    ''' written, because ToStream resolves it first. Only MultiFilev2 can be written, while
    ''' Initialize reads SingleFile, MultiFile and MultiFilev2.
    ''' </summary>
    Public Enum FileVersion As Int32
        LatestVersion = -1
        SingleFile = 0
        MultiFile = 1
        MultiFilev2 = 2
    End Enum
    ''' <summary>
    ''' Tiles in top-to-bottom order. This instance owns them and FreeResources disposes them,
    ''' including an array handed in through FromImages.
    ''' </summary>
    Private mImages As Bitmap() = Nothing
    ''' <summary>
    ''' Free-form text, stored as UTF-16 (two bytes per character) between the tile lengths and the
    ''' image bytes.
    ''' </summary>
    Private mData As String = ""
    ''' <summary>
    ''' Overall picture size. The tile side equals TotalWidth, so TotalHeight divided by TotalWidth,
    ''' rounded up, gives the tile count after any recut.
    ''' </summary>
    Private mintTotalHeight As Int32 = 0
    Private mintTotalWidth As Int32 = 0

    ''' <summary>
    ''' Parses a container from the stream's current position. PixelFormat is the format every
    ''' decoded tile of versions 1 and 2 is redrawn into; the single-file layout keeps the decoded
    ''' image's own format.
    ''' </summary>
    Public Sub New(ByVal stream As Stream, Optional ByVal PixelFormat As System.Drawing.Imaging.PixelFormat = Imaging.PixelFormat.Format24bppRgb)
        MyBase.new()
        Call Initialize(stream, PixelFormat)
    End Sub
    ''' <summary>
    ''' Opens the file read-only and closes it once Initialize returns. Every tile has been copied
    ''' into a new bitmap by then, so no tile keeps the file open.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, Optional ByVal PixelFormat As System.Drawing.Imaging.PixelFormat = Imaging.PixelFormat.Format24bppRgb)
        MyBase.new()
        Dim objInputStream As FileStream = Nothing
        Try
            objInputStream = New FileStream(FilePath, FileMode.Open, FileAccess.Read)
            Call Initialize(objInputStream, PixelFormat)
        Catch ex As Exception
            Throw ex
        Finally
            If objInputStream IsNot Nothing Then
                objInputStream.Close()
                objInputStream.Dispose()
            End If
            objInputStream = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Used by the shared factories, which fill the fields directly instead of parsing a stream.
    ''' </summary>
    Private Sub New()
        MyBase.new()
    End Sub


    Public ReadOnly Property TotalHeight() As Int32
        Get
            Return mintTotalHeight
        End Get
    End Property
    Public ReadOnly Property TotalWidth() As Int32
        Get
            Return mintTotalWidth
        End Get
    End Property
    Public ReadOnly Property Data() As String
        Get
            Return mData
        End Get
    End Property
    ''' <summary>
    ''' Returns the instance's own array, so any tile taken from it is disposed together with this
    ''' instance.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public ReadOnly Property Images() As Bitmap()
        Get
            Return mImages
        End Get
    End Property
    ''' <summary>
    ''' Marked obsolete as an error, so any reference to it fails to compile; it always returns
    ''' Nothing.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False), Obsolete("Do Not Use.  Use Images property instead", True)> _
    Public ReadOnly Property Image() As Bitmap
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Writes the container at the stream's current position. Nothing is written when the stream is
    ''' Nothing, when there are no tiles, or when the resolved version is anything but MultiFilev2.
    ''' Tiles are encoded into a memory stream first, because the length of each tile must come
    ''' before the image bytes.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Sub ToStream(ByVal stream As Stream, _
                        ByVal Format As IRenviDex.ImageFormat, _
                        Optional ByVal JPGQuality As Int32 = 100, _
                        Optional ByVal PixelFormat As System.Drawing.Imaging.PixelFormat = Nothing, _
                        Optional ByVal Version As FileVersion = FileVersion.LatestVersion)
        If stream Is Nothing Then Exit Sub
        If Images Is Nothing Then Exit Sub
        If Images.Length <= 0 Then Exit Sub
        Dim blnIsJPEG As Boolean = False
        Dim intFileHeaderLength As Int32 = 0
        Dim msDataStream As MemoryStream = Nothing
        Dim strFileHeaderIndicator As String = mcHeaderIndicator
        Try
            'If version is for latest then...
            If Version = FileVersion.LatestVersion Then
                'update the version to latest
                Version = HelperFunctions.GetLatestVersion(Version)
            End If

            'Determine what version that we should use to save
            Select Case Version
                ' The two older layouts leave the stream untouched and return without raising an
                ' error.
                Case FileVersion.SingleFile
                    'No longer supported
                    Exit Sub
                Case FileVersion.MultiFile
                    'No longer supported
                    Exit Sub
                ' Any other version, including the one resolved from LatestVersion, reaches the
                ' second Select. That Select writes only MultiFilev2, so any other value falls
                ' through and writes nothing.
                Case Else
                    'If the requested pixelformat is undefined, 
                    'then use the original image's pixel format
                    If PixelFormat = Nothing Then PixelFormat = Images(0).PixelFormat


                    'Get the data string as bytes
                    Dim b_Data() As Byte = System.Text.UnicodeEncoding.Unicode.GetBytes(mData)

                    ' The names are crossed here: intWidth holds TotalHeight and intHeight holds
                    ' TotalWidth. intHeight is written first, so the stream carries the width
                    ' before the height, which is the order Initialize reads them in.
                    Dim b_Header() As Byte = Nothing, _
                        b_Version As Byte = 0, _
                        intWidth As Integer = TotalHeight, _
                        intHeight As Integer = TotalWidth, _
                        intNumberOfImages As Byte = 0, _
                        lstTiles() As Bitmap = Nothing, _
                        b_FileHeaderLengthInBytes() As Byte = Nothing, _
                        lstLengths As List(Of Long) = Nothing, _
                        b_DataLengths() As Byte = Nothing, _
                        imfFormat As Imaging.ImageFormat = Imaging.ImageFormat.Bmp

                    'Convert the desired stream format
                    Select Case Format
                        ' A format value not listed below keeps the Bmp default set above.
                        Case IRenviDex.ImageFormat.BMP
                            imfFormat = Imaging.ImageFormat.Bmp
                        Case IRenviDex.ImageFormat.EMF
                            imfFormat = Imaging.ImageFormat.Emf
                        Case IRenviDex.ImageFormat.GIF
                            imfFormat = Imaging.ImageFormat.Gif
                        Case IRenviDex.ImageFormat.ICON
                            imfFormat = Imaging.ImageFormat.Icon
                        ' JPEG is the only format saved through an explicit encoder, which is what
                        ' lets JPGQuality (0 to 100) take effect.
                        Case IRenviDex.ImageFormat.JPEG
                            imfFormat = Imaging.ImageFormat.Jpeg
                            blnIsJPEG = True
                        Case IRenviDex.ImageFormat.PNG
                            imfFormat = Imaging.ImageFormat.Png
                        Case IRenviDex.ImageFormat.TIFF
                            imfFormat = Imaging.ImageFormat.Tiff
                        Case IRenviDex.ImageFormat.WMF
                            imfFormat = Imaging.ImageFormat.Wmf
                    End Select

                    Select Case Version
                        Case FileVersion.SingleFile
                            'No longer supported
                            Exit Sub
                        Case FileVersion.MultiFile
                            'No longer supported
                            Exit Sub
                        ' The header length counts every byte before the first image: marker 7,
                        ' length 4, version 1, count 1, 8 per tile, the data bytes, then width 4
                        ' and height 4. For 3 tiles and a two-character data string this is
                        ' 7+4+1+1+24+4+8 = 49. Initialize subtracts the same pieces to get back
                        ' the 4 data bytes.
                        Case FileVersion.MultiFilev2
                            'update the header and file marker indicator to include the version number
                            strFileHeaderIndicator = mcHeaderIndicatorVersion1


                            'Get the header as bytes
                            b_Header = System.Text.ASCIIEncoding.ASCII.GetBytes(strFileHeaderIndicator)
                            'Define the version
                            b_Version = Byte.Parse(Version)

                            'Define the Number Of Images In The File
                            ' The count is one byte: past 255 tiles, runs of square tiles are
                            ' stored stacked as one, and the reader recuts them.
                            lstTiles = StackTiles(Me.Images)
                            ' The Integer-to-Byte conversion fits, because StackTiles returns at
                            ' most 255 entries. Images is known to be non-empty at this point, so
                            ' the count is always between 1 and 255.
                            intNumberOfImages = lstTiles.Length

                            'Determine the length (in bytes) of the file header, which includes 
                            '   the header, version, header length, number of images in file, and all data string info
                            '   and each individual image's byte length
                            intFileHeaderLength = b_Header.Length + _
                                             Marshal.SizeOf(intFileHeaderLength.GetType) + _
                                             Marshal.SizeOf(b_Version.GetType) + _
                                             Marshal.SizeOf(intNumberOfImages.GetType) + _
                                             (Marshal.SizeOf(GetType(Long)) * intNumberOfImages) + _
                                             b_Data.Length
                            'Include the width and height into file header length information
                            intFileHeaderLength += (Marshal.SizeOf(intWidth.GetType) + Marshal.SizeOf(intHeight.GetType))

                            'Define the file header length as bytes to output to the stream
                            b_FileHeaderLengthInBytes = System.BitConverter.GetBytes(intFileHeaderLength)

                            ' Holds all encoded tiles so their lengths are known before the header
                            ' is written; it is disposed in the Finally block.
                            msDataStream = New MemoryStream
                            lstLengths = New List(Of Long)

                            For i As Integer = 0 To intNumberOfImages - 1
                                If blnIsJPEG Then
                                    'Instantiate a jpeg encoder parameter with quality
                                    Dim encPram As New EncoderParameter(Imaging.Encoder.Quality, CLng(JPGQuality))
                                    'Define the jpeg image info to create the parameters
                                    Dim codInfo As ImageCodecInfo = GetEncoderInfo("image/jpeg")
                                    'Create a new Encoder parameter array based on the size of the encoder parameters          
                                    Dim Params As New EncoderParameters(1)

                                    'set Encoder parameter array
                                    Params.Param(0) = encPram

                                    ' Each Save appends to the same memory stream, so the tiles
                                    ' end up back to back in tile order.
                                    Call lstTiles(i).Save(msDataStream, codInfo, Params)
                                Else
                                    Call lstTiles(i).Save(msDataStream, imfFormat)
                                End If

                                ' A tile's length is the stream position minus the sum of the
                                ' lengths already recorded. For example, with saves ending at
                                ' positions 1000 and 2500, the list becomes 1000, then 2500 - 1000
                                ' = 1500.
                                Dim lngLen As Int64 = 0
                                For Each objLength As Int64 In lstLengths
                                    lngLen += objLength
                                Next
                                lngLen = msDataStream.Position - lngLen
                                lstLengths.Add(lngLen)

                            Next


                            ' Starts from an empty array so that each tile's eight-byte length, in
                            ' BitConverter's byte order, is appended in the same order as the
                            ' tiles.
                            ReDim b_DataLengths(-1)
                            For i As Int32 = 0 To lstLengths.Count - 1
                                b_DataLengths = b_DataLengths.Concat(System.BitConverter.GetBytes(lstLengths(i))).ToArray
                            Next

                            'write header to stream
                            stream.Write(b_Header, 0, b_Header.Length)
                            ' The header length is written as four BitConverter bytes, the form
                            ' Initialize decodes with ToInt32.
                            stream.Write(b_FileHeaderLengthInBytes, 0, b_FileHeaderLengthInBytes.Length)
                            ' The version byte follows the header length, and Initialize reads it
                            ' from that position.
                            stream.WriteByte(b_Version)

                            'write width and height to stream
                            If Version = FileVersion.MultiFilev2 Then
                                'Write the width of the file to the stream
                                stream.Write(System.BitConverter.GetBytes(intHeight), 0, System.BitConverter.GetBytes(intHeight).Length)
                                'Write the height of the file to the stream
                                stream.Write(System.BitConverter.GetBytes(intWidth), 0, System.BitConverter.GetBytes(intWidth).Length)
                            End If

                            'write the total number of images to the stream
                            stream.WriteByte(intNumberOfImages)
                            'write the individual lengths of each image to the stream
                            stream.Write(b_DataLengths, 0, b_DataLengths.Length)
                            'write the data string as bytes to stream
                            stream.Write(b_Data, 0, b_Data.Length)

                            'seek to the beginning of the data image stream
                            msDataStream.Seek(0, SeekOrigin.Begin)
                            'Then copy the data in the image stream to the output stream
                            Call HelperFunctions.CopyStream(stream, msDataStream)
                            ' When there are 255 tiles or fewer, StackTiles returns Images itself,
                            ' and those bitmaps belong to this instance. Only stacked bitmaps
                            ' created for this write are disposed here.
                            If lstTiles IsNot Me.Images Then Array.ForEach(lstTiles, Sub(b) b.Dispose())

                    End Select

            End Select

        Catch ex As Exception
            Throw ex
        Finally
            ' The memory copy of the encoded tiles is released on every path, including after an
            ' exception.
            If msDataStream IsNot Nothing Then msDataStream.Dispose()
            msDataStream = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Writes the file in the latest layout and returns whether the file exists afterwards. An
    ''' existing file is deleted first when Overwrite is True; otherwise the method returns False
    ''' and leaves the file as it was. If writing throws, the partly written file is closed and
    ''' deleted before the exception is rethrown.
    ''' </summary>
    Public Function ToFile(ByVal FilePath As String, _
                           ByVal Format As IRenviDex.ImageFormat, _
                           Optional ByVal Overwrite As Boolean = True, _
                           Optional ByVal JPGQuality As Int32 = 100, _
                           Optional ByVal PixelFormat As IRenviDex.PixelFormat = IRenviDex.PixelFormat.DontCare) As Boolean
        ' An empty path throws here, whereas FromImageFile returns Nothing for the same input.
        If String.IsNullOrEmpty(FilePath) Then
            Throw New ArgumentException("FilePath argument is empty", "FilePath")
        Else
            If IO.File.Exists(FilePath) Then
                If Overwrite Then
                    IO.File.Delete(FilePath)
                End If
            End If
            ' If the file is still present here, Overwrite was False, so nothing is written.
            If IO.File.Exists(FilePath) Then Return False
            Dim objOutputStream As FileStream = Nothing
            Try
                objOutputStream = New FileStream(FilePath, FileMode.Create, FileAccess.ReadWrite)
                Call ToStream(objOutputStream, Format, JPGQuality, _
                              PixelFormat:=PixelFormat, Version:=FileVersion.LatestVersion)
            Catch ex As Exception
                ' The stream is closed before the delete below, so the file is no longer held open
                ' by this handle when it is removed.
                If objOutputStream IsNot Nothing Then
                    objOutputStream.Close()
                    objOutputStream.Dispose()
                End If
                objOutputStream = Nothing
                If IO.File.Exists(FilePath) Then
                    IO.File.Delete(FilePath)
                End If
                Throw ex
            Finally
                ' This also runs after the Catch block, where the stream was already set to
                ' Nothing, so it is closed only once.
                If objOutputStream IsNot Nothing Then
                    objOutputStream.Close()
                    objOutputStream.Dispose()
                End If
                objOutputStream = Nothing
            End Try
        End If
        Return IO.File.Exists(FilePath)
    End Function

    ''' <summary>
    ''' Cuts the bitmap into TotalWidth-square tiles from the top, copying the pixels, so the caller
    ''' keeps ownership of Image. For a 100 by 250 image, 250/100 rounded up gives 3 tiles. The
    ''' third tile starts at y 200; its bottom, 300, exceeds 250 by 50, so it is shortened to 50
    ''' rows.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function FromImage(ByVal Image As Bitmap, ByVal Data As String) As PanomorphBitmap
        Dim objImage As PanomorphBitmap = New PanomorphBitmap()

        objImage.mData = Data
        objImage.mintTotalHeight = Image.Height
        objImage.mintTotalWidth = Image.Width
        objImage.mImages = New Bitmap(Math.Ceiling(objImage.mintTotalHeight / objImage.mintTotalWidth) - 1) {}
        For i As Int32 = 0 To objImage.mImages.Length - 1
            Dim rctSrc As New Rectangle(0, objImage.mintTotalWidth * i, objImage.mintTotalWidth, objImage.mintTotalWidth)
            If rctSrc.Bottom > objImage.mintTotalHeight Then
                rctSrc.Height -= rctSrc.Bottom - Image.Height
            End If
            ' Bytes per pixel come from the pixel format's bit size: 24 bits gives 3, for example.
            ' The same value is used to write the copy, whose format matches the source.
            Dim Scan0Bytes() As Byte = HelperFunctions.GetDataBytes(Image, Image.PixelFormat, System.Drawing.Image.GetPixelFormatSize(Image.PixelFormat) / 8, rctSrc)
            Dim objBmp As Bitmap = New Bitmap(rctSrc.Width, rctSrc.Height, Image.PixelFormat)
            HelperFunctions.SetDataBytes(objBmp, Scan0Bytes, objBmp.PixelFormat, System.Drawing.Image.GetPixelFormatSize(objBmp.PixelFormat) / 8)
            objImage.mImages(i) = objBmp
        Next

        Return objImage
    End Function
    ''' <summary>
    ''' Adopts the given array without copying it. TotalHeight is the sum of the tile heights and
    ''' TotalWidth is the width of the last tile. Because the array becomes this instance's tiles,
    ''' disposing the result also disposes the caller's bitmaps. An empty array leaves both sizes at
    ''' 0.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function FromImages(ByVal Images As Bitmap(), ByVal Data As String) As PanomorphBitmap
        Dim objNewImage As PanomorphBitmap = New PanomorphBitmap
        objNewImage.mData = Data
        objNewImage.mintTotalHeight = 0
        objNewImage.mintTotalWidth = 0
        For Each objImage As Bitmap In Images
            objNewImage.mintTotalHeight += objImage.Height
            objNewImage.mintTotalWidth = objImage.Width
        Next
        objNewImage.mImages = Images
        Return objNewImage
    End Function
    ''' <summary>
    ''' Decodes the stream as an ordinary image, not as a container. The decoded bitmap is disposed
    ''' once FromImage has copied its pixels into tiles.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function FromStream(ByVal ImageStream As Stream, ByVal Data As String) As PanomorphBitmap
        Dim objImage As Bitmap = New Bitmap(ImageStream)
        Try
            Return FromImage(objImage, Data)
        Catch ex As Exception
            Throw ex
        Finally
            If objImage IsNot Nothing Then
                objImage.Dispose()
            End If
            objImage = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing for an empty path or a file that does not exist instead of throwing. The
    ''' file is closed after the tiles have been copied.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Function FromImageFile(ByVal ImageFilePath As String, ByVal Data As String) As PanomorphBitmap
        If String.IsNullOrEmpty(ImageFilePath) Then Return Nothing
        If Not System.IO.File.Exists(ImageFilePath) Then Return Nothing
        Dim objStream As FileStream = Nothing
        Try
            objStream = New FileStream(ImageFilePath, FileMode.Open, FileAccess.Read)
            Return FromStream(objStream, Data)
        Catch ex As Exception
            Throw ex
        Finally
            If objStream IsNot Nothing Then
                objStream.Close()
                objStream.Dispose()
            End If
            objStream = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The tiles as stored: themselves up to 255, else consecutive tiles drawn one under another
    ''' in as few runs as keep the count within 255.
    ''' </summary>
    Private Shared Function StackTiles(ByVal Tiles As Bitmap()) As Bitmap()
        ' Up to 255 tiles, the input array itself is returned. ToStream recognises this by
        ' reference and so does not dispose the instance's tiles.
        If Tiles.Length <= Byte.MaxValue Then Return Tiles
        ' Tiles per run is the count divided by 255, rounded up. For example, 600 tiles give 3 per
        ' run and 200 runs, and 256 tiles give 2 per run and 128 runs. The last run can be shorter
        ' than the others.
        Dim perRun As Integer = CInt(Math.Ceiling(Tiles.Length / Byte.MaxValue))
        Dim runs As New List(Of Bitmap)
        For first As Integer = 0 To Tiles.Length - 1 Step perRun
            Dim run() As Bitmap = Tiles.Skip(first).Take(perRun).ToArray
            ' Each stacked bitmap takes the first tile's width and pixel format, and its height is
            ' the combined height of every tile in the run.
            Dim stacked As New Bitmap(run(0).Width, run.Sum(Function(b) b.Height), run(0).PixelFormat)
            Using g As Graphics = Graphics.FromImage(stacked)
                Dim y As Integer = 0
                For Each b As Bitmap In run
                    ' Tiles are drawn at their native size, each one directly below the previous
                    ' one.
                    g.DrawImageUnscaled(b, 0, y)
                    y += b.Height
                Next
            End Using
            runs.Add(stacked)
        Next
        Return runs.ToArray
    End Function
    ''' <summary>
    ''' Searches the installed encoders linearly by MIME type and returns Nothing when none matches.
    ''' </summary>
    Private Shared Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing
    End Function
    ''' <summary>
    ''' Reads the marker, the header length and then, for the versioned layouts, the version, size,
    ''' tile lengths, data string and tile images, in that fixed order, since each read starts where
    ''' the previous one ended. An unknown marker or version byte raises ArgumentException.
    ''' </summary>
    Private Sub Initialize(ByVal stream As Stream, Optional ByVal PixelFormat As System.Drawing.Imaging.PixelFormat = Imaging.PixelFormat.Format24bppRgb)
        Dim bytTempData() As Byte = Nothing
        Dim versionInt32 As Int32 = Nothing

        'Define a default version
        Dim Version As PanomorphBitmap.FileVersion = FileVersion.SingleFile

        'Get the header (just enough data to start)
        bytTempData = New [Byte](mcHeaderIndicator.Length - 1) {}
        ' Six bytes are read whichever marker is present. They equal PTPANO for the single-file
        ' layout or the first six letters of PTMORPH for the versioned layouts.
        stream.Read(bytTempData, 0, bytTempData.Length)

        'Set the header and version
        If System.Text.ASCIIEncoding.ASCII.GetString(bytTempData) = mcHeaderIndicator Then
            ' At this point Version records only which marker family was seen. The real version
            ' byte is read after the header length.
            Version = FileVersion.SingleFile
        ElseIf System.Text.ASCIIEncoding.ASCII.GetString(bytTempData) = mcHeaderIndicatorVersion1.Substring(0, bytTempData.Length) Then
            'Set the version byte position to the current (currently version 1 and higher)
            Version = FileVersion.MultiFile

            'Add the byte position of version to the integer position (versions 1 and higher)
            versionInt32 = stream.ReadByte()
        Else
            'UnSupported file type or is corrupt
            'UNKNOWN VERSION >>> CANNOT READ
            Throw New ArgumentException("Data does not contain panomorph image data.")
        End If

        'Read the file header length
        bytTempData = New [Byte](Marshal.SizeOf(GetType(Int32)) - 1) {}
        ' For the PTMORPH family, the marker's seventh letter has already been consumed by the
        ' ReadByte above, so both layouts now stand at their four-byte header length.
        stream.Read(bytTempData, 0, bytTempData.Length)

        'get full file header and length
        Dim fileHeaderLength As Int32 = System.BitConverter.ToInt32(bytTempData, 0)
        Select Case Version
            Case FileVersion.SingleFile
                ' The single-file layout is marker (6), header length (4), data string, then one
                ' image filling the rest of the stream. The data therefore takes whatever the
                ' header length leaves after those 10 bytes.
                Dim DataSize As Int32 = fileHeaderLength - bytTempData.Length - mcHeaderIndicator.Length
                Call CheckLength(stream, DataSize)
                bytTempData = New Byte(DataSize - 1) {}
                stream.Read(bytTempData, 0, bytTempData.Length)
                mData = System.Text.UnicodeEncoding.Unicode.GetString(bytTempData)

                ' The image is everything from the end of the header to the end of the stream,
                ' which requires a stream that reports its Length.
                Call CheckLength(stream, stream.Length - fileHeaderLength)
                bytTempData = New Byte(stream.Length - fileHeaderLength - 1) {}
                stream.Read(bytTempData, 0, bytTempData.Length)
                Using objImage As New MemoryStream(bytTempData)
                    Using singleImage As New Bitmap(objImage)
                        mintTotalHeight = singleImage.Height
                        mintTotalWidth = singleImage.Width
                        Dim i As Int32 = 0
                        ' Slices the image into squares the same way FromImage does, shortening
                        ' the last tile when the height is not a multiple of the width.
                        Me.mImages = New Bitmap((Math.Ceiling(mintTotalHeight / mintTotalWidth) - 1)) {}

                        For i = 0 To Me.mImages.Length - 1
                            Dim rect As New Rectangle(0, mintTotalWidth * i, mintTotalWidth, mintTotalWidth)
                            If (rect.Bottom > Me.mintTotalHeight) Then
                                rect.Height = rect.Height - (rect.Bottom - singleImage.Height)
                            End If

                            Dim tileBytes() As Byte = HelperFunctions.GetDataBytes(singleImage, singleImage.PixelFormat, System.Drawing.Image.GetPixelFormatSize(singleImage.PixelFormat) / 8, rect)

                            Dim dst As New Bitmap(rect.Width, rect.Height, singleImage.PixelFormat)
                            HelperFunctions.SetDataBytes(dst, tileBytes, dst.PixelFormat, System.Drawing.Image.GetPixelFormatSize(dst.PixelFormat) / 8)
                            Me.mImages(i) = dst
                        Next
                    End Using
                End Using
            Case FileVersion.MultiFile
                ' The real version byte. Only 1 and 2 are accepted; anything else, including the
                ' -1 returned at end of stream, is rejected as newer than known.
                Version = stream.ReadByte
                Select Case Version
                    Case FileVersion.MultiFile, FileVersion.MultiFilev2
                        Dim intWidth As Int32 = 0, _
                            intHeight As Int32 = 0
                        ' Only version 2 stores a size, written as the width followed by the
                        ' height.
                        If Version = FileVersion.MultiFilev2 Then
                            'Get the "width" from the new file array -- it is an 32-bit (4 byte) value
                            bytTempData = New Byte(Marshal.SizeOf(GetType(Int32)) - 1) {}
                            stream.Read(bytTempData, 0, bytTempData.Length)
                            intWidth = System.BitConverter.ToInt32(bytTempData, 0)
                            'Get the "height" from the new file array -- it is an 32-bit (4 byte) value
                            bytTempData = New Byte(Marshal.SizeOf(GetType(Int32)) - 1) {}
                            stream.Read(bytTempData, 0, bytTempData.Length)
                            intHeight = System.BitConverter.ToInt32(bytTempData, 0)
                        End If


                        'Get the number of images that exists
                        Dim intNumImages As Int32 = stream.ReadByte
                        ' The image count is one byte, so there are at most 255 images, and each
                        ' has an eight-byte length read in order.
                        Dim lstLengths As List(Of Long) = New List(Of Long)


                        For bytPos As Integer = 0 To intNumImages - 1
                            'Get the next bytes that is the data length of currently estimated image
                            bytTempData = New Byte(Marshal.SizeOf(GetType(Long)) - 1) {}
                            stream.Read(bytTempData, 0, bytTempData.Length)
                            lstLengths.Add(System.BitConverter.ToInt64(bytTempData, 0))

                        Next

                        ' The data length is the header length minus marker (7), header length
                        ' (4), version (1), count (1) and 8 per image, and for version 2 a further
                        ' 8 for width and height. With the 49-byte example for three images, this
                        ' leaves 49-7-4-1-1-24-8 = 4 bytes.
                        Dim DataLength As Int32 = fileHeaderLength - mcHeaderIndicatorVersion1.Length - Marshal.SizeOf(GetType(Int32)) - 1 - 1 - (intNumImages * Marshal.SizeOf(GetType(Long)))
                        If Version = FileVersion.MultiFilev2 Then DataLength -= Marshal.SizeOf(GetType(Int32)) * 2
                        ' CheckLength rejects a negative size, or on seekable streams a size
                        ' larger than what remains, before any buffer is allocated.
                        Call CheckLength(stream, DataLength)
                        bytTempData = New Byte(DataLength - 1) {}
                        stream.Read(bytTempData, 0, bytTempData.Length)
                        mData = System.Text.UnicodeEncoding.Unicode.GetString(bytTempData)

                        ' Version 1 carries no size, and in version 2 a size of zero or less is
                        ' ignored; in both cases the size is taken from the tiles below.
                        If intHeight > 0 And intWidth > 0 Then
                            mintTotalHeight = intHeight
                            mintTotalWidth = intWidth
                        End If

                        Dim i As Int32 = 0
                        Me.mImages = New Bitmap(intNumImages - 1) {}

                        Dim intTotalHeight As Int32 = 0
                        For bytPos As Integer = 0 To intNumImages - 1
                            ' Each stored length is checked before its buffer is allocated and
                            ' read.
                            Call CheckLength(stream, lstLengths(bytPos))
                            bytTempData = New Byte(lstLengths(bytPos) - 1) {}
                            stream.Read(bytTempData, 0, bytTempData.Length)

                            Using objImage As New MemoryStream(bytTempData)
                                Using singleImage As New Bitmap(objImage)
                                    ' Each tile is redrawn into a new bitmap of the requested
                                    ' pixel format. All tiles therefore share one format
                                    ' regardless of how they were encoded, and the decoded bitmap
                                    ' with its buffer can be released.
                                    Dim NewBitmap As New Bitmap(singleImage.Width, singleImage.Height, PixelFormat)
                                    Using NewBitmapGraphic As Graphics = Drawing.Graphics.FromImage(NewBitmap)
                                        NewBitmapGraphic.CompositingQuality = CompositingQuality.HighQuality
                                        NewBitmapGraphic.InterpolationMode = InterpolationMode.HighQualityBicubic
                                        NewBitmapGraphic.SmoothingMode = SmoothingMode.HighQuality
                                        NewBitmapGraphic.DrawImage(singleImage, 0, 0)
                                    End Using
                                    Me.mImages(bytPos) = NewBitmap
                                    intTotalHeight += NewBitmap.Height
                                    ' Without a stored width, the first tile's width becomes the
                                    ' total width.
                                    If Me.mintTotalWidth <= 0 Then
                                        Me.mintTotalWidth = NewBitmap.Width
                                    End If
                                End Using
                            End Using
                            ' A full collection after each tile reclaims the decoded image's
                            ' buffers before the next image is read.
                            System.GC.Collect()
                        Next

                        ' Without a stored height, the summed tile heights become the total
                        ' height.
                        If Me.mintTotalHeight <= 0 Then
                            Me.mintTotalHeight = intTotalHeight
                        End If

                        'If we need to rearrange the image...
                        If Version = FileVersion.MultiFile OrElse Me.mImages.Length < Math.Ceiling(Me.mintTotalHeight / Me.mintTotalWidth) OrElse (Me.mImages.Length > 0 AndAlso Me.mImages(0).Height < Math.Min(Me.mintTotalWidth, Me.mintTotalHeight)) Then
                            ' Version 1 tiles may have any heights, version 2 tiles may be stacked
                            ' runs of squares, and a blended pipe's top tile holds only the rows
                            ' left above its squares. They are drawn one under another into a
                            ' single image of the full size, then recut into TotalWidth-square tiles.
                            Using objNewImage As New Bitmap(mintTotalWidth, mintTotalHeight, PixelFormat)
                                ' As an example, 600 squares stacked 3 per run arrive as 200 tiles
                                ' of triple height. Since 200 is less than the 600 squares the
                                ' size calls for, the recut runs.
                                Using objGraphics As Graphics = Drawing.Graphics.FromImage(objNewImage)
                                    objGraphics.CompositingQuality = CompositingQuality.HighQuality
                                    objGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                                    objGraphics.SmoothingMode = SmoothingMode.HighQuality
                                    Dim intPosY As Int32 = 0
                                    'Then for each image in the array (x = 0 to last image)...
                                    For x = 0 To Me.mImages.Length - 1
                                        ' Each tile is drawn at the running y offset, so the
                                        ' combined image matches the stored top-to-bottom order.
                                        Call objGraphics.DrawImage(Me.mImages(x), New Point(0, intPosY))
                                        intPosY += Me.mImages(x).Height
                                        ' The tiles read are disposed as soon as they are
                                        ' drawn, since the array is replaced by the recut tiles
                                        ' below.
                                        Call Me.mImages(x).Dispose()
                                        Me.mImages(x) = Nothing
                                    Next
                                End Using
                                ' Slices the combined image exactly as FromImage does, so the
                                ' final tiles are TotalWidth squares with a possibly shorter last
                                ' tile.
                                Me.mImages = New Bitmap(Math.Ceiling(Me.mintTotalHeight / Me.mintTotalWidth) - 1) {}
                                For i = 0 To Me.mImages.Length - 1
                                    Dim rect As New Rectangle(0, Me.mintTotalWidth * i, Me.mintTotalWidth, Me.mintTotalWidth)
                                    If (rect.Bottom > Me.mintTotalHeight) Then
                                        rect.Height = rect.Height - (rect.Bottom - objNewImage.Height)
                                    End If

                                    Dim tileBytes() As Byte = HelperFunctions.GetDataBytes(objNewImage, objNewImage.PixelFormat, System.Drawing.Image.GetPixelFormatSize(objNewImage.PixelFormat) / 8, rect)

                                    Dim dst As New Bitmap(rect.Width, rect.Height, objNewImage.PixelFormat)
                                    HelperFunctions.SetDataBytes(dst, tileBytes, dst.PixelFormat, System.Drawing.Image.GetPixelFormatSize(dst.PixelFormat) / 8)
                                    Me.mImages(i) = dst
                                Next
                            End Using
                        End If

                    Case Else
                        ' Rejects any version byte other than 1 or 2.
                        Throw New ArgumentException("Data contains panomorph image data that is newer than known.")
                End Select

            Case Else
                Throw New ArgumentException("Data contains panomorph image data that is newer than known.")
        End Select
    End Sub
    ''' <summary>
    ''' Throws for a negative length. On a seekable stream it also throws for a length beyond the
    ''' bytes that remain; on a non-seekable stream only the sign is checked.
    ''' </summary>
    Private Shared Sub CheckLength(ByVal stream As Stream, ByVal length As Int64)
        If length < 0 OrElse (stream.CanSeek AndAlso length > stream.Length - stream.Position) Then
            Throw New ArgumentException("Data contains corrupt panomorph image data.")
        End If
    End Sub
    ''' <summary>
    ''' With Managed True, disposes each tile and clears the array, so Images returns Nothing
    ''' afterwards. With False it does nothing.
    ''' </summary>
    Private Sub FreeResources(ByVal Managed As Boolean)
        If Managed Then
            If mImages IsNot Nothing Then
                For i As Int32 = 0 To mImages.Length - 1
                    If mImages(i) IsNot Nothing Then mImages(i).Dispose()
                    mImages(i) = Nothing
                Next
            End If
            mImages = Nothing
        End If
    End Sub

#Region " IDisposable Support "
    ' To detect redundant calls
    Private disposedValue As Boolean
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The release runs only once; later calls find disposedValue set and skip it.
        If Not Me.disposedValue Then
            If disposing Then
                Call FreeResources(True)
            End If
            Call FreeResources(False)
        End If
        Me.disposedValue = True
    End Sub
    ''' <summary>
    ''' Dispose(True) releases every tile, which ends the usefulness of this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
End Namespace
