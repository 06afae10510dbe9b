Imports System.Runtime.InteropServices

''' <summary>
''' Represents the operations in regards to lateral information that is tracked.
''' </summary>
''' <remarks></remarks>
<Guid("7AE1B9C8-FBCF-474d-AD4E-854538023BF5"), ComVisible(True)> _
Public Interface ILateralInfo
    Inherits IPropertyChangedEvents

    ''' <summary>
    ''' Determines if LateralInfo should be displayed on the on screen display
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Enabled As Boolean

    ''' <summary>
    ''' Sets or returs if the CAM is loking down the center of the pipe.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Value As Boolean

End Interface
