Imports System.Runtime.InteropServices

''' <summary>
''' Volume Interface used to represent the volume of grout used in the grout tool being used in the 
''' current overlay.
''' </summary>
''' <remarks></remarks>
<Guid("D411E8F4-7BC6-4c11-AC95-7300CF105902"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComVisible(True)> _
Public Interface IVolume
    Inherits IPropertyChangedEvents

    ''' <summary>
    ''' Sets or returns the actual value of the volume. This value can be either in liters or gallons
    ''' depending on the unit type.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Value() As Single

    ''' <summary>
    ''' Returns the Value property of the object to the desired number of decimal places. The default 
    ''' value is 2.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property ValueString() As String

    ''' <summary>
    ''' Represents the type of unit that the volume is reported in based on the TORVOTEC DATA 1 volume pulse wheel.
    ''' </summary>
    ''' <remarks></remarks>
    Enum VolumeUnits
        ''' <summary>
        ''' Gallons = 0 and Liters = 1 by position, so an unassigned value means Gallons. Value
        ''' is read in whichever unit is selected. Because TicksPerUnit counts ticks per unit,
        ''' 250 ticks at 100 ticks per unit makes 2.5 units. Reordering changes the numbers COM
        ''' clients hold.
        ''' </summary>
        Gallons
        Liters
    End Enum

    ''' <summary>
    ''' Sets or returns the unit type that the volume is using.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Units() As VolumeUnits

    ''' <summary>
    ''' Number of ticks on the volume counter per gallon that is counted.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property TicksPerUnit() As Integer

    ''' <summary>
    ''' Determines if the volume is loaded into one of the cells in the On Screen Display.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Enabled() As Boolean


    ''' <summary>
    ''' Determines if the volume should be recorded to the audio track of the current tape.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Record() As Boolean


    ''' <summary>
    ''' Sets or returns the decimalPlaces that will be used when displaying volume information
    ''' with the library.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property DecimalPlaces() As Integer

End Interface
