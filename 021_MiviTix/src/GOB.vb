' Base object for a text overlay device reached over a serial port, shown to COM clients through
' IGOB. The constructor builds the helper objects (inclination, compensation, display rows, pages,
' fonts, pressure, title, volume, lateral info and the port) and hooks their change events.
' Changes to the display rows come back through DataChanged, which formats each row's text from
' the current units and helper values and then calls the overridable Refresh, unless HoldRefresh
' is set. GetOverlay finds a device: on the plain class it asks each device subclass in turn, and
' on a subclass it opens candidate ports and runs that subclass's own connection test. Dispose
' unhooks the events, drains and closes the port and clears every helper field.
Option Explicit On
Option Strict On

Imports System.IO.Ports
Imports System.Threading
Imports System.ComponentModel
Imports System.Runtime.InteropServices


''' <summary>
''' ComSourceInterfaces exposes the events of ILocationChanged to COM clients as connection-point
''' events, and the fixed Guid keeps the class identity stable for clients that are registered
''' against it.
''' </summary>
<Guid("4467EDC2-9229-4d4c-B1A3-26198B97C9DD"), ComVisible(True), ComSourceInterfaces(GetType(ILocationChanged))> _
Public Class GOB
    Inherits Component
    Implements IGOB

    ''' <summary>
    ''' Raised for each port or detection failure met during GetOverlay, and forwarded from the
    ''' temporary device objects that GetOverlay creates through RaiseDetectionError.
    ''' </summary>
    Public Event DetectionError As DetectionErrorDelegate

    Friend Event OverlayTest(ByRef bolOK As Boolean, _
                             ByRef ErrorType As ILocationChanged.ErrorType, _
                             ByRef ErrorText As String)

#Region "Declarations"
    ''' <summary>
    ''' Gives the version of the running application as a string built by Version.ToString, not the
    ''' device version that the Version property returns.
    ''' </summary>
    Public Function ApplicationVersion() As String Implements IGOB.ApplicationVersion
        Return My.Application.Info.Version.ToString
    End Function

    ''' <summary>
    ''' Opened only by GetOverlay and ErrorReceived. GetOverlay replaces it with a fresh, closed
    ''' SerialPort whenever Open fails, and Dispose sets it to Nothing, so any member that reads it
    ''' must allow for both cases.
    ''' </summary>
    <ComVisible(False)> Protected Friend WithEvents mobjPort As SerialPort = Nothing    ' holds serial port to overlay
    ''' <summary>
    ''' Set up with the field, before the constructor runs. It is started only when a RealTimeClock
    ''' row is formatted in DataChanged, and stopped only when such a row is removed (RowRemoving).
    ''' </summary>
    <ComVisible(False)> Protected Friend WithEvents mobjTimer As New Timers.Timer(1000)
    <ComVisible(False)> Protected Friend WithEvents mobjInclination As Inclination = Nothing ' Holds inclination object
    <ComVisible(False)> Protected Friend WithEvents mobjCompensation As OverlayCompensation = Nothing ' Holds compensation object
    <ComVisible(False)> Protected Friend WithEvents mobjData As DisplayData = Nothing ' holds Data object
    <ComVisible(False)> Protected Friend mobjPages As Pages = Nothing
    <ComVisible(False)> Protected Friend WithEvents mobjFonts As Fonts = Nothing
    <ComVisible(False)> Protected Friend WithEvents mobjGrout As Pressure = Nothing
    <ComVisible(False)> Protected Friend mobjTitle As Title = Nothing
    <ComVisible(False)> Protected Friend WithEvents mobjVolume As Volume = Nothing
    <ComVisible(False)> Protected Friend WithEvents mobjLateral As LateralInfo = Nothing
    ''' <summary>
    ''' Set at the start of Dispose, and set back to False by GetOverlay once a port has opened and
    ''' the device test is about to run.
    ''' </summary>
    <ComVisible(False)> Protected Friend mbolDisposing As Boolean = False  ' Determines if destructor has been called
    <ComVisible(False)> Protected Friend mstrVersion As String = ""
    ''' <summary>
    ''' Kept between 0 and the active font's column count by the Column setter; DataChanged's width
    ''' (AvailableColumns) is the font's columns minus this value.
    ''' </summary>
    <ComVisible(False)> Protected Friend mintColumn As Integer = 0 ' Column in overlay to start text
    ''' <summary>
    ''' Kept between 0 and the active font's row count minus one by the Row setter.
    ''' </summary>
    <ComVisible(False)> Protected Friend mintRow As Integer = 0 ' Row    in overlay to start text

    'Time out waiting for overlay response
    <ComVisible(False)> Private mintCommBuffer As Integer = 15
    ''' <summary>
    ''' When True, DataChanged skips its call to Refresh. ColorSet turns it on for the length of its
    ''' row loop and then puts back the earlier value.
    ''' </summary>
    <ComVisible(False)> Private mbolHoldRefresh As Boolean = False

    ''' <summary>
    ''' Colours that DataChanged copies onto a row each time that row changes; ColorSet sets them,
    ''' ColorGet reads them.
    ''' </summary>
    <ComVisible(False)> Private menuForeColor As IDataRow.DataColor = IDataRow.DataColor.White
    <ComVisible(False)> Private menuBackColor As IDataRow.DataColor = IDataRow.DataColor.Transparent

    ''' <summary>
    ''' A bit set. The Labels bit and the FootageOnly bit are each acted on separately by the Style
    ''' setter and by DataChanged.
    ''' </summary>
    <ComVisible(False)> Protected Friend menuStyle As OverlayStyle = OverlayStyle.None
    <ComVisible(False)> Private menuUnitType As IGOB.UnitTypes = IGOB.UnitTypes.English

#End Region

#Region "Constructor"
    ''' <summary>
    ''' The helper objects must exist before any property or event handler runs, because most
    ''' members use them without first checking for Nothing.
    ''' </summary>
    Public Sub New()
        ' Create objects
        CreateObjects()
    End Sub
#End Region

#Region "Create Objects"
    ''' <summary>
    ''' Handles any serial error other than a framing error by trying to flush, then closing the
    ''' port, waiting 200 ms and opening it again. Every failure in these steps is swallowed, so the
    ''' port may be left closed.
    ''' </summary>
    Private Sub ErrorReceived(ByVal sender As Object, _
                              ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles mobjPort.ErrorReceived

        ' Framing errors are ignored here, and the port stays open as it is.
        If e.EventType <> SerialError.Frame Then
            ' Thread.ResetAbort cancels a pending thread abort so the thread keeps running. The
            ' same catch pattern is used in most members of this class.
            Try
                mobjPort.BaseStream.Flush()
            Catch oExc As ThreadAbortException
                ' Unable to clear buffer - Ignoring the problem.
                Thread.ResetAbort()
            Catch oExc As Exception
                ' Unable to clear buffer - Ignoring the problem.
            End Try

            ' Close is followed by DoEvents and a 200 ms pause before Open, the same
            ' close-and-wait sequence that GetOverlay uses between ports.
            Try
                ' Start by closing the port
                mobjPort.Close()
                ' Lets queued window messages and port events be handled while the port is closed.
                System.Windows.Forms.Application.DoEvents()
                Thread.Sleep(200)

                ' Re-open port
                mobjPort.Open()

            Catch oExc As ThreadAbortException

                Thread.ResetAbort()

            Catch oExc As Exception


            End Try
        End If
    End Sub
    ''' <summary>
    ''' Creates the Inclination, Compensation, Pressure, Title, Volume, Lateralinfo, serial port, Data, Pages, and Fonts objects
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreateObjects()
        ' Any exception stops the sequence and leaves the remaining fields unset. The port is
        ' created last, so GetOverlay treats a missing port as a sign that it has to rebuild the
        ' objects.
        Try
            ' Create inclination object
            mobjInclination = New Inclination
            ' Each handler added here is matched by a RemoveHandler in Dispose; a new handler
            ' needs both, or a disposed helper keeps a reference to this object.
            AddHandler mobjInclination.InclinationChanged, AddressOf InclicationChanged

            ' Create Compensation Object
            mobjCompensation = New OverlayCompensation(False, 1.0)
            AddHandler mobjCompensation.CompensationChanged, AddressOf CompensationChanged

            ' Create the Data object
            mobjData = New DisplayData
            ' RawDataChanged drives DataChanged, the one place where a row's text is built from
            ' the current units and helper values.
            AddHandler mobjData.RawDataChanged, AddressOf DataChanged
            AddHandler mobjData.ColorChanged, AddressOf DataColorChanged
            AddHandler mobjData.ShowDynamicChanged, AddressOf DataDynamicChanged
            AddHandler mobjData.RowRemoving, AddressOf RowRemoving

            ' Pages and its PagesChanged handler are wired up here, and the handler does nothing
            ' in this class.
            mobjPages = New Pages
            AddHandler mobjPages.PagesChanged, New PropertyChangedDelegate(AddressOf Me.PagesChanged)

            ' Create the Font Object
            mobjFonts = New Fonts
            ' When the active font changes size, this keeps the data rows' width and height in
            ' step with the new font.
            AddHandler mobjFonts.ColumnsRowsChanged, AddressOf CurrentFontColumnsRowsChanged

            ' Create the Pressure object
            mobjGrout = New Pressure
            AddHandler mobjGrout.PressureChanged, New PropertyChangedDelegate(AddressOf Me.PressureChanged)

            ' Create title object
            mobjTitle = New Title
            AddHandler mobjTitle.TitleChanged, New Title.TitleChangedEventHandler(AddressOf Me.TitleChanged)

            mobjVolume = New Volume
            AddHandler mobjVolume.VolumeChanged, New PropertyChangedDelegate(AddressOf Me.VolumeChanged)

            mobjLateral = New LateralInfo
            AddHandler mobjLateral.LateralChanged, New PropertyChangedDelegate(AddressOf Me.LateralChanged)

            ' create serial port
            mobjPort = New SerialPort
        Catch oExc As ThreadAbortException

            Thread.ResetAbort()

        Catch oExc As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Removing the row that shows the clock stops the one-second timer that DataChanged started
    ''' for it; other row types have no effect here.
    ''' </summary>
    Private Sub RowRemoving(ByVal row As IDataRow)
        Try
            If row IsNot Nothing Then
                If row.DataType = IDataRow.ValueType.RealTimeClock Then mobjTimer.Stop()
            End If
        Catch oExc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Width is the font's columns minus the starting column. For example, a 40-column font with
    ''' Column set to 5 leaves 35 columns; the row count is taken from the font unchanged.
    ''' </summary>
    Private Sub CurrentFontColumnsRowsChanged()
        Try
            ' The non-short-circuit And is fine here because IsNothing never throws on either
            ' operand.
            If Not IsNothing(mobjData) And Not IsNothing(mobjFonts) Then
                mobjData.AvailableColumns = CType(mobjFonts.ActiveFont, Font).Columns - mintColumn
                mobjData.AvailableRows = CType(mobjFonts.ActiveFont, Font).Rows
            End If
        Catch oExc As ThreadAbortException

            Thread.ResetAbort()

        Catch OExc As Exception

        End Try
    End Sub
#End Region

#Region "Dispose"
    ''' <summary>
    ''' Cleans up object before garbage collecting.
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' Marks disposal first, then lets pending messages run for a moment so that event handlers
        ' already queued finish before the helpers are torn down.
        Try
            mbolDisposing = True
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(1)

            ' Each helper follows the same pattern: unhook the handler added in CreateObjects,
            ' then dispose it if this class does so. Title and lateral info are only unhooked
            ' here.
            If Not IsNothing(mobjData) Then
                RemoveHandler mobjData.RawDataChanged, AddressOf DataChanged
                RemoveHandler mobjData.ColorChanged, AddressOf DataColorChanged
                RemoveHandler mobjData.ShowDynamicChanged, AddressOf DataDynamicChanged
                RemoveHandler mobjData.RowRemoving, AddressOf RowRemoving
                mobjData.Dispose()
            End If

            If Not IsNothing(mobjCompensation) Then
                RemoveHandler mobjCompensation.CompensationChanged, AddressOf CompensationChanged
                mobjCompensation.Dispose()
            End If

            If Not IsNothing(mobjInclination) Then
                RemoveHandler mobjInclination.InclinationChanged, AddressOf InclicationChanged
                mobjInclination.Dispose()
            End If

            If Not IsNothing(mobjPages) Then
                RemoveHandler mobjPages.PagesChanged, AddressOf PagesChanged
                mobjPages.Dispose()
            End If

            If Not IsNothing(mobjFonts) Then
                RemoveHandler mobjFonts.ColumnsRowsChanged, AddressOf CurrentFontColumnsRowsChanged
                mobjFonts.Dispose()
            End If

            If Not IsNothing(mobjGrout) Then
                RemoveHandler mobjGrout.PressureChanged, AddressOf PressureChanged
                mobjGrout.Dispose()
            End If

            If Not IsNothing(mobjTitle) Then
                RemoveHandler mobjTitle.TitleChanged, AddressOf TitleChanged
            End If

            If Not IsNothing(mobjVolume) Then
                RemoveHandler mobjVolume.VolumeChanged, AddressOf VolumeChanged
                mobjVolume.Dispose()
            End If

            If Not IsNothing(mobjLateral) Then
                RemoveHandler mobjLateral.LateralChanged, AddressOf LateralChanged
            End If

            ' The port is drained before it is closed: flush the output, then keep reading and
            ' discarding both buffers until no bytes are waiting.
            If Not IsNothing(mobjPort) Then
                If mobjPort.IsOpen Then
                    ' Make sure port is empty
                    mobjPort.BaseStream.Flush()
                    ' Data can keep arriving while the buffers are being discarded, which is why
                    ' this is a loop and not a single discard.
                    While mobjPort.BytesToRead > 0

                        ' Write over the existing data in buffer and empty buffers
                        Dim Text As String = mobjPort.ReadExisting
                        mobjPort.DiscardInBuffer()
                        mobjPort.DiscardOutBuffer()
                    End While

                    ' Close port
                    mobjPort.Close()
                End If

                ' Destroy
                mobjPort.Dispose()
            End If
        Catch oExc As ThreadAbortException

            Thread.ResetAbort()

        Catch oExc As Exception

        Finally
            ' The Finally block clears every helper reference and calls the base Dispose even when
            ' a step above threw. Members that use these fields without checking for Nothing will
            ' throw after this point.
            mobjPort = Nothing

            ' dereference objects
            mobjLateral = Nothing
            mobjVolume = Nothing
            mobjTitle = Nothing
            mobjGrout = Nothing
            mobjFonts = Nothing
            mobjPages = Nothing
            mobjData = Nothing
            mobjCompensation = Nothing
            mobjInclination = Nothing
            MyBase.Dispose(disposing)
        End Try
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' LateralChanged, VolumeChanged, TitleChanged, PressureChanged, PagesChanged,
    ''' DataDynamicChanged, CompensationChanged and InclicationChanged do nothing in this class. A
    ''' new value from these helpers shows up only the next time DataChanged formats the row.
    ''' </summary>
    Private Sub LateralChanged()
    End Sub
    Private Sub VolumeChanged()
    End Sub
    Private Sub TitleChanged()
    End Sub
    Private Sub PressureChanged()
    End Sub

    Private Sub PagesChanged()

    End Sub

    Private Sub DataDynamicChanged(ByVal Index As Integer)
    End Sub

    ''' <summary>
    ''' Ignores Index and refreshes the whole display, without checking HoldRefresh. ColorSet passes
    ''' -1 to mean every row.
    ''' </summary>
    Protected Overridable Sub DataColorChanged(ByVal Index As Integer)
        Refresh(IDataRow.ValueType.Normal)
    End Sub

    ''' <summary>
    ''' Called whenever a row's raw data changes. It copies labels, colours and the device type onto
    ''' the row, rebuilds the row's text for its value type, and redraws unless HoldRefresh is set.
    ''' </summary>
    Protected Friend Sub DataChanged(ByVal Index As Integer)
        Try
            ' Dynamic labels appear only while the Labels bit is set in Style; the Style setter
            ' switches the same flag on every row when that bit flips.
            mobjData(Index).ShowDynamicLabels = (Style And OverlayStyle.Labels) = OverlayStyle.Labels

            mobjData(Index).ForeColor = Me.menuForeColor
            mobjData(Index).BackColor = Me.menuBackColor

            ' The cast assumes every row in mobjData is a DataRow. Any other IDataRow makes this
            ' throw, and the catch below then skips the formatting for that row.
            CType(mobjData(Index), DataRow).DeviceType = Type

            ' Each text is a bracketed label, a semicolon and the value. Only the label and the
            ' unit word depend on Units; the number is formatted the same way whatever the units.
            Select Case mobjData(Index).DataType
                Case IDataRow.ValueType.Location
                    ' With lateral mode on, "Lat " comes before the unit label. Location 12.34 in
                    ' English units gives "[Lat Feet: ];0012.3 ", because the format pads to four
                    ' integer digits, rounds to one decimal and adds a literal trailing space.
                    If mobjLateral.Value Then
                        Select Case Units
                            Case UnitTypes.Metric
                                mobjData(Index).RawData = "[Lat Meters: ];" & Location.ToString("0000.0 ")
                            Case Else
                                mobjData(Index).RawData = "[Lat Feet: ];" & Location.ToString("0000.0 ")
                        End Select
                    Else
                        Select Case Units
                            Case UnitTypes.Metric
                                mobjData(Index).RawData = "[Meters: ];" & Location.ToString("0000.0 ")
                            Case Else
                                mobjData(Index).RawData = "[Feet: ];" & Location.ToString("0000.0 ")
                        End Select
                    End If

                Case IDataRow.ValueType.Inclination
                    ' Ignoring - Not supported by overlay (VL-3000)
                    mobjData(Index).RawData = "[Incline: ];" & CameraInclination.ValueString & " deg  "
                ' Pressure and volume take the helper's ValueString as it is, so any unit
                ' conversion has to happen inside those helpers; only the unit word changes here
                ' (bars/psi, liters/gal).
                Case IDataRow.ValueType.Pressure
                    Select Case Units
                        Case UnitTypes.Metric
                            mobjData(Index).RawData = "[Pressure: ];" & GroutPressure.ValueString & " bars  "
                        Case Else
                            mobjData(Index).RawData = "[Pressure: ];" & GroutPressure.ValueString & " psi  "
                    End Select
                Case IDataRow.ValueType.Volume
                    Select Case Units
                        Case UnitTypes.Metric
                            mobjData(Index).RawData = "[Volume: ];" & VolumePerMinute.ValueString & " liters  "
                        Case Else
                            mobjData(Index).RawData = "[Volume: ];" & VolumePerMinute.ValueString & " gal  "
                    End Select
                ' The clock row gets a single space as its text, and the timer then calls Refresh
                ' with RealTimeClock every 1000 ms until RowRemoving stops it.
                Case IDataRow.ValueType.RealTimeClock
                    ' Add the label for the RealTimeClock mobjdata
                    mobjData(Index).RawData = " " ' (SHOW CAN BE USED TO TELL IF IT IS SHOWN OR HIDE)
                    mobjTimer.Interval = 1000
                    mobjTimer.Enabled = True
                    mobjTimer.Start()

            End Select

            ' Make sure screen is redrawn

            If Not HoldRefresh Then Refresh()
        Catch oExc As ThreadAbortException

            Thread.ResetAbort()

        Catch oExc As Exception
        End Try
    End Sub
    Private Sub CompensationChanged()
    End Sub
    Private Sub InclicationChanged()
    End Sub
    Public ReadOnly Property CameraInclination() As IInclination Implements IGOB.CameraInclination
        ' used to get inclination (used in PII)
        Get
            Return mobjInclination
        End Get
    End Property
    Public Overridable Sub Clear() Implements IGOB.Clear
    End Sub

    ''' <summary>
    ''' Overridable by the device classes, which may also send the new position to the hardware.
    ''' </summary>
    Public Overridable Property Column() As Integer Implements IGOB.Column
        Get
            Return mintColumn
        End Get
        Set(ByVal value As Integer)
            ' Values are clamped to the range 0 to the font's column count. For a 40-column font,
            ' 45 becomes 40 (no columns left for data) and -3 becomes 0 (all 40 available).
            If mintColumn <> value Then

                mintColumn = value

                If mintColumn > CType(Fonts.ActiveFont, Font).Columns Then
                    mintColumn = CType(Fonts.ActiveFont, Font).Columns

                ElseIf mintColumn < 0 Then
                    mintColumn = 0
                End If

                ' Adjust the number of columns available to show data
                mobjData.AvailableColumns = CType(mobjFonts.ActiveFont, Font).Columns - mintColumn

            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored only; nothing in this class reads it, so any timeout it stands for is applied by code
    ''' elsewhere.
    ''' </summary>
    Public Property CommBuffer() As Integer Implements IGOB.CommBuffer
        Get
            Return mintCommBuffer
        End Get
        Set(ByVal value As Integer)
            If mintCommBuffer <> value Then
                mintCommBuffer = value
            End If
        End Set
    End Property

    Public ReadOnly Property Compensation() As IOverlayCompensation Implements IGOB.Compensation
        Get
            Return mobjCompensation
        End Get
    End Property

    Public ReadOnly Property Data() As IDisplayData Implements IGOB.Data
        Get
            Return mobjData
        End Get
    End Property

    Public ReadOnly Property DisplayPages() As IPages Implements IGOB.DisplayPages
        Get
            Return mobjPages
        End Get
    End Property

    Public Overridable Sub Down() Implements IGOB.Down
    End Sub

    Public ReadOnly Property Fonts() As IFonts Implements IGOB.Fonts
        Get
            Return mobjFonts
        End Get
    End Property

    Public ReadOnly Property GroutPressure() As IPressure Implements IGOB.GroutPressure
        Get
            Return mobjGrout
        End Get
    End Property

    Public Overridable Sub Left() Implements IGOB.Left
    End Sub
    ''' <summary>
    ''' Overridable, so the device classes that track a distance supply the value; DataChanged reads
    ''' it for Location rows.
    ''' </summary>
    Public Overridable Property Location() As Single Implements IGOB.Location
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    ''' <summary>
    ''' gets current comm port
    ''' </summary>
    ''' <returns>COM1</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Port() As String Implements IGOB.Port
        Get
            ' Any exception, including the NullReferenceException thrown when the port has been
            ' set to Nothing by Dispose, gives an empty string, the same result as a closed port.
            Try
                If mobjPort.IsOpen Then
                    Return mobjPort.PortName
                Else
                    Return ""
                End If
            Catch oExc As ThreadAbortException

                Thread.ResetAbort()
                Return ""
            Catch oExc As Exception
                Return ""
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Reintialize all data for device type reassigned (i.e. PII type set to Pod).
    ''' </summary>
    ''' <remarks></remarks>
    ''' <remarks>Syncronize is Used on PII to reset location when changing between walkover and not.</remarks>
    Public Overridable Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False) Implements IGOB.Refresh
    End Sub

    Public Overridable Property Reverse() As Boolean Implements IGOB.Reverse
        Get
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Overridable Sub Right() Implements IGOB.Right
    End Sub

    ''' <summary>
    ''' Clamped to the range 0 to the font's row count minus one. For a 16-row font, 20 becomes 15
    ''' and -1 becomes 0.
    ''' </summary>
    Public Overridable Property Row() As Integer Implements IGOB.Row
        Get
            Return mintRow
        End Get
        Set(ByVal value As Integer)
            If mintRow <> value Then
                mintRow = value
                If mintRow >= CType(mobjFonts.ActiveFont, Font).Rows Then
                    mintRow = CType(mobjFonts.ActiveFont, Font).Rows - 1
                ElseIf mintRow < 0 Then
                    mintRow = 0
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing the style adjusts the existing rows at once. Setting the same value again does
    ''' nothing.
    ''' </summary>
    Public Overridable Property Style() As OverlayStyle Implements IGOB.Style
        Get
            Return menuStyle
        End Get
        ' Styles whether or not to display values for the specific mobjdata items.
        Set(ByVal value As OverlayStyle)
            Dim bolValue As Boolean = False
            Dim bolFootage As Boolean = False
            Dim oLoc As IDataRow = Nothing
            Try
                ' bolValue holds the old Labels bit, so the rows are switched only when that bit
                ' actually changes, not on every change of style.
                If Me.menuStyle <> value Then
                    bolValue = (Me.menuStyle And OverlayStyle.Labels) = OverlayStyle.Labels
                    Me.menuStyle = value
                    If (Me.menuStyle And OverlayStyle.Labels) = OverlayStyle.Labels Then
                        If bolValue = False Then
                            For Each oLoc In mobjData
                                oLoc.ShowDynamicLabels = True
                            Next
                        End If
                    Else
                        If bolValue Then
                            For Each oLoc In mobjData
                                oLoc.ShowDynamicLabels = False
                            Next
                        End If
                    End If

                    ' With FootageOnly set, a Location row is added only if none exists yet, so
                    ' setting the style more than once creates no duplicates. Any other change of
                    ' style removes the Location row if there is one.
                    If (Me.menuStyle And OverlayStyle.FootageOnly) = OverlayStyle.FootageOnly Then
                        For Each oLoc In mobjData
                            If oLoc.DataType = IDataRow.ValueType.Location Then
                                bolFootage = True
                                Exit For
                            End If
                        Next
                        If bolFootage = False Then
                            ' The row is added with empty text and then given the Location type.
                            ' Its text is filled in when DataChanged runs for it.
                            oLoc = mobjData.Add("")
                            oLoc.DataType = IDataRow.ValueType.Location
                        End If
                    Else
                        If IsNothing(mobjData.Row(IDataRow.ValueType.Location)) = False Then _
                            mobjData.Remove(mobjData.Row(IDataRow.ValueType.Location))
                    End If
                End If
            Catch oExc As ThreadAbortException

                Thread.ResetAbort()

            Catch oExc As Exception

            End Try
        End Set
    End Property

    Public ReadOnly Property TitleInfo() As ITitle Implements IGOB.TitleInfo
        Get
            Return mobjTitle
        End Get
    End Property

    ''' <summary>
    ''' The plain class reports None. Each device class overrides this, and DataChanged and ColorSet
    ''' branch on the result.
    ''' </summary>
    Public Overridable ReadOnly Property Type() As OverlayTypes Implements IGOB.Type
        Get
            Return OverlayTypes.None
        End Get
    End Property

    ''' <summary>
    ''' Empty unless a device class sets mstrVersion, which it can do because the field is Protected
    ''' Friend.
    ''' </summary>
    Public ReadOnly Property Version() As String Implements IGOB.Version
        Get
            Return mstrVersion
        End Get
    End Property

    Public ReadOnly Property VolumePerMinute() As IVolume Implements IGOB.VolumePerMinute
        Get
            Return mobjVolume
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Passed to each temporary device object as its DetectionError handler, so errors found by
    ''' that object's probe reach this object's subscribers with the same arguments.
    ''' </summary>
    Private Sub RaiseDetectionError(ByVal [Error] As ILocationChanged.ErrorType, _
                                    ByVal Overlay As OverlayTypes, _
                                    ByVal CommPort As String, _
                                    ByVal OtherInfo As String)

        RaiseEvent DetectionError([Error], Overlay, CommPort, OtherInfo)

    End Sub

    ''' <summary>
    ''' Returns the device object that passed its connection test, or Nothing. PortNames is a
    ''' semicolon-separated list; when it is empty, every port on the machine is tried. The Type
    ''' parameter hides the Type property inside this method.
    ''' </summary>
    Public Overridable Function GetOverlay(Optional ByVal PortNames As String = "", Optional ByVal Type As OverlayTypes = OverlayTypes.PII) As IGOB Implements IGOB.GetOverlay
        Dim bolRefresh As Boolean = False

        Dim oGOB As IGOB = Nothing
        Dim strPorts() As String = Nothing

        Dim strPort As String = ""
        Dim intCounter As Integer = 0
        Dim errResult As ILocationChanged.ErrorType = ILocationChanged.ErrorType.None
        Dim strDesc As String = ""
        Dim bolOK As Boolean

        Try
            ' get type of overlay currently loaded
            ' Called on the plain GOB this method only dispatches: it tries each device class in
            ' turn and returns the first device object that answers. Called on a device class it
            ' takes the Else branch and probes the serial ports itself. The test compares type
            ' names, so any subclass counts as a device.
            If Me.GetType.ToString = GetType(GOB).ToString Then
                ' Need to determine what device it is

                If (Type And OverlayTypes.PII) = OverlayTypes.PII Or Type = OverlayTypes.None Then
                    ' A fresh object of the device class does the probing, and its own GetOverlay
                    ' takes the Else branch below. When that class uses the base method, the
                    ' object returned is this temporary instance itself.
                    Dim objPii As Pii = New Pii
                    AddHandler objPii.DetectionError, AddressOf RaiseDetectionError
                    oGOB = objPii.GetOverlay(PortNames, OverlayTypes.PII)
                    ' The forwarding handler is removed straight after the probe, so a device
                    ' object that is kept raises no further events through this object.
                    RemoveHandler objPii.DetectionError, AddressOf RaiseDetectionError
                    objPii = Nothing
                End If

                If ((Type And OverlayTypes.PODActive) = OverlayTypes.PODActive _
                    Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim podActive As ActivePOD = New ActivePOD
                    AddHandler podActive.DetectionError, AddressOf RaiseDetectionError
                    oGOB = podActive.GetOverlay(PortNames, OverlayTypes.PODActive)
                    RemoveHandler podActive.DetectionError, AddressOf RaiseDetectionError
                    podActive = Nothing
                End If

                If ((Type And OverlayTypes.PODPassive) = OverlayTypes.PODPassive _
                    Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim podPassive As PassivePOD = New PassivePOD
                    AddHandler podPassive.DetectionError, AddressOf RaiseDetectionError
                    oGOB = podPassive.GetOverlay(PortNames, OverlayTypes.PODPassive)
                    RemoveHandler podPassive.DetectionError, AddressOf RaiseDetectionError
                    podPassive = Nothing
                End If

                If ((Type And OverlayTypes.VL3000) = OverlayTypes.VL3000 _
                    Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim objVL3000 As VL3000 = New VL3000
                    AddHandler objVL3000.DetectionError, AddressOf RaiseDetectionError
                    oGOB = objVL3000.GetOverlay(PortNames, OverlayTypes.VL3000)
                    RemoveHandler objVL3000.DetectionError, AddressOf RaiseDetectionError
                    objVL3000 = Nothing
                End If

                If ((Type And OverlayTypes.VL2000) = OverlayTypes.VL2000 _
                     Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim objVL2000 As VL2000 = New VL2000
                    AddHandler objVL2000.DetectionError, AddressOf RaiseDetectionError
                    oGOB = objVL2000.GetOverlay(PortNames, OverlayTypes.VL2000)
                    RemoveHandler objVL2000.DetectionError, AddressOf RaiseDetectionError
                    objVL2000 = Nothing
                End If

                If ((Type And OverlayTypes.iPek) = OverlayTypes.iPek _
                     Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim objIPek As iPek = New iPek
                    AddHandler objIPek.DetectionError, AddressOf RaiseDetectionError
                    oGOB = objIPek.GetOverlay(PortNames, OverlayTypes.iPek)
                    RemoveHandler objIPek.DetectionError, AddressOf RaiseDetectionError
                    objIPek = Nothing
                End If

                If ((Type And OverlayTypes.MIRAVEL) = OverlayTypes.MIRAVEL _
                    Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim objMIRAVEL As MIRAVEL = New MIRAVEL
                    AddHandler objMIRAVEL.DetectionError, AddressOf RaiseDetectionError
                    oGOB = objMIRAVEL.GetOverlay(PortNames, OverlayTypes.MIRAVEL)
                    RemoveHandler objMIRAVEL.DetectionError, AddressOf RaiseDetectionError
                    objMIRAVEL = Nothing
                End If

                If ((Type And OverlayTypes.ProData) = OverlayTypes.ProData _
                    Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim objProData As New ProData
                    AddHandler objProData.DetectionError, AddressOf RaiseDetectionError
                    oGOB = objProData.GetOverlay(PortNames, OverlayTypes.ProData)
                    RemoveHandler objProData.DetectionError, AddressOf RaiseDetectionError
                    objProData = Nothing
                End If

                If ((Type And OverlayTypes.Rausch) = OverlayTypes.Rausch _
                    Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim objRausch As New Rausch
                    AddHandler objRausch.DetectionError, AddressOf RaiseDetectionError
                    oGOB = objRausch.GetOverlay(PortNames, OverlayTypes.Rausch)
                    RemoveHandler objRausch.DetectionError, AddressOf RaiseDetectionError
                    objRausch = Nothing
                End If

                If ((Type And OverlayTypes.XBob4) = OverlayTypes.XBob4 _
                    Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim xbob As New XBob4
                    AddHandler xbob.DetectionError, AddressOf RaiseDetectionError
                    oGOB = xbob.GetOverlay(PortNames, OverlayTypes.XBob4)
                    RemoveHandler xbob.DetectionError, AddressOf RaiseDetectionError
                    xbob = Nothing
                End If

                If ((Type And OverlayTypes.VL5000) = OverlayTypes.VL5000 _
                    Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim objVL5000 As New VL5000
                    AddHandler objVL5000.DetectionError, AddressOf RaiseDetectionError
                    oGOB = objVL5000.GetOverlay(PortNames, OverlayTypes.VL5000)
                    RemoveHandler objVL5000.DetectionError, AddressOf RaiseDetectionError
                    objVL5000 = Nothing
                End If

                If ((Type And OverlayTypes.ISTOSD) = OverlayTypes.ISTOSD _
                    Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim objISTOSD As New ISTOSD
                    AddHandler objISTOSD.DetectionError, AddressOf RaiseDetectionError
                    oGOB = objISTOSD.GetOverlay(PortNames, OverlayTypes.ISTOSD)
                    RemoveHandler objISTOSD.DetectionError, AddressOf RaiseDetectionError
                    objISTOSD = Nothing
                End If

                If ((Type And OverlayTypes.VT150) = OverlayTypes.VT150 _
                    Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim objVT150 As New VT150
                    AddHandler objVT150.DetectionError, AddressOf RaiseDetectionError
                    oGOB = objVT150.GetOverlay(PortNames, OverlayTypes.VT150)
                    RemoveHandler objVT150.DetectionError, AddressOf RaiseDetectionError
                    objVT150 = Nothing
                End If

                If ((Type And OverlayTypes.K2) = OverlayTypes.K2 _
                    Or Type = OverlayTypes.None) And oGOB Is Nothing Then
                    Dim objK2 As New K2
                    AddHandler objK2.DetectionError, AddressOf RaiseDetectionError
                    oGOB = objK2.GetOverlay(PortNames, OverlayTypes.K2)
                    RemoveHandler objK2.DetectionError, AddressOf RaiseDetectionError
                    objK2 = Nothing
                End If



            Else
                ' this is a specific overlay type overlay, CHECK THAT MATCHES what is requested
                If PortNames.Length <= 0 Then 'Not specified
                    ' Records that the port list came from GetPorts instead of from the caller.
                    bolRefresh = True

                    'Make sure we have ports.
                    PortNames = GetPorts()
                End If

                ' Split keeps empty entries, so "COM1;" also yields "". Normalisation turns that
                ' into "COM", Open fails on it, and a CommPortError is raised for that entry.
                If PortNames.Trim.Length > 0 Then
                    ' If we know port name then do we know port speed?

                    ' ARRAY OF PORTS SHOULD BE NON-ZERO LENGTH IF WE GOT THIS FAR.

                    strPorts = Split(PortNames, ";")

                    For Each strPort In strPorts

                        ' Names are normalised before opening. For example, "comm3" becomes "COM3"
                        ' and "4" becomes "COM4".
                        ' A device path as this machine lists it (e.g. "/dev/ttyS0") is kept.
                        If Not strPort.StartsWith("/") Then strPort = strPort.ToUpper
                        strPort = strPort.Replace("COMM", "COM")
                        If strPort.IndexOf("COM") < 0 And Not strPort.StartsWith("/") Then
                            ' no comm port given - Try adding it.
                            strPort = "COM" & strPort
                        End If

                        ' Close serial port
                        Try
                            ' Any port left open by an earlier pass is closed, and the code waits
                            ' 200 ms before the next name is tried.
                            If Not IsNothing(mobjPort) Then
                                mobjPort.Close()

                                System.Windows.Forms.Application.DoEvents()

                                Thread.Sleep(200)
                            End If

                        Catch Exc As Exception

                            RaiseEvent DetectionError(ILocationChanged.ErrorType.CommPortError, Type, strPort, "Could not close port " & strPort & "." & vbCrLf & Exc.Message)
                        End Try

                        Try
                            ' try to open serial port
                            If IsNothing(mobjPort) Then
                                Dispose()
                                CreateObjects()
                            End If

                            mobjPort.PortName = strPort

                            ' Only PortName is set before Open, so the port uses whatever speed
                            ' and framing settings it already has.
                            mobjPort.Open()

                        Catch oExc As Exception
                            RaiseEvent DetectionError(ILocationChanged.ErrorType.CommPortError, Type, strPort, oExc.Message)
                            mobjPort = Nothing

                            mobjPort = New SerialPort
                        End Try

                        If mobjPort.IsOpen Then

                            ' Determine current communication setting to the overlay
                            mbolDisposing = False

                            ' Unlike the class-name comparison above, these checks need the exact
                            ' runtime type, so a class derived from a device class runs none of
                            ' them and cannot pass.
                            bolOK = False
                            ' Since overlays may be the same type, test connection and return found
                            If bolOK = False And Me.GetType.Equals(GetType(Pii)) Then
                                ' ILOCATION, PII, & DSG OVERLAY
                                CType(Me, Pii).Pii_OverlayTest(bolOK, errResult, strDesc)

                            End If

                            If bolOK = False And Me.GetType.Equals(GetType(ActivePOD)) Then
                                CType(Me, ActivePOD).ActivePOD_OverlayTest(bolOK, errResult, strDesc)

                            End If

                            If bolOK = False And Me.GetType.Equals(GetType(PassivePOD)) Then
                                CType(Me, PassivePOD).PassivePOD_OverlayTest(bolOK, errResult, strDesc)

                            End If

                            If bolOK = False And Me.GetType.Equals(GetType(iPek)) Then
                                CType(Me, iPek).iPek_OverlayTest(bolOK, errResult, strDesc)

                            End If

                            If bolOK = False And Me.GetType.Equals(GetType(MIRAVEL)) Then
                                CType(Me, MIRAVEL).MIRAVEL_OverlayTest(bolOK, errResult, strDesc)

                            End If

                            If bolOK = False And Me.GetType.Equals(GetType(VL3000)) Then
                                CType(Me, VL3000).VL3000_OverlayTest(bolOK, errResult, strDesc)

                            End If

                            If bolOK = False And Me.GetType.Equals(GetType(VL2000)) Then
                                CType(Me, VL2000).VL2000_OverlayTest(bolOK, errResult, strDesc)

                            End If

                            If bolOK = False And Me.GetType.Equals(GetType(ProData)) Then
                                CType(Me, ProData).ProData_OverlayTest(bolOK, errResult, strDesc)

                            End If

                            If bolOK = False And Me.GetType.Equals(GetType(Rausch)) Then
                                CType(Me, Rausch).Rausch_OverlayTest(bolOK, errResult, strDesc)

                            End If

                            If bolOK = False And Me.GetType.Equals(GetType(XBob4)) Then
                                CType(Me, XBob4).XBob_OverlayTest(bolOK, errResult, strDesc)

                            End If

                            If bolOK = False And Me.GetType.Equals(GetType(VL5000)) Then
                                CType(Me, VL5000).VL5000_OverlayTest(bolOK, errResult, strDesc)

                            End If

                            If bolOK = False And Me.GetType.Equals(GetType(ISTOSD)) Then
                                CType(Me, ISTOSD).ISTOSD_OverlayTest(bolOK, errResult, strDesc)

                            End If


                            If bolOK = False And Me.GetType.Equals(GetType(VT150)) Then
                                CType(Me, VT150).VT150_OverlayTest(bolOK, errResult, strDesc)

                            End If

                            If bolOK = False And Me.GetType.Equals(GetType(K2)) Then
                                CType(Me, K2).K2_OverlayTest(bolOK, errResult, strDesc)

                            End If


                            ' On success the port is left open and the loop stops. Otherwise a
                            ' DetectionError is raised only when the test gave an error type, and
                            ' the next name is tried.
                            If bolOK Then
                                ' Make sure text is shown
                                oGOB = Me

                                Exit For
                            ElseIf errResult <> ILocationChanged.ErrorType.None Then
                                RaiseEvent DetectionError(errResult, Type, strPort, strDesc)
                            End If
                        End If
                    Next
                End If
            End If
            If IsNothing(oGOB) Then
                If Me.GetType.ToString.ToUpper = GetType(GOB).ToString.ToUpper Then
                    If bolRefresh Then RaiseEvent DetectionError(ILocationChanged.ErrorType.Other, OverlayTypes.None, GetPorts(), "Could not find any Overlay device on any Comm port.")
                End If
            End If

            ' The Finally block runs after the return value has been taken, so setting oGOB to
            ' Nothing there does not change what the caller receives; it only decides whether the
            ' port is closed.
            Return oGOB
        Catch oExc As Exception
            RaiseEvent DetectionError(ILocationChanged.ErrorType.Other, Type, strPort, "Error in GetOverlay:" & oExc.Message)
            Return Nothing
        Finally
            If IsNothing(oGOB) Then
                ' When nothing was found, including after an exception, the port is closed so no
                ' probed port stays open.
                If Not IsNothing(mobjPort) Then mobjPort.Close()
            End If
            oGOB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Return all available comm ports
    ''' </summary>
    ''' <returns>String delineated with ;</returns>
    ''' <remarks></remarks>
    Public Function GetPorts() As String Implements IGOB.GetPorts
        ' Builds the list from the port names the system reports, joined with ";". For example,
        ' COM1 and COM3 give "COM1;COM3", and no ports give an empty string. Any exception also
        ' gives an empty string.
        Dim strPorts As String = ""

        Try
            Dim strCommPorts() As String

            strCommPorts = SerialPort.GetPortNames()
            strPorts = Join(strCommPorts, ";")

            Return strPorts
        Catch oExc As ThreadAbortException

            Thread.ResetAbort()
            Return ""
        Catch oExc As Exception
            Return ""
        Finally

        End Try
    End Function

    Public ReadOnly Property Lateral() As ILateralInfo Implements IGOB.Lateral
        Get
            Return mobjLateral
        End Get
    End Property


    ''' <summary>
    ''' Gates only the Refresh call in DataChanged; DataColorChanged and any direct Refresh calls
    ''' ignore it.
    ''' </summary>
    Public Property HoldRefresh() As Boolean Implements IGOB.HoldRefresh
        Get
            Return mbolHoldRefresh
        End Get
        Set(ByVal value As Boolean)
            mbolHoldRefresh = value
        End Set
    End Property

    Public Overridable Property Mode() As OverlayMode Implements IGOB.Mode
        Get

        End Get
        Set(ByVal value As OverlayMode)

        End Set
    End Property

    ''' <summary>
    ''' Limits the colours to what the device supports, stores them as the defaults for later rows,
    ''' and applies them to existing rows only when they are not None.
    ''' </summary>
    Public Sub ColorSet(Optional ByVal ForeColor As IDataRow.DataColor = IDataRow.DataColor.None, Optional ByVal BackColor As IDataRow.DataColor = IDataRow.DataColor.None) Implements IGOB.ColorSet
        Dim oRow As IDataRow = Nothing
        Dim bolHoldRefresh As Boolean = False

        Try

            ' Refreshes are held while the rows are changed. Once the earlier setting is put back,
            ' one full refresh follows through DataColorChanged(-1).
            bolHoldRefresh = Me.HoldRefresh
            Me.HoldRefresh = True

            'ATTEMPT TO HANDLE MICROCLEAR BLACK AND WHITE SETTINGS
            If Me.Type = OverlayTypes.MIRAVEL Then
                ' On MIRAVEL, fore colours above 16 become Black, and back colours above 1 become
                ' Black unless they are Transparent. Other devices turn any value above 9 into
                ' Black.
                If ForeColor > 16 Then
                    ForeColor = IDataRow.DataColor.Black
                End If

                If BackColor > 1 And BackColor <> IDataRow.DataColor.Transparent Then
                    BackColor = IDataRow.DataColor.Black
                End If
            Else
                ' For example, a fore colour of 12 on a device other than MIRAVEL is stored and
                ' applied as Black.
                If ForeColor > 9 Then
                    ForeColor = IDataRow.DataColor.Black
                End If
                If BackColor > 9 Then
                    BackColor = IDataRow.DataColor.Black
                End If
            End If

            ' Stored even when the value is None, while rows are left unchanged for that colour.
            ' DataChanged therefore copies the stored value onto rows that change later.
            Me.menuForeColor = ForeColor
            Me.menuBackColor = BackColor

            For Each oRow In Me.mobjData
                If ForeColor <> IDataRow.DataColor.None Then oRow.ForeColor = ForeColor
                If BackColor <> IDataRow.DataColor.None Then oRow.BackColor = BackColor
            Next

            ' restore refresh status
            Me.HoldRefresh = bolHoldRefresh

            DataColorChanged(-1)
        Catch oExc As ThreadAbortException

            Thread.ResetAbort()
            ' The earlier HoldRefresh value is restored on every exit path, so a failure here
            ' never leaves refreshes held.
            Me.HoldRefresh = bolHoldRefresh

        Catch oExc As Exception
            Me.HoldRefresh = bolHoldRefresh
        End Try
    End Sub

    ' NEED TO HIDE FOR EVERYTHING EXCEPT iPek
    Public Overridable Property BlacknessLevel() As Integer Implements IGOB.BlacknessLevel
        Get

        End Get
        Set(ByVal value As Integer)

        End Set
    End Property


    Public Overridable Property WhitenessLevel() As Integer Implements IGOB.WhitenessLevel
        Get

        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    ''' <summary>
    ''' Stored only; existing row text keeps its old unit words until DataChanged next runs for each
    ''' row.
    ''' </summary>
    Public Overridable Property Units() As IGOB.UnitTypes Implements IGOB.Units
        Get
            Return menuUnitType
        End Get
        Set(ByVal value As IGOB.UnitTypes)
            If menuUnitType <> value Then
                menuUnitType = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored default colours, which can differ from a given row's colours if that row
    ''' was changed directly.
    ''' </summary>
    Public Sub ColorGet(ByRef ForeColor As IDataRow.DataColor, ByRef BackColor As IDataRow.DataColor) Implements IGOB.ColorGet
        ForeColor = menuForeColor
        BackColor = menuBackColor
    End Sub

    ''' <summary>
    ''' Lets COM clients, which cannot call Dispose directly, release the port and helper objects.
    ''' </summary>
    Public Overridable Sub ReleaseObject() Implements IGOB.ReleaseObject
        Dispose()
    End Sub

    Public Overridable Sub Up() Implements IGOB.Up
    End Sub
#End Region

#Region "Events from Data Object"
    ''' <summary>
    ''' The request counts columns from the right edge. With a 40-column font, a request of 10 sets
    ''' Column to 30, leaving 10 columns; a request above 40 is cut to 40 and sets Column to 0.
    ''' </summary>
    Private Sub mobjData_ColumnChangeRequest(ByVal NewColumnNumber As Integer) Handles mobjData.ColumnChangeRequest
        Try
            If Not IsNothing(mobjFonts) Then
                If NewColumnNumber > CType(mobjFonts.ActiveFont, IFont).Columns Then NewColumnNumber = CType(mobjFonts.ActiveFont, IFont).Columns

                ' Going through the Column property rather than the field applies its clamp and
                ' width update, and lets any override in a device class run. A negative request,
                ' such as -5, gives 45, which the setter clamps to 40.
                Column = CType(mobjFonts.ActiveFont, IFont).Columns - NewColumnNumber
            End If
        Catch oExc As ThreadAbortException

            Thread.ResetAbort()
        Catch oExc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fired every 1000 ms once a clock row has started the timer. It asks the device class to
    ''' redraw only the clock rows.
    ''' </summary>
    Private Sub mobjTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mobjTimer.Elapsed

        Refresh(IDataRow.ValueType.RealTimeClock)

    End Sub
#End Region

End Class
