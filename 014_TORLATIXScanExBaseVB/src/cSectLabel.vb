' Orders section labels by pipe position: clsSectLabelComparer compares two cSectLabel objects by
' yPipe ascending, and each cSectLabel carries a label y, its text and the pen for its line.
Option Explicit On

Imports TORLATIX.Core
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class clsSectLabelComparer : Implements IComparer
    Public Sub New()
    End Sub

    Public Function Compare(ByVal label1 As Object, ByVal label2 As Object) As Integer _
        Implements IComparer.Compare
        If Not TypeOf label1 Is cSectLabel Or Not TypeOf label2 Is cSectLabel Then
            clsMB.ErrMsg("cGraphicComparer.Compare: object x or y is not of type clsGraphics")
        End If
        Dim l1 As cSectLabel = DirectCast(label1, cSectLabel)
        Dim l2 As cSectLabel = DirectCast(label2, cSectLabel)
        ' Equal yPipe values compare as 0, so labels on the same pipe row keep no guaranteed order
        ' under an unstable sort.
        Compare = l1.yPipe.CompareTo(l2.yPipe)
    End Function
End Class

Public Class cSectLabel
    Public yPipe As Int32
    Public yLabel As Int32
    Public sLabel As String
    Public penLine As Pen
    Public Sub New(ByVal yP As Int32, ByVal yL As Int32, ByVal label As String, ByVal linePen As Pen)
        yPipe = yP
        yLabel = yL
        sLabel = label
        penLine = linePen
    End Sub
End Class
