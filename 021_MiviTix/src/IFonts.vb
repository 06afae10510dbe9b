Imports System.Runtime.InteropServices

''' <summary>
''' Interface for handling the Font collection.
''' </summary>
''' <remarks></remarks>
<Guid("678A98B0-F6A7-4389-90A6-22C375EF7202"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComVisible(True)> _
Public Interface IFonts
    Inherits System.Collections.IEnumerable

#Region " Properties "

    ''' <summary>
    ''' Total number of graphics available to the overlay. This total is based on the fonts 
    ''' that are defined as graphics.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property GraphicTotal() As Integer

    ''' <summary>
    ''' Total number of fonts available to the overlay.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property FontTotal() As Integer

    ''' <summary>
    ''' Total number of both fonts and graphics available to the overlay.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Total() As Integer

    ''' <summary>
    ''' Active Font on the overlay.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property ActiveFont() As Object

    ''' <summary>
    ''' Active graphic on the overlay.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property ActiveGraphic() As Object


#End Region

    ' No Methods

End Interface
