Imports System.Runtime.InteropServices

''' <summary>
''' Used to correct overlay output for the appearance of being ahead of the carrier when running at high speeds such as 100 feet per minute or faster.
''' </summary>
''' <remarks></remarks>
<Guid("E80F0947-199D-4704-9F26-A1387A7B4E3C"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComVisible(True)> _
Public Interface IOverlayCompensation
    Inherits IPropertyChangedEvents

    ''' <summary>
    ''' Sets or returns the compensation level used to compensate for “leading” or “lagging” when using a high speed overlay unit. This helps to display information closer to
    ''' its actual location on the carrier. Leading can cause the carrier to look unsynchronized due to the typically slow communication speeds of serial ports.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Value() As Single

    ''' <summary>
    ''' Determines if the leading compensation center should be used to adjust the information on the overlay or not.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Enabled() As Boolean

End Interface
