Imports System.Runtime.InteropServices

''' <summary>
''' Interface that is used to intecract with the pressure monitor.
''' </summary>
''' <remarks></remarks>
<Guid("078AE1FB-668B-4f82-9ACF-178D1A731AD3"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComVisible(True)> _
Public Interface IPressure
    Inherits IPropertyChangedEvents

#Region " Methods "

    ''' <summary>
    ''' Zeroes the pressure so that the interface can start from a zero value. This function is
    ''' necessary when crossing permissable boundaries such as municiple boundaries.
    ''' </summary>
    ''' <remarks></remarks>
    Sub ZeroPressure()

#End Region


#Region " Properties "

    ''' <summary>
    ''' Actual pressure value. This value is reported in PSI when the unit type is English and
    ''' is reported in bars when the unit type is metric.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Value() As Single

    ''' <summary>
    ''' Returns the value rounded to the specified number of decimal places.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property ValueString() As String

    ''' <summary>
    ''' Determines the maximum value that the library should be looking for based on the system.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property MaxValue() As Single

    ''' <summary>
    ''' Represents the range that the pressure transducer uses when returning a voltage.
    ''' </summary>
    ''' <remarks></remarks>
    Enum PressureVoltageRange
        ''' <summary>
        ''' Implicit values are ZeroToFive = 0, NegFiveToPosFive = 1, ZeroToTen = 2, matching
        ''' IInclination.InclinationVoltageRange member for member. The numbers name spans, not
        ''' voltages. Reordering breaks any cast between the two enums and the values COM
        ''' clients have stored.
        ''' </summary>
        ZeroToFive
        NegFiveToPosFive
        ZeroToTen
    End Enum

    ''' <summary>
    ''' Returns the voltage range that is being used by the grout pressure transducer. The
    ''' range is translated into inches of grout pressure.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property VoltageRange() As PressureVoltageRange

    ''' <summary>
    ''' Determines if the pressure on the overlay is alread enabled.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Enabled() As Boolean

    ''' <summary>
    ''' Sets or returns if the pressure value should be saved on the captured tape.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Record() As Boolean

    ''' <summary>
    ''' Sets or returns the number of decimal places that are used to display grout pressure.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property DecimalPlaces() As Integer

    ''' <summary>
    ''' Represents the type of units that can be used to represent the grout pressure within the 
    ''' library.
    ''' </summary>
    ''' <remarks></remarks>
    Enum PressureUnits
        ''' <summary>
        ''' PSI = 0 and Bars = 1 by position, so an unassigned value means PSI. Value is
        ''' documented as following this unit. 1 bar is about 14.504 psi, so a pressure of 100
        ''' psi reads about 6.895 when reported in bars. Reordering changes the numbers COM
        ''' clients hold.
        ''' </summary>
        PSI
        Bars
    End Enum

    ''' <summary>
    ''' Unit type is why grout pressure is measured. PSI is generally used with English units while
    ''' bars are used for Metric.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Units() As PressureUnits

#End Region

End Interface
