Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Conversions shared by the scan classes: clock hours to angles, and pens and graphic tools to
''' and from the text of the settings lines.
''' </summary>
Public Module modGlobal

    ''' <summary>
    ''' Clock hour to degrees, clockwise from 12 o'clock: 3 h is 90, 6 h is 180, 12 h is 0.
    ''' </summary>
    Public Function ClockH2AngleDEG(ByVal fClockH As Single) As Double
        Return (fClockH Mod 12) * 30.0
    End Function

    Public Function ClockH2AngleRAD(ByVal fClockH As Single) As Double
        Return ClockH2AngleDEG(fClockH) * Math.PI / 180
    End Function

    ''' <summary>
    ''' A pen as three ';'-separated fields: width, ARGB colour, dash style name.
    ''' </summary>
    Public Function Pen2String(ByVal oPen As Pen) As String
        Return oPen.Width.ToString & ";" & oPen.Color.ToArgb.ToString & ";" & oPen.DashStyle.ToString
    End Function

    ''' <summary>
    ''' Dash style from its name (any case) or number.
    ''' </summary>
    Public Function String2DashStyle(ByVal s As String) As DashStyle
        Return CType([Enum].Parse(GetType(DashStyle), s.Trim, True), DashStyle)
    End Function

    Public Function GraphicTool2String(ByVal eTool As enmGraphicTool) As String
        Return eTool.ToString
    End Function

    Public Function String2GraphicTool(ByVal s As String) As enmGraphicTool
        Return CType([Enum].Parse(GetType(enmGraphicTool), s.Trim, True), enmGraphicTool)
    End Function

End Module
