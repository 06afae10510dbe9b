Imports System.Runtime.InteropServices

''' <summary>
''' Interface to represent fonts and graphics available for overlay use.
''' </summary>
''' <remarks></remarks>
<Guid("824A12A9-F64F-498e-A8FD-81FD470A713D"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComVisible(True)> _
Public Interface IFont

    ''' <summary>
    ''' Justification for a given DataRow.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Enum Justification
        ''' <summary>
        ''' Vertical values are plain numbers in the low two bits (mask &amp;H3), not flags:
        ''' Center Or Bottom gives 3, which is no member. Top is 0, so a value with no vertical
        ''' bits reads as Top.
        ''' </summary>
        Top = &H0
        Center = &H1
        Bottom = &H2

        ''' <summary>
        ''' Horizontal values are single bits above the vertical ones (mask &amp;H1C), so one
        ''' vertical and one horizontal member combine without overlap, for example Bottom Or
        ''' Right = &amp;H12.
        ''' </summary>
        Left = &H4
        Middle = &H8
        Right = &H10
    End Enum

#Region " Properties "

    ''' <summary>
    ''' Location of the FOnt within the collection. Read Only.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Index() As Integer

    ''' <summary>
    ''' If IsFont = False then IsGraphic = true.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property IsFont() As Boolean

    ''' <summary>
    ''' If IsGraphic = False then IsFont = True.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property IsGraphic() As Boolean

    ''' <summary>
    ''' True = On the carrier. False = Can be put on the the carrier.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Active() As Boolean


    ''' <summary>
    ''' Vertical justification for the image when needed.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property GraphicJustify() As Justification

    ''' <summary>
    ''' Number of rows. Property is only available when IsFont = True.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <ComVisible(False)> _
    ReadOnly Property Rows() As Integer

    ''' <summary>
    ''' Number of columns. Property is only available when IsFont = True.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <ComVisible(False)> _
    ReadOnly Property Columns() As Integer

    ''' <summary>
    ''' Height of graphic. Property is only available when IsGraphic = True.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <ComVisible(False)> _
    ReadOnly Property GraphicHeight() As Integer

    ''' <summary>
    ''' Width of the graphic. Property is only available when IsGraphic = True.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <ComVisible(False)> _
    ReadOnly Property GraphicWidth() As Integer

#End Region

End Interface
