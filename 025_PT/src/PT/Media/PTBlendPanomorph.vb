' Builds one tall picture from a folder of bitmaps on a background thread, and delivers it as
' square tiles through the ImageProcessComplete event. ProcessImagesFolder sets the folders and
' starts the worker. mWorker_DoWork sorts the .bmp and .txt files by the number in their names,
' then places each next image above the running picture. The external smartblend tool blends each
' seam from two strips written to the target folder, and the running picture is cut into tiles as
' it grows. mWorker_RunWorkerCompleted turns the worker's result into the event's image or error,
' and a new run first waits for the previous worker to stop.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms

Namespace PT.Media
    <ComClass(PTBlendPanomorph.ClassId, PTBlendPanomorph.InterfaceId, PTBlendPanomorph.EventsId)>
    Public Class PTBlendPanomorph
        Implements IDisposable

#Region "COM GUIDs"
        Public Const ClassId As String = "f26507c5-fbe2-418f-b28a-930593cd6cb1"
        Public Const InterfaceId As String = "8290c3ce-081b-4bab-a334-3dde6017df0e"
        Public Const EventsId As String = "96ce3e04-243e-4663-ae8c-ba40e4b75373"
#End Region

        ''' <summary>
        ''' Raised once per finished run: on success the image is set and Error is Nothing, on
        ''' failure the image is Nothing and Error is set, and both are Nothing when a cancel check
        ''' ends the run.
        ''' </summary>
        Public Event ImageProcessComplete(image As PanomorphBitmap, [Error] As Exception)

        Private WithEvents mWorker As BackgroundWorker = Nothing
        Private mstrImageFolderPath As String = ""
        ''' <summary>
        ''' Folder for each seam's temporary strip and blend files; it falls back to the image
        ''' folder when no target is given.
        ''' </summary>
        Private mstrTargetFolderPath As String = ""
        ''' <summary>
        ''' Only positive values are passed on, so -1 leaves the -MinSize and -MaxComp switches off
        ''' the smartblend command line.
        ''' </summary>
        Public Property BlendMinSize As Integer = -1
        Public Property BlendMaxComp As Integer = -1
        ''' <summary>
        ''' Rows by which each new image overlaps the top of the running picture; with the working
        ''' height it gives -yoff, e.g. 100 - 50 = 50.
        ''' </summary>
        Public Property BlendOverlap As Integer = 50
        ''' <summary>
        ''' Height of the strips cropped on both sides of a seam; tile cutting keeps more rows than
        ''' this in the running picture, so the next top strip fits.
        ''' </summary>
        Public Property BlendWorkingImageHeight As Integer = 100

        ''' <summary>
        ''' True only means the worker started; the outcome arrives later through
        ''' ImageProcessComplete, and False means setup threw.
        ''' </summary>
        Public Function ProcessImagesFolder(ImagesFolderPath As String, Optional TargetFolderPath As String = "") As Boolean
            Try
                ' Blocks until any earlier run has stopped and released its worker, so two runs
                ' never share the folder fields or the temp file names.
                FreeResources(True)
                mstrImageFolderPath = ImagesFolderPath
                If String.IsNullOrEmpty(TargetFolderPath) Then
                    mstrTargetFolderPath = ImagesFolderPath
                Else
                    mstrTargetFolderPath = TargetFolderPath
                End If
                mWorker = New BackgroundWorker
                mWorker.WorkerSupportsCancellation = True
                mWorker.RunWorkerAsync()
                Return True
            Catch ex As Exception
                CancelProcess()
                Return False
            End Try
        End Function
        Public Sub CancelProcess()
            If mWorker IsNot Nothing Then
                If mWorker.IsBusy Then mWorker.CancelAsync()
            End If
        End Sub
        Private Sub mWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles mWorker.DoWork
            Dim lstrTempFilesToDelete As New List(Of String)
            Dim lbmpSingle As Bitmap = Nothing
            Try
                ' Both lists are sorted the same way, so images and position data follow the same
                ' numeric order.
                Dim lstrImageFiles() As String = Directory.GetFiles(mstrImageFolderPath, "*.bmp", SearchOption.TopDirectoryOnly)
                Dim lstrPosFiles() As String = Directory.GetFiles(mstrImageFolderPath, "*.txt", SearchOption.TopDirectoryOnly)
                Array.Sort(lstrImageFiles, New ImageNameSorter)
                Array.Sort(lstrPosFiles, New ImageNameSorter)
                Dim lbmpBlendImages As New List(Of Bitmap)
                For i As Integer = 0 To lstrImageFiles.Length - 1
                    If lbmpSingle Is Nothing Then
                        ' Loading through a MemoryStream of the file's bytes leaves the source
                        ' file unlocked while the bitmap is in use.
                        lbmpSingle = System.Drawing.Bitmap.FromStream(New System.IO.MemoryStream(File.ReadAllBytes(lstrImageFiles(i))))
                        ' A 32bpp RGB first image is copied to 24bpp, the format that every
                        ' combined canvas below has.
                        If lbmpSingle.PixelFormat = Drawing.Imaging.PixelFormat.Format32bppRgb Then
                            Dim lbmpTemp As Bitmap = lbmpSingle.Clone(lbmpSingle.GetBounds(GraphicsUnit.Pixel), Imaging.PixelFormat.Format24bppRgb)
                            lbmpSingle.Dispose()
                            lbmpSingle = lbmpTemp
                        End If
                    Else
                        Dim lstrSmallAfterBlendFilePath As String = IO.Path.Combine(mstrTargetFolderPath, i & "topoutput.bmp")
                        Dim lstrSmall2AfterBlendFilePath As String = IO.Path.Combine(mstrTargetFolderPath, i & "bottomoutput.bmp")
                        Dim lstrBlendBitmapFilePath As String = IO.Path.Combine(mstrTargetFolderPath, i & "blendoutput.bmp")
                        Dim lstrCommandLineArguments As String = ""
                        ' The stream stays open around the bitmap because a bitmap read from a
                        ' stream needs that stream for its whole lifetime.
                        Using fsImageStreamTop As New System.IO.FileStream(lstrImageFiles(i), IO.FileMode.Open, IO.FileAccess.Read)
                            Using lbmpImageToBlendToTheTop As Bitmap = System.Drawing.Bitmap.FromStream(fsImageStreamTop)
                                Using lbmpNewTopSmallBitmap As New Bitmap(lbmpSingle.Width, BlendWorkingImageHeight)
                                    Using g As Graphics = Graphics.FromImage(lbmpNewTopSmallBitmap)
                                        g.DrawImage(lbmpSingle, lbmpNewTopSmallBitmap.GetBounds(GraphicsUnit.Pixel), New RectangleF(0, 0, lbmpSingle.Width, BlendWorkingImageHeight), GraphicsUnit.Pixel)
                                    End Using
                                    lbmpNewTopSmallBitmap.Save(lstrSmallAfterBlendFilePath, Drawing.Imaging.ImageFormat.Bmp)
                                End Using

                                Using lbmpNewSmall2Bitmap As New Bitmap(lbmpImageToBlendToTheTop.Width, BlendWorkingImageHeight)
                                    Using g As Graphics = Graphics.FromImage(lbmpNewSmall2Bitmap)
                                        g.DrawImage(lbmpImageToBlendToTheTop, lbmpNewSmall2Bitmap.GetBounds(GraphicsUnit.Pixel), New RectangleF(0, lbmpImageToBlendToTheTop.Height - BlendWorkingImageHeight, lbmpImageToBlendToTheTop.Width, BlendWorkingImageHeight), GraphicsUnit.Pixel)
                                    End Using
                                    lbmpNewSmall2Bitmap.Save(lstrSmall2AfterBlendFilePath, Drawing.Imaging.ImageFormat.Bmp)
                                End Using

                                If BlendMinSize > 0 Then lstrCommandLineArguments &= "-MinSize " & BlendMinSize.ToString & " "
                                If BlendMaxComp > 0 Then lstrCommandLineArguments &= "-MaxComp " & BlendMaxComp.ToString & " "
                                ' With working height 100 and overlap 50, the arguments end in -o,
                                ' then the quoted blend, top and bottom paths, with -yoff 50
                                ' before the bottom path; the quotes keep spaces in folder names
                                ' intact.
                                lstrCommandLineArguments &= "-o """ & lstrBlendBitmapFilePath & """ """ & lstrSmallAfterBlendFilePath & """ -yoff " & (BlendWorkingImageHeight - BlendOverlap).ToString & " """ & lstrSmall2AfterBlendFilePath & """"

                                '=================================
                                'Run Smart Blend
                                '=================================
                                Dim startInfo As New ProcessStartInfo
                                startInfo.WorkingDirectory = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "smartblend")
                                startInfo.FileName = "smartblend.exe"
                                startInfo.WindowStyle = ProcessWindowStyle.Hidden
                                startInfo.Arguments = lstrCommandLineArguments
                                Using exeProcess As New Process
                                    exeProcess.StartInfo = startInfo
                                    exeProcess.Start()
                                    ' Polls about every millisecond so a cancel request can kill
                                    ' the tool mid-run; otherwise the loop waits as long as the
                                    ' tool runs.
                                    While Not exeProcess.HasExited
                                        ' The tool is stopped before leaving. Leaving here sets no
                                        ' Result, so the event reports neither image nor error.
                                        If mWorker.CancellationPending Then exeProcess.Kill() : exeProcess.Close() : Exit Sub
                                        Thread.Sleep(1)
                                    End While
                                End Using

                                ' Canvas height is both heights minus the shared rows, e.g. a
                                ' running picture of 800 and a new image of 1000 with overlap 50
                                ' gives 1750.
                                Dim lbmpAfterCombineFile As New Bitmap(lbmpSingle.Width, lbmpSingle.Height + lbmpImageToBlendToTheTop.Height - BlendOverlap, Imaging.PixelFormat.Format24bppRgb)
                                Using g As Graphics = Graphics.FromImage(lbmpAfterCombineFile)
                                    g.CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighQuality
                                    g.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                                    g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
                                    ' The running picture sits at the bottom, from row 1750 - 800
                                    ' = 950.
                                    g.DrawImage(lbmpSingle, New Point(0, lbmpAfterCombineFile.Height - lbmpSingle.Height))
                                    ' The new image starts at row 1750 - 800 - 1000 + 50 = 0, so
                                    ' its last 50 rows cover the first 50 of the running picture.
                                    g.DrawImage(lbmpImageToBlendToTheTop, New PointF(0, lbmpAfterCombineFile.Height - lbmpSingle.Height - lbmpImageToBlendToTheTop.Height + BlendOverlap))
                                    ' The blended seam is drawn at its own size from row 950 -
                                    ' (100 - 50) = 900, where the new image's bottom strip lies;
                                    ' the stream closes here, so the file can be deleted below.
                                    Using fsBlendStream As New System.IO.FileStream(lstrBlendBitmapFilePath, IO.FileMode.Open)
                                        Using lbmpBlendGraph As Bitmap = Bitmap.FromStream(fsBlendStream)
                                            g.DrawImage(lbmpBlendGraph, New RectangleF(0, lbmpAfterCombineFile.Height - lbmpSingle.Height - (BlendWorkingImageHeight - BlendOverlap), lbmpBlendGraph.Width, lbmpBlendGraph.Height), New RectangleF(0, 0, lbmpBlendGraph.Width, lbmpBlendGraph.Height), GraphicsUnit.Pixel)
                                        End Using
                                    End Using
                                End Using

                                lbmpSingle.Dispose()
                                lbmpSingle = lbmpAfterCombineFile
                            End Using
                        End Using

                        'Delete output Files
                        Try
                            ' A delete that fails is queued for one more try in the Finally block
                            ' instead of failing the run.
                            If File.Exists(lstrBlendBitmapFilePath) Then File.Delete(lstrBlendBitmapFilePath)
                        Catch ex As Exception
                            lstrTempFilesToDelete.Add(lstrBlendBitmapFilePath)
                        End Try
                        Try
                            If File.Exists(lstrSmall2AfterBlendFilePath) Then File.Delete(lstrSmall2AfterBlendFilePath)
                        Catch ex As Exception
                            lstrTempFilesToDelete.Add(lstrSmall2AfterBlendFilePath)
                        End Try
                        Try
                            If File.Exists(lstrSmallAfterBlendFilePath) Then File.Delete(lstrSmallAfterBlendFilePath)
                        Catch ex As Exception
                            lstrTempFilesToDelete.Add(lstrSmallAfterBlendFilePath)
                        End Try
                    End If
                    ' While the picture is taller than the working height plus one square, its
                    ' bottom width-by-width square becomes a tile and the rows above become the
                    ' running picture. E.g. with width 500, height 1750 and working height 100,
                    ' three cuts leave 250 rows, which is still more than 100.
                    If lbmpSingle IsNot Nothing Then
                        '=================================
                        'Transfer image to smaller sections
                        '=================================
                        While lbmpSingle.Height > BlendWorkingImageHeight + lbmpSingle.Width
                            Dim lnewRec As New Rectangle(0, lbmpSingle.Height - lbmpSingle.Width, lbmpSingle.Width, lbmpSingle.Width)
                            ' The rectangle's pixel bytes are written into a new bitmap of the
                            ' same size and format; bytes per pixel is the format's bit size
                            ' divided by 8, e.g. 3 for 24bpp.
                            Dim lbytStream() As Byte = HelperFunctions.GetDataBytes(lbmpSingle, lbmpSingle.PixelFormat, Image.GetPixelFormatSize(lbmpSingle.PixelFormat) / 8, lnewRec)
                            Dim lbmpTempBmp As New Bitmap(lnewRec.Width, lnewRec.Height, lbmpSingle.PixelFormat)
                            HelperFunctions.SetDataBytes(lbmpTempBmp, lbytStream, lbmpTempBmp.PixelFormat, Image.GetPixelFormatSize(lbmpTempBmp.PixelFormat) / 8)
                            lbmpBlendImages.Add(lbmpTempBmp)
                            lbmpTempBmp = Nothing
                            If lbmpSingle.Height - lbmpSingle.Width > 0 Then
                                lnewRec = New Rectangle(0, 0, lbmpSingle.Width, lbmpSingle.Height - lbmpSingle.Width)
                                lbytStream = HelperFunctions.GetDataBytes(lbmpSingle, lbmpSingle.PixelFormat, Image.GetPixelFormatSize(lbmpSingle.PixelFormat) / 8, lnewRec)
                                lbmpTempBmp = New Bitmap(lnewRec.Width, lnewRec.Height, lbmpSingle.PixelFormat)
                                HelperFunctions.SetDataBytes(lbmpTempBmp, lbytStream, lbmpTempBmp.PixelFormat, Image.GetPixelFormatSize(lbmpTempBmp.PixelFormat) / 8)
                            End If
                            lbmpSingle.Dispose()
                            lbmpSingle = lbmpTempBmp
                        End While
                    End If
                    ' Forces a collection after each source image, so the large bitmaps dropped in
                    ' this pass are reclaimed before the next one loads.
                    GC.Collect()
                Next
                ' The rest is cut from the bottom into ceiling(height / width) tiles, with the
                ' topmost clipped at row 0; e.g. 550 rows at width 500 give a 500-row tile at Y 50
                ' and a 50-row tile at Y 0.
                If lbmpSingle IsNot Nothing Then
                    For i As Integer = 0 To CInt(Math.Ceiling(lbmpSingle.Height / lbmpSingle.Width)) - 1
                        Dim lnewRec As New Rectangle(0, lbmpSingle.Height - (lbmpSingle.Width * (i + 1)), lbmpSingle.Width, lbmpSingle.Width)
                        If lnewRec.Y < 0 Then
                            lnewRec.Height = lbmpSingle.Width + lnewRec.Y
                            lnewRec.Y = 0
                        End If
                        Dim lbytStream() As Byte = HelperFunctions.GetDataBytes(lbmpSingle, lbmpSingle.PixelFormat, Image.GetPixelFormatSize(lbmpSingle.PixelFormat) / 8, lnewRec)
                        Dim lbmpTempBmp As New Bitmap(lnewRec.Width, lnewRec.Height, lbmpSingle.PixelFormat)
                        HelperFunctions.SetDataBytes(lbmpTempBmp, lbytStream, lbmpTempBmp.PixelFormat, Image.GetPixelFormatSize(lbmpTempBmp.PixelFormat) / 8)
                        lbmpBlendImages.Add(lbmpTempBmp)
                    Next
                    lbmpSingle.Dispose()
                    lbmpSingle = Nothing
                End If
                ' The position files are in descending order, so prepending each one's text builds
                ' the data in ascending order; files 3, 2, 1 give the text of 1, then 2, then 3.
                Dim lstrData As String = ""
                For i As Integer = 0 To lstrPosFiles.Length - 1
                    ' A cancel seen here ends the run before any result is built; the Finally
                    ' block still retries the queued deletes.
                    If mWorker.CancellationPending Then Exit Sub
                    lstrData = File.ReadAllText(lstrPosFiles(i)) & lstrData
                Next
                ' The tiles were cut bottom first; they are handed on top first, as FromImage cuts
                ' a picture and as the position data run (start first).
                lbmpBlendImages.Reverse()
                e.Result = PanomorphBitmap.FromImages(lbmpBlendImages.ToArray, lstrData)
            Catch ex As Exception
                If lbmpSingle IsNot Nothing Then
                    lbmpSingle.Dispose() : lbmpSingle = Nothing
                End If
                ' Errors are returned as the Result rather than thrown, and RunWorkerCompleted
                ' tells them apart from a PanomorphBitmap by their type.
                e.Result = ex
            Finally
                ' Runs on every exit, cancel exits included, and makes a last attempt at the temp
                ' files whose first delete failed; any failure here is ignored.
                For Each lstrTempDeletingFile In lstrTempFilesToDelete
                    If Not String.IsNullOrEmpty(lstrTempDeletingFile) Then
                        Try
                            If File.Exists(lstrTempDeletingFile) Then File.Delete(lstrTempDeletingFile)
                        Catch ex As Exception

                        End Try
                    End If
                Next
            End Try
        End Sub
        ''' <summary>
        ''' The worker raises this through the synchronization context it captured at start, so a
        ''' run started on a UI thread reports on that thread.
        ''' </summary>
        Private Sub mWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
            Dim lobjImage As PanomorphBitmap = Nothing
            ' e.Error is set only when DoWork throws past its own handler; otherwise an exception
            ' carried in e.Result replaces it.
            Dim lobjErr As Exception = e.Error
            If e.Result IsNot Nothing AndAlso TypeOf e.Result Is PanomorphBitmap Then
                lobjImage = e.Result
            ElseIf e.Result IsNot Nothing AndAlso TypeOf e.Result Is Exception Then
                lobjErr = e.Result
            End If
            RaiseEvent ImageProcessComplete(lobjImage, lobjErr)
        End Sub
        ''' <summary>
        ''' Orders names by the number left after removing "out", highest first, since Val(y) -
        ''' Val(x) is positive when x's number is smaller. E.g. out10, out3 and out1 sort as 10, 3,
        ''' 1, and a name with no leading digits counts as 0.
        ''' </summary>
        <DebuggerStepThrough()>
        Private Class ImageNameSorter
            Implements System.Collections.Generic.IComparer(Of String)
            Public Overloads Function Compare(x As String, y As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare
                Dim leftString = Path.GetFileNameWithoutExtension(x).Replace("out", "")
                Dim rightString = Path.GetFileNameWithoutExtension(y).Replace("out", "")
                Return Val(rightString) - Val(leftString)
            End Function
        End Class
#Region " IDisposable Support "

        ''' <summary>
        ''' Cancels and waits with DoEvents: IsBusy clears only after the completion callback runs
        ''' on the starting thread, so without pumping, a wait on the UI thread would never end. The
        ''' previous run's ImageProcessComplete may fire during this call. DoWork checks for
        ''' cancellation only while smartblend runs and while position files are read, so the wait
        ''' can last the rest of an image's processing.
        ''' </summary>
        Private Sub FreeResources(Managed As Boolean)
            If Managed Then
                'mWorker
                If mWorker IsNot Nothing Then
                    While mWorker.IsBusy
                        mWorker.CancelAsync()
                        Thread.Sleep(1)
                        Application.DoEvents()
                    End While
                    mWorker.Dispose()
                End If
                mWorker = Nothing
            End If
        End Sub

        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' FreeResources(False) takes no branch, so only the disposing path stops and releases
            ' the worker; disposedValue turns repeat calls into no-ops.
            If Not Me.disposedValue Then
                If disposing Then
                    FreeResources(True)
                End If

                FreeResources(False)
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
    End Class

End Namespace
