' Records the bounds and the open and top-most state of a main window and five other views, plus
' three window-handling flags, a front view type and a toolbar flag, under a layout name. ToString
' turns a layout into one line of 41 ';'-separated fields, and WriteToFile writes that line. The
' shared strings hold ready-made lines of the same shape.
Imports System.IO
Imports System.Drawing

Public Class clsWndLayout
    Public name As String

    Public main As Rectangle
    Public mainIsTopMost As Boolean
    ''' <summary>
    ''' Neither mainIsVisible nor any of the view IsVisible fields is written by ToString, so they
    ''' are absent from the text form.
    ''' </summary>
    Public mainIsVisible As Boolean

    Public overview As Rectangle
    Public overviewWasOpen As Boolean
    Public overviewIsTopMost As Boolean
    Public overviewIsVisible As Boolean

    Public frontview As Rectangle
    Public frontviewWasOpen As Boolean
    Public frontviewIsTopMost As Boolean
    Public frontviewIsVisible As Boolean
    Public frontviewType As enmFrontViewType

    Public sectview As Rectangle
    Public sectviewWasOpen As Boolean
    Public sectviewIsTopMost As Boolean
    Public sectviewIsVisible As Boolean

    Public magneticResizeAndMove As Boolean
    Public bringAllWndsToFront As Boolean
    Public moveAllWndsWithMain As Boolean

    Public panoview As Rectangle
    Public panoviewWasOpen As Boolean
    Public panoviewIsTopMost As Boolean
    Public panoviewIsVisible As Boolean

    Public d3dview As Rectangle
    Public d3dviewWasOpen As Boolean
    Public d3dviewIsTopMost As Boolean
    Public d3dviewIsVisible As Boolean

    Public mainHasToolbar As Boolean
    ''' <summary>
    ''' Follows the same 41-field order as ToString. Here the name is '1024x768', main is left 0,
    ''' top 0, width 607 and height 730, and the 28th field sets frontviewType to 0.
    ''' </summary>
    Public Shared stdString As String = "1024x768;0;0;607;730;False;0;333;902;397;True;False;607;0;295;333;True;False;902;0;120;730;True;False;False;True;True;0;902;0;296;333;False;False;True;607;0;295;333;False;False"
    Public Shared sCompare1 As String = "Compare;0;0;580;370;False;0;0;580;370;True;False;580;0;332;370;True;False;902;0;120;730;False;False;False;True;True;0;902;0;296;333;False;False;False;902;0;296;333;False;False"
    ''' <summary>
    ''' Both compare layouts give main 580 by 370. sCompare2 sets main's top to 370, which is
    ''' exactly sCompare1's height, so the two mains sit one above the other.
    ''' </summary>
    Public Shared sCompare2 As String = "Compare;0;370;580;370;False;0;370;580;370;True;False;580;370;332;370;True;False;902;0;120;730;False;False;False;True;True;0;902;0;296;333;False;False;False;902;0;296;333;False;False"

    ''' <summary>
    ''' Only the name is set; rectangles start empty and every flag is False.
    ''' </summary>
    Public Sub New(ByVal layoutname As String)
        name = layoutname
    End Sub

    Public Sub WriteToFile(ByVal sw As StreamWriter)
        sw.WriteLine(ToString)
    End Sub


    ''' <summary>
    ''' Each Rectangle is written as Left, Top, Width and Height (not Right and Bottom), and
    ''' frontviewType as its integer value via CInt. Values alternate with ';' in 81 slots, giving
    ''' 41 fields. The order is not declaration order: frontviewType follows the three window flags,
    ''' and mainHasToolbar sits between panoview and d3dview.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim out(80) As String

        out(0) = name.Replace(";", "_")
        out(1) = ";"
        out(2) = main.Left.ToString
        out(3) = ";"
        out(4) = main.Top.ToString
        out(5) = ";"
        out(6) = main.Width.ToString
        out(7) = ";"
        out(8) = main.Height.ToString
        out(9) = ";"
        out(10) = mainIsTopMost.ToString
        out(11) = ";"
        out(12) = overview.Left.ToString
        out(13) = ";"
        out(14) = overview.Top.ToString
        out(15) = ";"
        out(16) = overview.Width.ToString
        out(17) = ";"
        out(18) = overview.Height.ToString
        out(19) = ";"
        out(20) = overviewWasOpen.ToString
        out(21) = ";"
        out(22) = overviewIsTopMost.ToString
        out(23) = ";"
        out(24) = frontview.Left.ToString
        out(25) = ";"
        out(26) = frontview.Top.ToString
        out(27) = ";"
        out(28) = frontview.Width.ToString
        out(29) = ";"
        out(30) = frontview.Height.ToString
        out(31) = ";"
        out(32) = frontviewWasOpen.ToString
        out(33) = ";"
        out(34) = frontviewIsTopMost.ToString
        out(35) = ";"
        out(36) = sectview.Left.ToString
        out(37) = ";"
        out(38) = sectview.Top.ToString
        out(39) = ";"
        out(40) = sectview.Width.ToString
        out(41) = ";"
        out(42) = sectview.Height.ToString
        out(43) = ";"
        out(44) = sectviewWasOpen.ToString
        out(45) = ";"
        out(46) = sectviewIsTopMost.ToString
        out(47) = ";"
        out(48) = magneticResizeAndMove.ToString
        out(49) = ";"
        out(50) = bringAllWndsToFront.ToString
        out(51) = ";"
        out(52) = moveAllWndsWithMain.ToString
        out(53) = ";"
        out(54) = CInt(frontviewType).ToString
        out(55) = ";"
        out(56) = panoview.Left.ToString
        out(57) = ";"
        out(58) = panoview.Top.ToString
        out(59) = ";"
        out(60) = panoview.Width.ToString
        out(61) = ";"
        out(62) = panoview.Height.ToString
        out(63) = ";"
        out(64) = panoviewWasOpen.ToString
        out(65) = ";"
        out(66) = panoviewIsTopMost.ToString
        out(67) = ";"
        out(68) = mainHasToolbar.ToString
        out(69) = ";"
        out(70) = d3dview.Left.ToString
        out(71) = ";"
        out(72) = d3dview.Top.ToString
        out(73) = ";"
        out(74) = d3dview.Width.ToString
        out(75) = ";"
        out(76) = d3dview.Height.ToString
        out(77) = ";"
        out(78) = d3dviewWasOpen.ToString
        out(79) = ";"
        out(80) = d3dviewIsTopMost.ToString

        Return String.Concat(out)
    End Function

End Class
