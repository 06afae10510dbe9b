' Draws one cell of a printed layout: the cell height is split into equal line slots, the label is
' centred horizontally in the first labelLines slots and the value in the valueLines slots below
' it, and an optional black line on the right edge separates it from the next cell.
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Drawing.Printing
Public Class clsPrintCell
    Public label As String
    Public value As String
    Public fontLabel As Font
    Public fontValue As Font
    Public rect As Rectangle
    Public labelLines As Int32
    Public valueLines As Int32
    Public hasSeparator As Boolean

    Public Sub New(ByVal aLabel As String, ByVal aValue As String, _
                   ByRef aFontLabel As Font, ByRef aFontValue As Font, _
                   ByVal aRect As Rectangle, ByVal aLabelLines As Int32, _
                   ByVal aValueLines As Int32, ByVal aHasSep As Boolean)
        label = aLabel
        value = aValue
        fontLabel = aFontLabel
        fontValue = aFontValue
        rect = aRect
        labelLines = aLabelLines
        valueLines = aValueLines
        hasSeparator = aHasSep
    End Sub

    Public Sub Draw(ByRef g As Graphics)
        Dim lineH As Single
        Dim recLabel As RectangleF
        Dim recValue As RectangleF
        Dim pPen As Pen
        Dim sf As StringFormat

        ' Text is skipped when both strings are empty, but the separator below is still drawn.
        If (Not label = "" Or Not value = "") Then
            ' Example: height 60 with 1 label line and 2 value lines gives slots of 20. With both
            ' counts 0 nothing is drawn, since each branch needs its own count above 0.
            lineH = rect.Height / (labelLines + valueLines)

            sf = New StringFormat()
            sf.Alignment = StringAlignment.Center
            'dotted red pen to show the cell
            pPen = New Pen(Color.Red, 0)
            pPen.DashStyle = Drawing2D.DashStyle.Dash
            'Draw label
            If (Not label = "" And labelLines > 0) Then
                Dim lblFontLblH As Single
                Dim lblLblLabelH As Single
                Dim lblLblTotalH As Single
                Dim yLblOffset As Single
                'centerposition of label:
                lblFontLblH = fontLabel.GetHeight()
                lblLblLabelH = (labelLines * lblFontLblH)
                'current rect
                lblLblTotalH = labelLines * lineH
                ' Centres the text block in its share: share 20 and font height 15 give (20 - 15)
                ' / 2 - 0.5 = 2. A font taller than the share gives a negative offset, lifting the
                ' text above the cell top.
                yLblOffset = CType((lblLblTotalH - lblLblLabelH) / 2 - 0.5, Int32)
                recLabel = New RectangleF(rect.X, rect.Y + yLblOffset, rect.Width, lblLblLabelH + 2)
                g.DrawString(label, fontLabel, Brushes.Black, recLabel, sf)
            End If

            'Draw value  to form
            If (Not value = "" And valueLines > 0) Then
                Dim lblFontValueH As Single
                Dim lblValValueH As Single
                Dim lblValTotalH As Single
                Dim yValOffset As Int32
                'centerposition of value:
                lblFontValueH = fontValue.GetHeight()
                lblValValueH = (valueLines * lblFontValueH)
                lblValTotalH = valueLines * lineH
                ' With 2 value lines, slots of 20 and font height 15, the offset is Floor((40 -
                ' 30) / 2) = 5, so after one label line the value starts 25 below the cell top.
                yValOffset = Math.Floor((lblValTotalH - lblValValueH) / 2)
                ' The value starts below the whole label share, centred in its own share.
                recValue = New RectangleF(rect.X, rect.Y + labelLines * lineH + yValOffset, rect.Width, lblValValueH + 2)
                g.DrawString(value, fontValue, Brushes.Black, recValue, sf)
            End If
            sf.Dispose()
            pPen.Dispose()
        End If
        If (hasSeparator) Then
            'Draw vertical Line
            g.DrawLine(Pens.Black, rect.X + rect.Width, rect.Y, rect.X + rect.Width, rect.Y + rect.Height)
        End If
    End Sub

End Class
