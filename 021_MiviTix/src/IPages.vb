Imports System.Runtime.InteropServices

''' <summary>
''' Stores all of the pages that are to be displayed on the overlay.
''' </summary>
''' <remarks></remarks>
<Guid("AD6EBB85-F004-4c29-AE42-A5B836558633"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComVisible(True)> _
Public Interface IPages
    Inherits IPropertyChangedEvents


    ''' <summary>
    ''' Number of pages that are to be displayed on the unti.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Count() As Integer

End Interface
