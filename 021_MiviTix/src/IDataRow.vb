Imports System.Runtime.InteropServices

''' <summary>
''' This represents an individual line of DisplayData sent to the overlay. This is a line that 
''' can be posisitioned at any point on the overlay and contain multiple styles of FONTs.
''' </summary>
''' <remarks></remarks>
<Guid("5B836126-A098-4df3-8D37-0E40378DDEE1"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComVisible(True)> _
Public Interface IDataRow

    ''' <summary>
    ''' Color that the DataRow is set to.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ''' <remarks></remarks>
    Enum DataColor
        ''' <summary>
        ''' None is -1, outside the 0 to 9 range of real colours, and is the default both
        ''' IGOB.ColorSet arguments take when omitted. COM clients store these numbers, so
        ''' existing values must not be renumbered.
        ''' </summary>
        None = -1
        Black = 0
        Red = 1
        Green = 2
        Yellow = 3
        Blue = 4
        Fuchsia = 5
        Aqua = 6
        White = 7
        Transparent = 8
        Shadow = 9
    End Enum

    ''' <summary>
    ''' FONT types used on DataRows.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Enum ValueType
        ''' <summary>
        ''' Apart from Normal, each value is a separate bit, so types can be combined with Or,
        ''' for example Pressure Or Volume = 10. Normal is 0 and therefore never shows up in an
        ''' And test.
        ''' </summary>
        Normal = 0
        Location = 1
        Pressure = 2
        Inclination = 4
        Volume = 8
        RealTimeClock = 16
    End Enum

    ''' <summary>
    ''' Uses the same enum as the TypeOnly argument of IGOB.Refresh, whose default is Normal.
    ''' </summary>
    Property DataType() As ValueType

    ''' <summary>
    ''' Color of the background.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property BackColor() As DataColor

    ''' <summary>
    ''' Color of the text.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property ForeColor() As DataColor

    ''' <summary>
    ''' Combined string of FontID and alternate display.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <ComVisible(False)> _
    ReadOnly Property ColorString() As String

    ''' <summary>
    ''' True = Labels show up for each dynamically displayed field.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property ShowDynamicLabels() As Boolean

    ''' <summary>
    ''' Represents the raw string of characters for the column.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property RawData() As String

    ''' <summary>
    ''' Page that the given row is associated with.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Page() As Integer

    ''' <summary>
    ''' Number representing the row that the DataRow represent.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Rows() As Integer

    ''' <summary>
    ''' Index of the DataRow as addressed in the DisplayData.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Index() As Integer

End Interface
