Imports System.Runtime.InteropServices

''' <summary>
''' Propety changed event is raised when a property has been changed either with in the overlay or
''' by the user.
''' </summary>
''' <remarks></remarks>
Public Delegate Sub PropertyChangedDelegate()


''' <summary>
''' Interface used to raise an event when a property has been changed on the various
''' interfaces.
''' </summary>
''' <remarks></remarks>
<Guid("0D002593-1E0C-4ccf-8290-EA040D226D1C"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface IPropertyChangedEvents

    ''' <summary>
    ''' Takes no arguments, so a handler cannot tell which property changed and must re-read the
    ''' values it needs from the raising object.
    ''' </summary>
    Sub PropertyChanged()


End Interface
