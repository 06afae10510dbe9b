' Drives a character overlay unit over a serial port, building on the GOB base class's data rows,
' title, font and page model. The overlay test reconfigures and reopens the port, reads the unit's
' status, registers one fixed-size font, clears the screen and reads the unit's counter. Display
' updates go through Refresh, which runs Print on a worker thread; Print places title or page text
' on the screen through SendCommand. SendCommand is the only path to the port: it locks the
' instance, waits for output to drain, can collect a reply, then pauses for the buffer time. Once
' mbolDisposing is set, most members stop sending to the unit.
Imports System.Runtime.InteropServices

''' <summary>
''' ComSourceInterfaces exposes this class's events to COM clients through ILocationChanged.
''' </summary>
<ComSourceInterfaces(GetType(ILocationChanged))>
<Guid("3377B077-224E-4F64-A6F7-370E476924F5")>
<ComVisible(True)>
Public Class ISTOSD
    Inherits GOB

#Region "Constants"

    ''' <summary>
    ''' Single-character command codes written to the port. CHARPOSITION and PRESETCOUNTER only ever
    ''' follow MULTICMD, so PRESETCOUNTER sharing CLEARCMD's value does not clash.
    ''' </summary>
    Private Const CLEARCMD As Char = Chr(1)
    Private Const MULTICMD As Char = Chr(3)
    Private Const READSTATUS As Char = Chr(4)
    Private Const READCOUNTER As Char = Chr(5)
    Private Const STATUSLINESTYLE As Char = Chr(6)
    Private Const BORDER As Char = Chr(7)
    Private Const BACKGROUND As Char = Chr(9)
    Private Const COUNTERPOSITION As Char = Chr(10)
    Private Const DATETIMEDISPLAYSTYLE As Char = Chr(11)
    Private Const RESETCOUNTER As Char = Chr(12)
    Private Const DATETOGGLE As Char = Chr(27)
    Private Const TIMETOGGLE As Char = Chr(28)
    Private Const OPENMENU As Char = ChrW(192)
    Private Const SETCOUNTERMENU As Char = ChrW(193)
    Private Const SETDATEMENU As Char = ChrW(194)
    Private Const SETTIMEMENU As Char = ChrW(195)
    Private Const CHARPOSITION As Char = Chr(0)
    Private Const PRESETCOUNTER As Char = Chr(1)
#End Region

#Region "Events / Raising Events"

    ''' <summary>
    ''' Raised by PortPinChanged when the carrier-detect line drops on an open port.
    ''' </summary>
    Public Event CarrierLost As CarrierLostDelegate

    ''' <summary>
    ''' Raised by the Location setter after a preset, and also when an out-of-range value is
    ''' rejected.
    ''' </summary>
    Public Event LocationChanged As LocationChangedDelegate

    ''' <summary>
    ''' Overlay test event
    ''' </summary>
    ''' <param name="bolOK">The test result</param>
    ''' <param name="ErrorType">Error type</param>
    ''' <param name="ErrorText">The error description</param>
    Friend Sub ISTOSD_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As ILocationChanged.ErrorType, ByRef ErrorText As String) Handles MyBase.OverlayTest
        ' SendCommand appends the reply to this string rather than replacing it, so it must start
        ' empty.
        Dim strETC As String = ""
        Try
            bolOK = False
            ' Only a port that is already open is reconfigured; if it is closed, bolOK stays False
            ' and ErrorType and ErrorText are left as the caller passed them.
            If mobjPort.IsOpen Then
                ' The port is closed and given 200 ms before the settings below are changed, and
                ' they take effect when it is reopened.
                mobjPort.Close()
                Application.DoEvents()
                System.Threading.Thread.Sleep(200)
                mobjPort.BaudRate = 19200
                mobjPort.DataBits = 8
                mobjPort.DiscardNull = False
                mobjPort.DtrEnable = True
                mobjPort.Handshake = IO.Ports.Handshake.RequestToSend
                mobjPort.Parity = IO.Ports.Parity.None
                mobjPort.ReadBufferSize = 1024
                mobjPort.ReadTimeout = 2000
                mobjPort.WriteTimeout = 2000
                ' Placeholder only; SendCommand sets this threshold again for every command.
                mobjPort.ReceivedBytesThreshold = 3
                mobjPort.RtsEnable = True
                mobjPort.StopBits = IO.Ports.StopBits.One
                mobjPort.Encoding = System.Text.Encoding.Default
                mobjPort.Open()
                Application.DoEvents()
                If mobjPort.IsOpen Then
                    ' Val returns 0 for a non-numeric registry value, so a bad BufferTime gives
                    ' zero-length pauses after each command.
                    mintBufferTime = CInt(Val(GenFuncs.GetRegValue("BufferTime", "10")))
                    System.Threading.Thread.Sleep(mintBufferTime)
                    mobjPort.BaseStream.Flush()
                    ' Asks for 16 reply bytes, but any reply of three or more characters is
                    ' accepted and kept, trimmed, as the version text.
                    If SendCommand(READSTATUS, 16, True, strETC) Then
                        If strETC.Length >= 3 Then
                            Try
                                mstrVersion = strETC.Trim
                            Catch ex As Exception
                                mstrVersion = ""
                            End Try
                            ' Create dummy font (automatic fonts)
                            Dim objFont As New Font
                            ' Print uses this font's Columns and Rows to position the title, so
                            ' the 27 by 9 size sets the title placement.
                            objFont.SetActive = True
                            objFont.SetIndex = 0
                            objFont.SetIsFont = True
                            objFont.SetIsGraphic = False
                            mobjFonts.Add(objFont)
                            objFont.SetColumns = 27
                            objFont.SetRows = 9
                            objFont = Nothing
                            ' Initialize 
                            Me.Reverse = False
                            Units = IGOB.UnitTypes.English
                            ' Lateral and inclination not supported
                            mobjLateral.SetEnabled = False : mobjLateral.Value = False
                            mobjInclination.SetEnabled = False
                            mobjGrout.SetEnabled = False
                            ' Clear display
                            Clear()
                            mobjPort.BaseStream.Flush()
                            ' Query location
                            Call LocationQuery()
                            bolOK = True
                        Else
                            ErrorType = ILocationChanged.ErrorType.Status
                            ErrorText = "Status not received."
                        End If
                    Else
                        ErrorType = ILocationChanged.ErrorType.Status
                        ErrorText = "Status not received."
                    End If
                Else
                    'Return the error and text
                    ErrorType = ILocationChanged.ErrorType.CommPortError
                    ErrorText = mobjPort.PortName + " is not open."
                End If
            End If
        Catch ex As Exception
            'Exception test failed
            bolOK = False
            ErrorType = ILocationChanged.ErrorType.Other
            ErrorText = ex.Message
        End Try
    End Sub

    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        Try
            ' CTS changes are ignored; other pin events wait 10 ms before the carrier-detect state
            ' is checked.
            If e.EventType <> IO.Ports.SerialPinChange.CtsChanged Then
                System.Threading.Thread.Sleep(10)
                If e.EventType = IO.Ports.SerialPinChange.CDChanged Then
                    If mobjPort.IsOpen Then
                        If Not (mobjPort.CDHolding) Then
                            ' Carrier lost
                            If Not (mbolDisposing) Then RaiseEvent CarrierLost()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DataRequest(ByRef strData As String, ByVal Type As IDataRow.ValueType) Handles mobjData.DataRequest
        Select Case Type
            Case IDataRow.ValueType.Location
                ' Location provided
                strData = Location.ToString("0000.0 ")
            Case Else
                ' Unsupported data type requested
                strData = ""
        End Select
    End Sub

    Private Sub RawDataChanged(ByVal Index As Integer) Handles mobjData.RawDataChanged
        Try
            ' Rows of the location, inclination and pressure types are dropped as soon as their
            ' raw data changes, so they never stay in mobjData.
            If Not (IsNothing(mobjData.Item(Index))) Then
                If mobjData.Item(Index).DataType = IDataRow.ValueType.Location Then
                    ' Location provided through messaging protocol
                    mobjData.Remove(Index)
                ElseIf mobjData.Item(Index).DataType = IDataRow.ValueType.Inclination Then
                    ' Inclination provided through messaging protocol
                    mobjData.Remove(Index)
                ElseIf mobjData.Item(Index).DataType = IDataRow.ValueType.Pressure Then
                    ' Pressure provided through messaging protocol
                    mobjData.Remove(Index)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Property Style() As IGOB.OverlayStyle
        Get
            Return MyBase.Style
        End Get
        Set(ByVal value As IGOB.OverlayStyle)
            MyBase.Style = value
            If Not (mbolDisposing) Then
                ' Each flag is tested bit by bit, so a style that has both FootageOnly and
                ' FieldsOnly set removes all three row types.
                If (MyBase.Style And IGOB.OverlayStyle.FootageOnly) = IGOB.OverlayStyle.FootageOnly Then
                    ' Remove location data
                    If Not (IsNothing(mobjData.Row(IDataRow.ValueType.Location))) Then mobjData.Remove(mobjData.Row(IDataRow.ValueType.Location))
                End If
                If (MyBase.Style And IGOB.OverlayStyle.FieldsOnly) = IGOB.OverlayStyle.FieldsOnly Then
                    ' Remove inclination and pressure data
                    If Not (IsNothing(mobjData.Row(IDataRow.ValueType.Inclination))) Then mobjData.Remove(mobjData.Row(IDataRow.ValueType.Inclination))
                    If Not (IsNothing(mobjData.Row(IDataRow.ValueType.Pressure))) Then mobjData.Remove(mobjData.Row(IDataRow.ValueType.Pressure))
                End If
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property Type() As IGOB.OverlayTypes
        Get
            ' Reports ISTOSD only while the port is open; otherwise the base type is returned, and
            ' None if the port check throws.
            Try
                If mobjPort.IsOpen Then
                    Type = IGOB.OverlayTypes.ISTOSD
                Else
                    Type = MyBase.Type
                End If
            Catch ex As Exception
                Type = IGOB.OverlayTypes.None
            End Try
        End Get
    End Property

