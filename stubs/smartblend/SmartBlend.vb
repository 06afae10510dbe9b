' Stands in for smartblend.exe, the outside image blending tool that PTBlendPanomorph runs from
' the "smartblend" folder beside the program. Called as
'   smartblend [-MinSize n] [-MaxComp n] -o "output.bmp" "first.bmp" -yoff n "second.bmp"
' where the image after "-yoff n" lies n rows above the one before it. It writes the union of the
' two images, their shared rows faded from the upper image into the lower one (a plain linear
' blend, no seam search; -MinSize and -MaxComp tune that search and are accepted and ignored).
Imports System.Drawing.Imaging

Module SmartBlend
    Function Main(ByVal args() As String) As Integer
        Try
            Dim output As String = Nothing
            Dim inputs As New List(Of String), offsets As New List(Of Integer)
            Dim yoff As Integer = 0
            Dim i As Integer = 0
            While i < args.Length
                Select Case args(i)
                    Case "-o" : output = args(i + 1) : i += 1
                    Case "-yoff" : yoff = Integer.Parse(args(i + 1)) : i += 1
                    Case "-MinSize", "-MaxComp" : i += 1
                    Case Else
                        ' Each image's top, counted from the first image's top; upward is negative.
                        offsets.Add(If(inputs.Count = 0, 0, offsets(offsets.Count - 1) - yoff))
                        inputs.Add(args(i))
                        yoff = 0
                End Select
                i += 1
            End While
            If output Is Nothing OrElse inputs.Count < 2 Then
                Console.Error.WriteLine("usage: smartblend -o output first -yoff n second")
                Return 2
            End If
            Using lower As Bitmap = Load(inputs(0)), upper As Bitmap = Load(inputs(1))
                Dim top As Integer = Math.Min(offsets(0), offsets(1))
                Dim lowerY As Integer = offsets(0) - top, upperY As Integer = offsets(1) - top
                Dim width As Integer = Math.Max(lower.Width, upper.Width)
                Dim height As Integer = Math.Max(lowerY + lower.Height, upperY + upper.Height)
                Using result As New Bitmap(width, height, PixelFormat.Format24bppRgb)
                    Using g As Graphics = Graphics.FromImage(result)
                        g.DrawImageUnscaled(upper, 0, upperY)
                        g.DrawImageUnscaled(lower, 0, lowerY)
                    End Using
                    ' Shared rows: from all upper image at the first to all lower image at the last.
                    Dim first As Integer = Math.Max(lowerY, upperY), last As Integer = Math.Min(lowerY + lower.Height, upperY + upper.Height) - 1
                    For y As Integer = first To last
                        Dim w As Double = If(last > first, (y - first) / (last - first), 1)
                        For x As Integer = 0 To Math.Min(lower.Width, upper.Width) - 1
                            Dim a As Color = upper.GetPixel(x, y - upperY), b As Color = lower.GetPixel(x, y - lowerY)
                            result.SetPixel(x, y, Color.FromArgb(CInt(a.R * (1 - w) + b.R * w), CInt(a.G * (1 - w) + b.G * w), CInt(a.B * (1 - w) + b.B * w)))
                        Next
                    Next
                    result.Save(output, ImageFormat.Bmp)
                End Using
            End Using
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("smartblend: " & ex.Message)
            Return 1
        End Try
    End Function

    ' Read through a copy, so that the file is not held open.
    Private Function Load(ByVal path As String) As Bitmap
        Using b As Bitmap = CType(Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(path))), Bitmap)
            Return New Bitmap(b)
        End Using
    End Function
End Module
