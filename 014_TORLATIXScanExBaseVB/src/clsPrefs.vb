' Holds drawing and viewer preferences as public fields with no behaviour: pens and fonts, sizes,
' JPEG qualities, dialog placement, counts and switches. Fields without an initialiser start as
' Nothing, 0 or False, so pens and fonts must be assigned by the caller before anything draws with
' them.
Option Explicit On 

Imports System.Drawing
Imports TORLATIX.Core

Public Class clsPrefs
    Public oPenCenterLine As Pen
    Public oPenTicks As Pen
    Public oPenIncl As Pen
    Public oPenInclLines As Pen
    Public oPenInclLineZero As Pen
    Public oPenDepth As Pen
    Public oPenMeasure2D As Pen
    Public oPenMeasure3D As Pen
    Public oFontRuler As Font
    Public oFontInclLbl As Font
    Public oFontSmall As Font
    Public oFontSmallBold As Font
    Public iInclH As Int32
    Public iDepthH As Int32
    Public iMaxSSWidth As Int32
    Public iMaxSSHeight As Int32
    ''' <summary>
    ''' iMouseWheelDir, iTNH, both copied image heights and bShowPano3D are the only fields given
    ''' non-zero or True defaults.
    ''' </summary>
    Public iMouseWheelDir As Integer = 1
    Public bWCCreatesGraphics As Boolean
    Public iWCGraphicsW As Int32
    Public iWCGraphicsH As Int32
    Public bWCTakesOverRate As Boolean
    Public bWCTakesOverRateColor As Boolean
    Public iJPEGQualitySS As Int32
    Public iJPEGQualityFV As Int32
    Public iInclFilterWidth As Int32
    Public bSetBrightnessTogether As Boolean
    Public iDistOffset3D As Int32
    Public oPropDlgPoint As Point
    Public oPrintDlgRect As Rectangle
    Public iFOV3D As Int32
    Public iTNH As Integer = 100
    Public iCopiedImageHeightFV As Integer = 500
    Public iCopiedImageHeightSS As Integer = 500
    Public iAutoPic1Wnd As Integer = 0
    Public iAutoPic2Wnd As Integer = 0
    Public bStartMHCenter As Boolean = False
    Public bDoBilinearInterpol As Boolean = False
    Public bShowPano3D As Boolean = True
End Class