#End Region

#Region "Properties - Public"

    Public Overrides Property Location() As Single
        Get
            ' Every read makes a round trip to the unit. If the query fails, the last stored value
            ' is returned.
            Call LocationQuery()
            Return msngLocation
        End Get
        Set(ByVal value As Single)
            Try
                If Not (mbolDisposing) Then
                    ' The counter is formatted as four integer and three decimal digits, so values
                    ' outside ±9999.999 are not sent or stored, but LocationChanged is still
                    ' raised.
                    Dim sngMax As Single = 9999.999
                    Dim sngMin As Single = -9999.999
                    If value > sngMax Then RaiseEvent LocationChanged() : Exit Property
                    If value < sngMin Then RaiseEvent LocationChanged() : Exit Property
                    msngLocation = value
                    Dim strLocation As String = ""
                    If value >= 0 Then
                        ' 12.5 becomes "+0012.500" and -3.25 becomes "-0003.250". The invariant
                        ' culture keeps the decimal point whatever the regional settings are.
                        strLocation = "+" + value.ToString("0000.000", Globalization.CultureInfo.InvariantCulture)
                    Else
                        strLocation = value.ToString("0000.000", Globalization.CultureInfo.InvariantCulture)
                    End If
                    ' MULTICMD followed by PRESETCOUNTER and the nine-character value loads the
                    ' unit's counter; no reply is read.
                    Call SendCommand(MULTICMD & PRESETCOUNTER & strLocation, 1, False)
                    RaiseEvent LocationChanged()
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Overrides Property Mode() As IGOB.OverlayMode
        Get
            ' The unit works only in font mode, so the setters of Mode, BlacknessLevel,
            ' WhitenessLevel and Reverse ignore their values and the getters return fixed results.
            Return IGOB.OverlayMode.Font
        End Get
        Set(ByVal value As IGOB.OverlayMode)

        End Set
    End Property

    Public Overrides Property BlacknessLevel() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    Public Overrides Property WhitenessLevel() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    Public Overrides Property Reverse() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Dim intTimeOut As Integer = 0
        Try
            ' While HoldRefresh is set, refresh requests are dropped, not queued.
            If Not (HoldRefresh) And Not (mbolDisposing) Then
                If IsNothing(objPrintThread) Then
                    ' First initialization
                    objPrintThread = New System.Threading.Thread(AddressOf Print)
                Else
                    ' Wait for any running session
                    Do While objPrintThread.IsAlive
                        ' If this thread already holds the instance lock, for example through
                        ' reentry during a DoEvents inside SendCommand, the running Print would
                        ' block in SendCommand's SyncLock. Waiting for it here would then never
                        ' end, so the refresh is abandoned.
                        If System.Threading.Monitor.IsEntered(Me) Then Exit Sub
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(1)
                    Loop
                End If
                If Not (objPrintThread.IsAlive) Then
                    objPrintThread = Nothing
                    ' A thread cannot be restarted once it has finished, so a new one is created
                    ' for each refresh.
                    objPrintThread = New System.Threading.Thread(AddressOf Print)
                    ' Print reads the value type under key "TYPE" and the start row under key
                    ' "STARTROW".
                    Dim objThreadParam As New Collection
                    objThreadParam.Add(TypeOnly, "TYPE")
                    ' Store in global memory
                    Dim strMultiPage As String, intStartRow As Integer = Row
                    strMultiPage = mobjData.PageData(intStartRow, mobjPages.Page, mobjPages.SetCount)
                    objThreadParam.Add(intStartRow, "STARTROW")
                    objPrintThread.Start(objThreadParam)
                End If
                ' In synchronous mode, the caller waits for Print to finish and then for the
                ' port's output buffer to empty.
                If Syncronize Then
                    ' Wait for the thread to end
                    intTimeOut = 0
                    Do While objPrintThread.IsAlive
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(1)
                        intTimeOut += 1
                        ' The counter rises by one per pass of at least 1 ms of sleep, so the
                        ' abort comes after roughly ten seconds or more. The loop then keeps
                        ' waiting until the thread has actually ended.
                        If intTimeOut >= 10000 Then
                            ' Give up if longer than 10 seconds in case of error
                            objPrintThread.Abort()
                            intTimeOut = 0
                        End If
                    Loop
                    ' Allow data to be sent through
                    Do
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(1)
                    Loop While mobjPort.BytesToWrite > 0
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Disposes this instance first, which clears the screen and stops printing, before the base
    ''' class releases its own objects.
    ''' </summary>
    Public Overrides Sub ReleaseObject()
        Dispose()
        MyBase.ReleaseObject()
    End Sub

    Public Overrides Sub Clear()
        Try
            If Not (HoldRefresh) And Not (mbolDisposing) Then
                ' No reply is expected from the clear command, so any input is discarded.
                SendCommand(CLEARCMD, 1, False)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub Down()
        Try
            ' Each move shifts Row or Column by one, clears the screen and redraws at the new
            ' position; no bounds are checked here.
            Row += 1
            Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub Left()
        Try
            Column -= 1
            Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub Right()
        Try
            Column += 1
            Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub Up()
        Try
            Row -= 1
            Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ToggleStatusLineStyle()
        Try
            ' Each toggle and menu method sends its single command code, no reply is read, and
            ' errors are swallowed.
            If Not IsNothing(mobjPort) And Not (mbolDisposing) Then SendCommand(STATUSLINESTYLE, 1, False)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ToggleBorder()
        Try
            If Not IsNothing(mobjPort) And Not (mbolDisposing) Then SendCommand(BORDER, 1, False)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ToggleCounterPosition()
        Try
            If Not IsNothing(mobjPort) And Not (mbolDisposing) Then SendCommand(COUNTERPOSITION, 1, False)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ToggleBackground()
        Try
            If Not IsNothing(mobjPort) And Not (mbolDisposing) Then
                SendCommand(BACKGROUND, 1, False)
                ' For some reason only clearing the display works
                Clear()
                Refresh()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ToggleDateTimeStyle()
        Try
            If Not IsNothing(mobjPort) And Not (mbolDisposing) Then SendCommand(DATETIMEDISPLAYSTYLE, 1, False)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ToggleTime()
        Try
            If Not IsNothing(mobjPort) And Not (mbolDisposing) Then SendCommand(TIMETOGGLE, 1, False)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ToggleDate()
        Try
            If Not IsNothing(mobjPort) And Not (mbolDisposing) Then SendCommand(DATETOGGLE, 1, False)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub SendOpenMenu()
        Try
            If Not IsNothing(mobjPort) And Not (mbolDisposing) Then SendCommand(OPENMENU, 1, False)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub SendCounterMenu()
        Try
            If Not IsNothing(mobjPort) And Not (mbolDisposing) Then SendCommand(SETCOUNTERMENU, 1, False)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub SendDateMenu()
        Try
            If Not IsNothing(mobjPort) And Not (mbolDisposing) Then SendCommand(SETDATEMENU, 1, False)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub SendTimeMenu()
        Try
            If Not IsNothing(mobjPort) And Not (mbolDisposing) Then SendCommand(SETTIMEMENU, 1, False)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The string is written to the port as it is, with no MULTICMD prefix and no positioning.
    ''' </summary>
    Public Sub SendCharacter(ByVal data As String)
        Try
            If Not IsNothing(mobjPort) And Not (mbolDisposing) Then SendCommand(data, 1, False)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Properties - Protected Internal"

    Protected Friend WriteOnly Property SetLocation() As Single
        Set(ByVal value As Single)
            ' Updates only the stored value. Unlike the Location setter, it sends nothing to the
            ' unit and raises no event.
            If msngLocation <> value And Not (mbolDisposing) Then
                msngLocation = value
            End If
        End Set
    End Property
#End Region

#Region "Properties - Private"

    ''' <summary>
    ''' The starting value lies outside the range the Location setter accepts, so the getter returns
    ''' it until a counter read or a preset succeeds.
    ''' </summary>
    <ComVisible(False)>
    Private msngLocation As Single = -999999
    ''' <summary>
    ''' Pause in milliseconds after each command and each printed line; the overlay test replaces it
    ''' with the BufferTime registry value.
    ''' </summary>
    Private mintBufferTime As Integer = 10

#End Region

#Region "Methods - Private"

    ''' <summary>
    ''' Returns True when the port was open, the instance was not disposing and no exception
    ''' occurred, even if no reply arrived. Callers therefore check the reply length themselves.
    ''' </summary>
    Private Function SendCommand(ByVal Command As String, ByVal intReceiveBytes As Integer, ByVal bolRetVal As Boolean, Optional ByRef strRetval As String = "", Optional ByVal ForceMinWaitTime As Integer = 0) As Boolean
        Dim bolOK As Boolean = False, dtStopTime As New DateTime
        Try
            If mobjPort.IsOpen And Not (mbolDisposing) Then
                ' The lock on the instance keeps commands from the UI thread and the print thread
                ' from interleaving on the port.
                SyncLock (Me)
                    Dim intCharCount As Integer = 0
                    ' Send command
                    mobjPort.ReceivedBytesThreshold = intReceiveBytes
                    ' Dereference
                    mobjPort.BaseStream.Flush()
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(10)
                    mobjPort.Write(Command)
                    ' The reply wait does not start until the whole command has left the output
                    ' buffer.
                    Do
                        mobjPort.BaseStream.Flush()
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(10)
                    Loop While mobjPort.BytesToWrite > 0
                    ' Wait for either bytes received or time out
                    dtStopTime = Now()
                    If bolRetVal Then
                        ' Waits until the expected number of bytes has arrived, or until two
                        ' seconds have passed.
                        Do Until mobjPort.BytesToRead >= mobjPort.ReceivedBytesThreshold Or (Now - dtStopTime).TotalSeconds >= 2
                            Application.DoEvents()
                        Loop
                        ' Get return value
                        intCharCount = 0
                        Do While mobjPort.BytesToRead > 0
                            ' Bytes are read one at a time with a 10 ms pause between them, so
                            ' bytes that arrive late still join the reply. Reading stops when the
                            ' buffer is empty or after 101 bytes.
                            strRetval += Chr(mobjPort.ReadByte)
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(10)
                            intCharCount += 1
                            If intCharCount > 100 Then Exit Do
                        Loop
                    Else
                        ' When no reply is wanted, any echo or stray input is thrown away so it
                        ' cannot be mistaken for a later reply.
                        mobjPort.DiscardInBuffer()
                    End If
                    ' Dereference
                    mobjPort.BaseStream.Flush()
                    Application.DoEvents()
                    ' A positive ForceMinWaitTime replaces the usual buffer-time pause.
                    If ForceMinWaitTime <= 0 Then
                        System.Threading.Thread.Sleep(mintBufferTime)
                    Else
                        System.Threading.Thread.Sleep(ForceMinWaitTime)
                    End If
                    bolOK = True
                End SyncLock
            Else
                bolOK = False
            End If
        Catch ex As Exception
            bolOK = False
        End Try
        Return bolOK
    End Function

    ''' <summary>
    ''' Runs on the print thread with the Collection built by Refresh. A Location-type refresh sends
    ''' nothing; otherwise it draws either the title or the current page.
    ''' </summary>
    Private Sub Print(ByVal objData As Object)
        ' A Static local in an instance method keeps its value per instance, so this flag keeps
        ' two Print calls on the same overlay from drawing at once.
        Static bolPrinting As Boolean
        Dim bolLocation As Boolean = False
        Dim intCount As Integer = 1
        Dim objDataRow As DataRow = Nothing
        Dim intDataCount As Integer = 1
        Dim strLine As String = ""
        Dim strPageData As String = ""
        Dim enuType As IDataRow.ValueType = IDataRow.ValueType.Normal
        Dim intStartRow As Integer = 0
        Dim bolSinglePage As Boolean = False
        Try
            If mbolDisposing Then Exit Sub
            ' Spins until no other Print is drawing and no title row is being built.
            Do While bolPrinting Or Me.HoldRefresh
                Application.DoEvents()
            Loop
            ' bolSinglePage records that this call took the flag, so the Finally block clears it
            ' only in that case, not after the early exit on disposal.
            bolPrinting = True : bolSinglePage = True
            ' Get the object information
            If Not (IsNothing(objData)) Then
                Try
                    With DirectCast(objData, Collection)
                        ' A missing or bad key leaves the default, which is Normal type and start
                        ' row 0.
                        Try : enuType = CType(.Item("TYPE"), IDataRow.ValueType) : Catch ex As Exception : End Try
                        Try : intStartRow = CInt(.Item("STARTROW")) : Catch ex As Exception : End Try
                    End With
                    bolLocation = enuType = IDataRow.ValueType.Location
                Catch ex As Exception

                End Try
            End If
            ' The title is shown when the TitleOnly style bits are set and the request is not
            ' Location-only.
            If (Me.Style And IGOB.OverlayStyle.TitleOnly) = IGOB.OverlayStyle.TitleOnly And Not bolLocation Then
                ' Display title
                Dim strData As String = ""
                Dim strDisplayData As String = ""
                Dim intWhitePadding As Integer = 0
                Dim intStartAt As Integer = 0
                ' Get the status line
                Me.HoldRefresh = True
                ' Add the status data
                objDataRow = mobjData.Add(mobjTitle.Text)
                strDisplayData = objDataRow.DisplayableData()
                strData = objDataRow.ColorString
                ' Dereference
                mobjData.Remove(objDataRow)
                objDataRow = Nothing
                Me.HoldRefresh = False
                ' Determine position
                intWhitePadding = strDisplayData.Split(Chr(13)).GetUpperBound(0)
                Select Case True
                    Case (mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle
                        ' Dividing with / gives a Double, and assigning it to an Integer rounds
                        ' half to even. With 9 rows and a one-line title, 4.5 rounds to row 4;
                        ' Bottom gives 9 - 1 - 0 = 8.
                        intWhitePadding = (mobjFonts.ActiveFont.Rows / 2) - intWhitePadding
                    Case (mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom
                        intWhitePadding = mobjFonts.ActiveFont.Rows - 1 - intWhitePadding
                    Case Else
                        intWhitePadding = 0
                End Select
                If intWhitePadding < 0 Then intWhitePadding = 0
                ' Determine horizontal offset
                Select Case True
                    Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                        ' With 27 columns, Center gives 13.5, which rounds to 14, and Right gives
                        ' 27. A left-aligned title keeps 0 and falls to the plain branch below.
                        intStartAt = mobjFonts.ActiveFont.Columns / 2
                    Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                        intStartAt = mobjFonts.ActiveFont.Columns
                End Select
                If intStartAt < 0 Then intStartAt = 0
                ' Display each line
                intCount = 0
                For Each strLine In strDisplayData.Split(Chr(13))
                    strPageData = strLine
                    If intStartAt > 0 Then
                        Select Case True
                            Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                                ' Position bytes are the raw row and column values. A line
                                ' longer than the offset starts at column 0.
                                SendCommand(MULTICMD & CHARPOSITION & Chr(intWhitePadding + intCount) & Chr(Math.Max(0, CInt(intStartAt - strPageData.Length / 2))) & strPageData, 1, False)
                            Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                                ' Right with a 4-character line gives column 27 - 4 = 23.
                                SendCommand(MULTICMD & CHARPOSITION & Chr(intWhitePadding + intCount) & Chr(Math.Max(0, intStartAt - strPageData.Length)) & strPageData, 1, False)
                            Case Else
                                SendCommand(MULTICMD & CHARPOSITION & Chr(intWhitePadding + intCount) & Chr(intStartAt) & strPageData, 1, False)
                        End Select
                    Else
                        ' Row and column bytes are sent raw, so line n of the title goes to row
                        ' intWhitePadding + n.
                        SendCommand(MULTICMD & CHARPOSITION & Chr(intWhitePadding + intCount) & Chr(intStartAt) & strPageData, 1, False)
                    End If
                    Threading.Thread.Sleep(mintBufferTime)
                    intCount += 1
                Next
            Else
                ' Display pages
                intDataCount = Row : intCount = 0
                If Not bolLocation Then
                    ' Each line break becomes a carriage return followed by Column spaces, which
                    ' indents the following lines to the first line's column. With Column 3, "A"
                    ' CR LF "B" becomes "A" CR "   B".
                    strPageData = mobjData.PageData(intDataCount, mobjPages.Page, mobjPages.SetCount).Replace(vbCrLf, Chr(13) & Space(Column))
                    ' Only the first line is positioned explicitly; the later lines depend on the
                    ' carriage return added to each line and on the indent spaces.
                    SendCommand(MULTICMD & CHARPOSITION & Chr(intDataCount + intCount) & Chr(Column), 1, False)
                    ' Display each line
                    For Each strLine In strPageData.Split(Chr(13))
                        ' Normal output
                        SendCommand(strLine & Chr(13), 1, False)
                        mobjPort.BaseStream.Flush()
                        Application.DoEvents()
                        Threading.Thread.Sleep(mintBufferTime)
                    Next
                End If
            End If
        Catch ex As Exception
            ' After any failure, the port is flushed, closed and reopened so that later commands
            ' start fresh; failures during this recovery are ignored.
            Try
                mobjPort.BaseStream.Flush()
            Catch
                ' Unable to dereference
            End Try
            If Not IsNothing(mobjPort) Then
                Try
                    mobjPort.Close()
                    mobjPort.Open()
                Catch
                    ' Unable to reopen
                End Try
            End If
        Finally
            If bolSinglePage Then bolPrinting = False
        End Try
    End Sub

#End Region

#Region "Methods - Protected Internal"

    ''' <summary>
    ''' Reads the unit's counter and stores the value when a full reply arrives; failures leave the
    ''' stored value unchanged.
    ''' </summary>
    Private Sub LocationQuery()
        Try
            If Not (mobjPort Is Nothing) Then
                Dim strETC As String = ""
                If SendCommand(READCOUNTER, 9, True, strETC) Then
                    ' At least nine characters are required. Val reads the leading number and
                    ' stops at the first character it cannot parse, so "+0012.500" gives 12.5.
                    If strETC.Length >= 9 Then
                        ' OK
                        Me.SetLocation = Val(strETC)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Methods - Protected"

    ''' <summary>
    ''' Clear runs before mbolDisposing is set because Clear sends nothing once the flag is set.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim lngBreakDown As Long = 0
        Try
            ' Clear display
            Clear()
            ' The disposing flag is set next so that events and Print stop sending.
            mbolDisposing = True
            If Not IsNothing(objPrintThread) Then
                ' Wait until the print thread is completed
                Do While objPrintThread.IsAlive
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                    lngBreakDown += 1
                    ' Abort is requested once the counter reaches 2000 passes of at least 1 ms
                    ' each. It is requested again on each later pass until the thread has ended.
                    If lngBreakDown >= 2000 Then objPrintThread.Abort()
                Loop
            End If
        Catch ex As Exception

        Finally
            objPrintThread = Nothing
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' A color change redraws the whole screen before the base class handles the change.
    ''' </summary>
    Protected Overrides Sub DataColorChanged(ByVal Index As Integer)
        Try
            Clear()
            Refresh()
        Catch ex As Exception

        Finally
            MyBase.DataColorChanged(Index)
        End Try
    End Sub

#End Region

#Region "Threads"

    ''' <summary>
    ''' The current Print worker. Refresh replaces it each time, and Dispose waits for it and then
    ''' sets it to Nothing.
    ''' </summary>
    <ComVisible(False)>
    Dim objPrintThread As Threading.Thread = Nothing

#End Region

End Class
