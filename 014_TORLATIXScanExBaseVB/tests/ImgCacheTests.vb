' Checks clsImgCache against three image sources: separate PNG files, one shared stream holding
' the images back to back, and an IPF film built here as a small RIFF file. Each test image is an
' 8×8 PNG filled with red 10·i, so the centre pixel tells which image came back, and PNG being
' lossless keeps that red exact. MakeSS writes the files and, when given a stream, appends the
' same bytes there with their offsets.
Imports TORLATIX.Tech.Multimedia.ScanExplorer

' The image cache over side-scan images from files, a shared stream or an IPF film.
Public Class ImgCacheTests
    ''' <summary>
    ''' A fresh folder name for each test-class instance, so runs don't share files.
    ''' </summary>
    Private ReadOnly m_dir As String = Path.Combine(Path.GetTempPath(), "ImgCacheTest_" & Guid.NewGuid.ToString("N"))

    Private Function MakeImage(ByVal red As Integer) As Byte()
        Using bmp As New Bitmap(8, 8), ms As New MemoryStream
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.FromArgb(red, 0, 0))
            End Using
            bmp.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray
        End Using
    End Function

    Private Function MakeSS(ByVal count As Integer, ByVal stream As Stream) As clsSS()
        Directory.CreateDirectory(m_dir)
        Dim ss(count - 1) As clsSS
        For i As Integer = 0 To count - 1
            Dim bytes() As Byte = MakeImage(10 * i)
            Dim file As String = Path.Combine(m_dir, "SS" & i & ".png")
            System.IO.File.WriteAllBytes(file, bytes)
            ss(i) = New clsSS With {.oImgSSFile = New FileInfo(file), .iStreamLen = bytes.Length}
            ' The offset is taken before Write, so iStreamPos points at the image's first byte;
            ' both statements belong to the single-line If.
            If stream IsNot Nothing Then ss(i).iStreamPos = stream.Position : stream.Write(bytes, 0, bytes.Length)
        Next
        Return ss
    End Function

    Private Shared Function Red(ByVal img As Image) As Integer
        Return DirectCast(img, Bitmap).GetPixel(4, 4).R
    End Function

    <Fact>
    Public Sub FromFiles_GammaIsAppliedOnLoad_AndTheCacheGrowsWhenFull()
        Using cache As New clsImgCache(1, enmScanApp.DS2, Nothing, MakeSS(5, Nothing), New TORLATIX.Core.clsGammaCorrector, Nothing)
            Assert.Equal(40, Red(cache.GetImg(0, 4, 4, 1, 1)))
            ' This call passes 2 where the others pass 1, and it expects image 3's red of 30
            ' raised to the power 1/2: 255·(30/255)^0.5 ≈ 87.
            Assert.Equal(CInt(Math.Round(255 * Math.Pow(30 / 255, 1 / 2.0))), Red(cache.GetImg(0, 4, 3, 2, 1)))
            Assert.Equal(20, Red(cache.GetImg(0, 4, 2, 1, 1)))
            Assert.Equal(40, Red(cache.GetImg(0, 4, 4, 1, 1)))
        End Using
    End Sub

    <Fact>
    Public Sub FromSharedStream_ReadsEachImagesBytes()
        Using fs As New FileStream(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".ss"), FileMode.Create, FileAccess.ReadWrite, FileShare.None, 4096, FileOptions.DeleteOnClose)
            Dim ss() As clsSS = MakeSS(4, fs)
            Using cache As New clsImgCache(4, enmScanApp.DS2, Nothing, ss, New TORLATIX.Core.clsGammaCorrector, fs)
                ' MakeSS left the stream at its end and the images are asked out of order, so the
                ' reds 30 and 10 show each image is found at its own recorded offset.
                Assert.Equal(30, Red(cache.GetImg(0, 3, 3, 1, 1)))
                Assert.Equal(10, Red(cache.GetImg(0, 3, 1, 1, 1)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FromIPF_ReadsTheSideScanStream()
        Directory.CreateDirectory(m_dir)
        Dim film As String = Path.Combine(m_dir, "film.ipf")
        Using movi As New MemoryStream, mw As New BinaryWriter(movi)
            For i As Integer = 0 To 2
                For Each chunk In {New KeyValuePair(Of String, Byte())("00dc", MakeImage(200)), New KeyValuePair(Of String, Byte())("02dc", MakeImage(10 * i))}
                    mw.Write(chunk.Key.ToCharArray) : mw.Write(CUInt(chunk.Value.Length)) : mw.Write(chunk.Value)
                    ' RIFF chunks are padded to an even length.
                    If chunk.Value.Length Mod 2 = 1 Then mw.Write(CByte(0))
                Next
            Next
            Using w As New BinaryWriter(System.IO.File.Create(film))
                ' The RIFF size counts "AVI " (4), the LIST header (12) and the movi bytes; the
                ' LIST size counts "movi" (4) and those bytes.
                w.Write("RIFF".ToCharArray) : w.Write(CUInt(16 + movi.Length)) : w.Write("AVI ".ToCharArray)
                w.Write("LIST".ToCharArray) : w.Write(CUInt(4 + movi.Length)) : w.Write("movi".ToCharArray) : w.Write(movi.ToArray)
            End Using
        End Using
        Using ipf As New clsIPF(film), cache As New clsImgCache(4, enmScanApp.IPF, ipf, Nothing, New TORLATIX.Core.clsGammaCorrector, Nothing)
            ' Red 20 is frame 2 of the 02dc chunks; the 00dc chunks would give 200.
            Assert.Equal(20, Red(cache.GetImg(0, 2, 2, 1, 1)))
        End Using
    End Sub
End Class
