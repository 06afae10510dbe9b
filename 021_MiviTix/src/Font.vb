Imports System.Runtime.InteropServices

''' <summary>
''' One font or graphic installed in the overlay unit. The device driver fills it in through the
''' Friend setters as the unit reports it; a caller picks the font in use by setting Active.
''' </summary>
<Guid("A6D1C2E4-5B7F-4E8A-9C3D-1F2E3A4B5C61"), ComVisible(True)> _
Public Class Font
    Implements IFont

    <ComVisible(False)> Friend mobjFonts As Fonts = Nothing
    <ComVisible(False)> Private mintIndex As Integer = 0
    <ComVisible(False)> Private mbolIsFont As Boolean = False
    <ComVisible(False)> Private mbolIsGraphic As Boolean = False
    <ComVisible(False)> Private mbolActive As Boolean = False
    <ComVisible(False)> Private mintColumns As Integer = 0
    <ComVisible(False)> Private mintRows As Integer = 0
    <ComVisible(False)> Private menuJustify As IFont.Justification = IFont.Justification.Top Or IFont.Justification.Left

#Region " Friend setters used by the device drivers "
    ''' <summary>
    ''' Marks the font the unit reports as current; no command goes to the unit.
    ''' </summary>
    Friend WriteOnly Property SetActive() As Boolean
        Set(ByVal value As Boolean)
            mbolActive = value
            If value And Not IsNothing(mobjFonts) Then mobjFonts.MarkActive(Me)
        End Set
    End Property

    Friend WriteOnly Property SetIndex() As Integer
        Set(ByVal value As Integer)
            mintIndex = value
        End Set
    End Property

    Friend WriteOnly Property SetIsFont() As Boolean
        Set(ByVal value As Boolean)
            mbolIsFont = value
        End Set
    End Property

    Friend WriteOnly Property SetIsGraphic() As Boolean
        Set(ByVal value As Boolean)
            mbolIsGraphic = value
        End Set
    End Property

    Friend WriteOnly Property SetColumns() As Integer
        Set(ByVal value As Integer)
            mintColumns = value
            If mbolActive And Not IsNothing(mobjFonts) Then mobjFonts.SizeChanged()
        End Set
    End Property

    Friend WriteOnly Property SetRows() As Integer
        Set(ByVal value As Integer)
            mintRows = value
            If mbolActive And Not IsNothing(mobjFonts) Then mobjFonts.SizeChanged()
        End Set
    End Property
#End Region

#Region " Properties "
    Public ReadOnly Property Index() As Integer Implements IFont.Index
        Get
            Return mintIndex
        End Get
    End Property

    Public ReadOnly Property IsFont() As Boolean Implements IFont.IsFont
        Get
            Return mbolIsFont
        End Get
    End Property

    Public ReadOnly Property IsGraphic() As Boolean Implements IFont.IsGraphic
        Get
            Return mbolIsGraphic
        End Get
    End Property

    ''' <summary>
    ''' Setting True makes this the font in use: the collection raises ActiveChanged, and the
    ''' device selects it on the unit. False is ignored; another font's Active replaces it.
    ''' </summary>
    Public Property Active() As Boolean Implements IFont.Active
        Get
            Return mbolActive
        End Get
        Set(ByVal value As Boolean)
            If value = False Or mbolActive Then Exit Property
            mbolActive = True
            If Not IsNothing(mobjFonts) Then
                mobjFonts.MarkActive(Me)
                mobjFonts.ActiveChangedBy(Me)
            End If
        End Set
    End Property

    Public Property GraphicJustify() As IFont.Justification Implements IFont.GraphicJustify
        Get
            Return menuJustify
        End Get
        Set(ByVal value As IFont.Justification)
            menuJustify = value
        End Set
    End Property

    Public ReadOnly Property Rows() As Integer Implements IFont.Rows
        Get
            Return mintRows
        End Get
    End Property

    Public ReadOnly Property Columns() As Integer Implements IFont.Columns
        Get
            Return mintColumns
        End Get
    End Property

    ''' <summary>
    ''' A graphic fills the font's grid.
    ''' </summary>
    Public ReadOnly Property GraphicHeight() As Integer Implements IFont.GraphicHeight
        Get
            Return mintRows
        End Get
    End Property

    Public ReadOnly Property GraphicWidth() As Integer Implements IFont.GraphicWidth
        Get
            Return mintColumns
        End Get
    End Property
#End Region

End Class
