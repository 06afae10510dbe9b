Imports System.Runtime.InteropServices

''' <summary>
''' Interface used to interact with the inclination properties of the camera.
''' </summary>
''' <remarks></remarks>
<Guid("2305FF2D-CB3C-4b43-B5F2-C2F97C39FBA7"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComVisible(True)> _
Public Interface IInclination
    Inherits IPropertyChangedEvents

#Region " Methods "

    ''' <summary>
    ''' Sets the Inclination to Zero.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Zero()

#End Region

#Region " Properties "

    ''' <summary>
    ''' Returns or sets the inclination value of the pipe being surpveyed. This value is returned in degrees.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Value() As Single

    ''' <summary>
    ''' Returns a string of the inclination rounded to the second decimal point. Only
    ''' the last digit is flashing on the screen.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property ValueString() As String

    ''' <summary>
    ''' Sets or returns the maximum inclination value that should be expected within the system.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property MaxValue() As Single

    ''' <summary>
    ''' Sets or returns the minimum inclination value that should be expected within the system.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property MinValue() As Single

    ''' <summary>
    ''' Represents the voltage range that is returned by the inclination resolver.
    ''' </summary>
    ''' <remarks></remarks>
    Enum InclinationVoltageRange
        ''' <summary>
        ''' Values are implicit by position: ZeroToFive = 0, NegFiveToPosFive = 1, ZeroToTen =
        ''' 2. They name voltage spans but equal no voltage, so code must branch on the member
        ''' rather than use its number in arithmetic. ZeroToFive covers 5 V, while the other two
        ''' each cover 10 V. IPressure.PressureVoltageRange has the same members and numbers but
        ''' is a separate type. Converting between them needs an explicit cast, which stays
        ''' correct only while both orders match.
        ''' </summary>
        ZeroToFive
        NegFiveToPosFive
        ZeroToTen
    End Enum

    ''' <summary>
    ''' Sets or returns the voltage range that the Inclination uses as input. This range determines what is returned as the actual inclination value. Will
    ''' automatically be set based on the unit type selected by the user.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property VoltageRange() As InclinationVoltageRange

    ''' <summary>
    ''' Determines if the Inclination group is enabled on the screen.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Enabled() As Boolean

    ''' <summary>
    ''' Sets or returns if the inclination is currently being recorded on the current tape.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Record() As Boolean

    ''' <summary>
    ''' Sets or returns the decimal count that will be used when displaying inclination information. The number of decimal 
    ''' places that will be displayed. There is a maximum of 2 decimal places.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property DecimalPlaces() As Integer

#End Region

End Interface
