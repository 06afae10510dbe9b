Imports System.Runtime.InteropServices

''' <summary>
''' Top level interface that is used to allow access to the underlying overlay.
''' </summary>
''' <remarks></remarks>
<Guid("27114F04-D1AE-44ff-BFF1-EFD78444C95E"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComVisible(True)> _
Public Interface IGOB

#Region "   Methods     "

    ''' <summary>
    ''' Clears any data that has been previously written to the carrier.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Clear()

    ''' <summary>
    ''' Moves the carrier up one step.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Up()

    ''' <summary>
    ''' Moves the carrier down one step.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Down()

    ''' <summary>
    ''' Moves the carrier left one step.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Left()

    ''' <summary>
    ''' Moves the carrier right one step.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Right()

    ''' <summary>
    ''' Refreshes elements of the overlay. TypeOnly can be used to isolate a single
    ''' FONT type of element and update only that portion of the carrier.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, _
                     Optional ByVal Syncronize As Boolean = False)

    ''' <summary>
    ''' Shuts down the communications ports and releases the object. Overlay VL2000, VL3000 automatically
    ''' resume the genlock signal after this call has been made. The VL5000 sends a command to the on-screen
    ''' display unit that will automatically absorb the genlock signal.
    ''' </summary>
    ''' <remarks></remarks>
    Sub ReleaseObject()

    ''' <summary>
    ''' During an Overlay only the background color of the screen can be changed.
    ''' </summary>
    ''' <remarks></remarks>
    Sub ColorSet(Optional ByVal ForeColor As IDataRow.DataColor = IDataRow.DataColor.None, _
                 Optional ByVal BackColor As IDataRow.DataColor = IDataRow.DataColor.None)

    ''' <summary>
    ''' Counterpart of ColorSet. Both colours come back through ByRef arguments, so a caller
    ''' that passes a literal or an expression instead of a variable loses the returned value.
    ''' </summary>
    Sub ColorGet(ByRef ForeColor As IDataRow.DataColor, ByRef BackColor As IDataRow.DataColor)

    ''' <summary>
    ''' Version of the underlying product current being used as format TORVOTEC DATA 1.XX.XX where the XX
    ''' represents the version information.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Function ApplicationVersion() As String

    ''' <summary>
    ''' Initiates the process of communciate with the specified overlay based on the type passed in.
    ''' An overlay object of the type specified is returned to the calling function.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Function GetOverlay(Optional ByVal PortNames As String = "", _
                        Optional ByVal Type As OverlayTypes = OverlayTypes.PII) As IGOB

    ''' <summary>
    ''' Retrieves the com ports that are available on the machine provided that the computer is a desktop. For
    ''' a laptop computer only ethernet is available.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Function GetPorts() As String

#End Region

#Region "   Properties      "

    ''' <summary>
    ''' Amount of data stored in buffer.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property CommBuffer() As Integer

    ''' <summary>
    ''' Types of overlay units that the library can communicate with.
    ''' </summary>
    ''' <remarks></remarks>
    <ComVisible(True)> _
    Enum OverlayTypes
        ''' <summary>
        ''' Except None, each value is a single bit, so the order of the listing does not matter
        ''' and types can be combined with Or, for example VL2000 Or VL3000 = 6. GetOverlay
        ''' defaults to PII, and DetectionError reports one of these values. A new type needs an
        ''' unused bit; the next one after K2 is 16384. COM clients store these numbers, so
        ''' existing values must stay as they are.
        ''' </summary>
        None = 0
        PODPassive = 64
        PODActive = 32
        PII = 1
        VL2000 = 2
        VL3000 = 4
        ProData = 8
        iPek = 16
        Rausch = 128
        XBob4 = 256
        MIRAVEL = 512
        VL5000 = 1024
        ISTOSD = 2048
        VT150 = 4096
        K2 = 8192
    End Enum

    ''' <summary>
    ''' Type of overlay being used for comunication.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Type() As OverlayTypes

    ''' <summary>
    ''' Leading compensation is used to anticipate tool to carrier placement when working with 
    ''' high speed overlay applications. The is usually specified in in 1/100 of an inch
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Compensation() As IOverlayCompensation

    ''' <summary>
    ''' Holds the current column that the overlay thinks it is located at when the Location 
    ''' marker has been found.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Column() As Integer

    ''' <summary>
    ''' Holds the current row that the overlay thinks it is loacated at when the Location
    ''' marker has been found.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Row() As Integer

    ''' <summary>
    ''' Location along the length of the pipeline to overlay the given data. Measured in feet.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Location() As Single

    ''' <summary>
    ''' Used when the tool is running up hill. By specifyign true the overlay will move up thr column
    ''' as opposed to down the column when defining an image on the screen.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Reverse() As Boolean

    ''' <summary>
    ''' Calculated flow value based from the pulse wheel from the camera.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property VolumePerMinute() As IVolume

    ''' <summary>
    ''' Determine the angle that the camera is pointing down the length of the pipeline.
    ''' This inclination is measured in degrees.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property CameraInclination() As IInclination

    ''' <summary>
    ''' Display pages collection holds all of the pages and the dataRows that represent the screen
    ''' layout that is written to the overlay.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property DisplayPages() As IPages

    ''' <summary>
    ''' Grout pressue for a given machine.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property GroutPressure() As IPressure

    ''' <summary>
    ''' Collection to easily access dataRows that are part of DisplayPages collection.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Data() As IDisplayData


    ''' <summary>
    ''' Collection of Fonts and graphics that are located on the screen.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Fonts() As IFonts

    ''' <summary>
    ''' Sets or returns if the camera is looking down the center of the pipe.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Lateral() As ILateralInfo

    ''' <summary>
    ''' Specifies the style of overlay that will be used based on the variables that have been
    ''' preset in the unit. This style is set independently of the overlay object.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <ComVisible(True)> _
    Enum OverlayStyle

        ''' <summary>
        ''' Unit will not output any text to the on screen display.
        ''' </summary>
        ''' <remarks></remarks>
        None = 0

        ''' <summary>
        ''' Labels will show up when the pressure, volume information displays.
        ''' </summary>
        ''' <remarks></remarks>
        Labels = 1

        ''' <summary>
        ''' Only the top line of the screen will show information.
        ''' </summary>
        ''' <remarks></remarks>
        FootageOnly = 2

        ''' <summary>
        ''' None of the cell information will show in the display.
        ''' </summary>
        ''' <remarks></remarks>
        FieldsOnly = 4

        ''' <summary>
        ''' Only the title of the display will be shown.
        ''' </summary>
        ''' <remarks></remarks>
        TitleOnly = 8
    End Enum

    ''' <summary>
    ''' OverlayStyle values other than None are distinct bits, so a Style combining several is
    ''' representable, for example Labels Or FootageOnly = 3. None is 0 and shares no bit with
    ''' any other value.
    ''' </summary>
    Property Style() As OverlayStyle


    ''' <summary>
    ''' Sets or returns value of the title for the pipeline that's being surveyed.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property TitleInfo() As ITitle

    ''' <summary>
    ''' Determines the version of code that the overlay is using.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Version() As String

    ''' <summary>
    ''' Returns the comunication port that's currently being used by the overlay.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Port() As String

    ''' <summary>
    ''' Prevents the refresh from occuring when more than one call has been sent to the 
    ''' library so all the calls can be processed together. Set to True to prevent refreshing
    ''' and set to false to allow the library to send commands right away.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property HoldRefresh() As Boolean

#End Region

#Region " Refactored Properties "

    ''' <summary>
    ''' Method of storing that FONT type that will be used.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Enum OverlayMode
        ''' <summary>
        ''' Values are implicit by position, Font = 0 and Graphic = 1. Inserting or reordering
        ''' members changes the numbers COM clients have already stored. A field of this type
        ''' that is never assigned holds Font.
        ''' </summary>
        Font
        Graphic
    End Enum

    ''' <summary>
    ''' Method of storing the FONT type based on Font or Graphic. This property can not be set when there are
    ''' any rows in the DataRows Collection.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Mode() As OverlayMode

    ''' <summary>
    ''' Returns or sets the whiteness level that is being used for the current overlay object. Defaults to 
    ''' 32.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property WhitenessLevel() As Integer

    ''' <summary>
    ''' Sets or returns the blackness level that is used in the current overlay object. Defaults to 0;
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property BlacknessLevel() As Integer


    ''' <summary>
    ''' Unit type that is currently being used by the library.
    ''' </summary>
    ''' <remarks></remarks>
    <ComVisible(True)> _
    Enum UnitTypes
        ''' <summary>
        ''' English is 0 and Metric is 1 by position. English units also sit at 0 in
        ''' IPressure.PressureUnits (PSI) and IVolume.VolumeUnits (Gallons), so a
        ''' zero-initialised value of any of the three picks the English choice. Reordering
        ''' members would break that alignment and the numbers COM clients hold.
        ''' </summary>
        English
        Metric
    End Enum

    ''' <summary>
    ''' Gets or sets the current unit type for the overlay. When set to English the default units of the product are English units.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Units() As UnitTypes

#End Region

End Interface
