' Drives a serial-connected text overlay device. Commands are framed between STX and ETX and sent
' through SendCommand under a lock on the instance, and each is followed by a pause of the
' configured buffer time. OverlayTest reopens the port, reads the firmware version from the
' initialization reply, and derives the buffer time and location format from it before pushing
' setup and status bytes. Property setters and overlay event handlers rebuild those setup and
' status bytes. Refresh hands page text to one background Print thread at a time, which positions
' each line with ANSI cursor sequences. Location is queried from the device on every read through
' LocationQuery.
Option Explicit On

Imports System.Threading

<System.Runtime.InteropServices.ComSourceInterfaces(GetType(ILocationChanged))> _
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.Guid("EB9F4890-9BDE-42f4-B44A-319F8E1FA5F7")> _
Public Class VL5000
    Inherits GOB
    ''' <summary>
    ''' The Location setter raises LocationChanged after a value is sent and also when the value is
    ''' rejected as out of range; PortPinChanged raises CarrierLost.
    ''' </summary>
    Public Event LocationChanged As LocationChangedDelegate
    Public Event PressureChanged As PressureChangedDelegate
    Public Event InclincationChanged As InclinationChangedDelegate
    Public Event CarrierLost As CarrierLostDelegate

#Region "Communication constants"
    ''' <summary>
    ''' Every command is framed as STX, a command letter, payload and ETX; replies are parsed by
    ''' locating these same two characters.
    ''' </summary>
    Private Const STX As Char = ChrW(2)
    Private Const ETX As Char = ChrW(3)
    ''' <summary>
    ''' Initialization command; OverlayTest reads the firmware version text from its reply.
    ''' </summary>
    Private Const InitializeSequence As String = STX & "I" & ETX
#End Region

#Region "Field declarations"
    ''' <summary>
    ''' Last known location in current units; it stays at -999999 until the device reports a
    ''' position or the setter accepts one.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)> _
        Private msngLocation As Single = -999999

    <Runtime.InteropServices.ComVisible(False)> _
        Private mintWhite As Integer = 93

    <Runtime.InteropServices.ComVisible(False)> _
        Private mintBlack As Integer = 132

    <Runtime.InteropServices.ComVisible(False)> _
        Private mbolReverse As Boolean = False

    ''' <summary>
    ''' Pause in milliseconds that SendCommand waits after each command and Print waits after each
    ''' line. OverlayTest loads it from the stored BufferTime setting; firmware below 2.7 forces at
    ''' least 300 and newer firmware defaults to 100.
    ''' </summary>
    Private mintBufferTime As Integer = 300 '  MaxBufferTime
    Private Const mcintMaxBufferTime As Integer = 300
    ''' <summary>
    ''' mcintMaxBufferTimeNew also caps the byte-reading loop in SendCommand, which stops after 101
    ''' reads.
    ''' </summary>
    Private Const mcintMaxBufferTimeNew As Integer = 100

    ''' <summary>
    ''' Background thread running Print. Refresh waits for a running one to finish before starting
    ''' another, and Dispose waits for it or aborts it.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)> _
        Private objPrintThread As Thread = Nothing
#End Region

#Region "Overridden variables"
#End Region

#Region "Shadowed properties"
#End Region

#Region "Event code"
    ''' <summary>
    ''' Runs when the overlay is tested and acts only if the port is already open. It reopens the
    ''' port with fixed settings (9600 baud, 8 data bits, no parity, one stop bit, 2 s timeouts) and
    ''' then initializes the device. bolOK becomes True only after a version reply and the full
    ''' setup; a port that was closed on entry leaves bolOK False with ErrorType and ErrorText
    ''' untouched.
    ''' </summary>
    Friend Sub VL5000_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As ILocationChanged.ErrorType, ByRef ErrorText As String) Handles Me.OverlayTest
        Dim strRec As String = ""

        Try
            bolOK = False
            If mobjPort.IsOpen Then
                mobjPort.Close()
                ' Gives the port 200 ms after closing before its settings are changed and it is
                ' reopened.
                Application.DoEvents()
                Thread.Sleep(200)
                mobjPort.BaudRate = 9600
                mobjPort.DataBits = 8
                mobjPort.DiscardNull = False
                mobjPort.DtrEnable = True
                mobjPort.Handshake = IO.Ports.Handshake.None
                mobjPort.Parity = IO.Ports.Parity.None
                mobjPort.ReadBufferSize = 1024
                mobjPort.ReadTimeout = 2000
                mobjPort.WriteTimeout = 2000
                mobjPort.ReceivedBytesThreshold = 3
                mobjPort.RtsEnable = True
                mobjPort.StopBits = IO.Ports.StopBits.One
                mobjPort.Encoding = System.Text.Encoding.Default
                mobjPort.Open()
                Application.DoEvents()
                If mobjPort.IsOpen Then
                    ' A stored value equal to the default 300, or one that is not numeric, is
                    ' rewritten as 300, so the code below can tell an untouched default from a
                    ' hand-tuned value.
                    If GetRegValue("BufferTime", mcintMaxBufferTime) = mcintMaxBufferTime.ToString OrElse Not IsNumeric(GetRegValue("BufferTime", mcintMaxBufferTime)) Then
                        SetRegValue("BufferTime", mcintMaxBufferTime.ToString)
                    End If
                    mintBufferTime = CInt(Val(GetRegValue("BufferTime", mcintMaxBufferTime)))
                    ' Zero or negative values fall back to 300 so every command is still followed
                    ' by a real pause.
                    If mintBufferTime <= 0 Then
                        mintBufferTime = mcintMaxBufferTime
                        SetRegValue("BufferTime", mcintMaxBufferTime.ToString)
                    End If
                    Thread.Sleep(mintBufferTime)
                    mobjPort.BaseStream.Flush()
                    ' Waits for 8 bytes (or 2 s) before reading. SendCommand returns True even
                    ' when nothing arrived, so at least 3 reply characters are required as proof
                    ' the device answered.
                    If SendCommand(InitializeSequence, 8, True, strRec) AndAlso strRec.Length >= 3 Then
                        Try
                            ' The version text runs from two characters after STX up to ETX,
                            ' skipping STX and the character after it. A reply missing either
                            ' marker can make Substring throw and leave the version empty, which
                            ' IsVersionLess then treats as older than 2.7.
                            mstrVersion = strRec.Substring(strRec.IndexOf(STX) + 2, strRec.IndexOf(ETX) - (strRec.IndexOf(STX) + 2))
                        Catch Ex As Exception
                            mstrVersion = ""
                        End Try
                        ' Firmware 2.7 or newer: an untouched default of 300 (or a non-numeric
                        ' value) is lowered to 100, while a hand-set value is kept. For example, a
                        ' stored 300 becomes 100 and a stored 150 stays 150.
                        If Not IsVersionLess("2.7") Then
                            If GetRegValue("BufferTime", mcintMaxBufferTime) = mcintMaxBufferTime.ToString OrElse Not IsNumeric(GetRegValue("BufferTime", mcintMaxBufferTime)) Then
                                SetRegValue("BufferTime", mcintMaxBufferTimeNew.ToString)
                            End If
                            mintBufferTime = CInt(Val(GetRegValue("BufferTime", mcintMaxBufferTimeNew)))
                            If mintBufferTime <= 0 Then
                                mintBufferTime = mcintMaxBufferTimeNew
                                SetRegValue("BufferTime", mcintMaxBufferTimeNew.ToString)
                            End If
                        Else
                            ' Older firmware: the pause is never allowed below 300. For example, a
                            ' stored 150 is raised to 300 and saved.
                            If mintBufferTime < mcintMaxBufferTime Then
                                mintBufferTime = mcintMaxBufferTime
                                SetRegValue("BufferTime", mcintMaxBufferTime.ToString)
                            End If
                        End If
                        Dim objFont As Font

                        ' Registers one active text font of 34 columns by 14 rows; Print reads the
                        ' active font's rows and columns when placing titles.
                        objFont = New Font
                        objFont.SetActive = True
                        objFont.SetIndex = 0
                        objFont.SetIsFont = True
                        objFont.SetIsGraphic = False
                        mobjFonts.Add(objFont, -1)
                        objFont.SetColumns = 34
                        objFont.SetRows = 14
                        objFont = Nothing

                        ' Resets local state to defaults. Reverse and Units send a setup command
                        ' only when they actually change, so UpdateSetup is also called explicitly
                        ' below.
                        Reverse = False
                        Units = IGOB.UnitTypes.English
                        mobjLateral.SetEnabled = True
                        mobjLateral.Value = False
                        mobjInclination.MaxValue = 90
                        mobjInclination.MinValue = -90
                        mobjInclination.SetEnabled = True
                        mobjGrout.SetEnabled = True
                        Clear()
                        ColorSet(IDataRow.DataColor.White, IDataRow.DataColor.Transparent)
                        SendCommand(STX & "CW~~~~~~" & ETX, 3, False)
                        ' Pushes setup and status bytes built from the state just set, then
                        ' flushes the port before reporting success.
                        UpdateSetup()
                        UpdateStatusLine()
                        mobjPort.BaseStream.Flush()
                        bolOK = True
                    Else
                        ErrorType = ILocationChanged.ErrorType.Status
                        ErrorText = "Status not received."
                    End If
                Else
                    ErrorType = ILocationChanged.ErrorType.CommPortError
                    ErrorText = mobjPort.PortName & " is not open."
                End If
            End If
        Catch ex As Exception
            bolOK = False
            ErrorType = ILocationChanged.ErrorType.Other
            ErrorText = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' CTS changes are ignored. On a carrier-detect change the handler waits 10 ms before reading
    ''' CDHolding, and raises CarrierLost only when the carrier has dropped while the port is open
    ''' and the object is not being disposed. Errors are swallowed so no exception leaves the port's
    ''' event thread.
    ''' </summary>
    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        Try
            If e.EventType <> IO.Ports.SerialPinChange.CtsChanged Then
                System.Threading.Thread.Sleep(10)
                If e.EventType = IO.Ports.SerialPinChange.CDChanged Then
                    If mobjPort.IsOpen AndAlso Not mobjPort.CDHolding AndAlso Not mbolDisposing Then
                        RaiseEvent CarrierLost()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Supplies text for data rows that ask the overlay for a value. Location is formatted with
    ''' four integer digits, one decimal and a trailing space, so 12.34 becomes "0012.3 ", and
    ''' reading it triggers a device query. Real-time-clock requests leave strData as passed in, and
    ''' any other type gets an empty string.
    ''' </summary>
    Private Sub DataRequest(ByRef strData As String, ByVal Type As IDataRow.ValueType) Handles mobjData.DataRequest
        Select Case Type
            Case IDataRow.ValueType.Location
                strData = Location.ToString("0000.0 ")
            Case IDataRow.ValueType.RealTimeClock
            Case Else
                strData = ""
        End Select
    End Sub

    ''' <summary>
    ''' Location, inclination and pressure rows are removed as soon as they appear, so rows of these
    ''' three types are not kept in the data collection.
    ''' </summary>
    Private Sub RawDataChanged(ByVal Index As Integer) Handles mobjData.RawDataChanged
        Try

            If Not IsNothing(mobjData.Item(Index)) Then
                If mobjData.Item(Index).DataType = IDataRow.ValueType.Location Then
                    mobjData.Remove(Index)
                ElseIf mobjData.Item(Index).DataType = IDataRow.ValueType.Inclination Then
                    mobjData.Remove(Index)
                ElseIf mobjData.Item(Index).DataType = IDataRow.ValueType.Pressure Then
                    mobjData.Remove(Index)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Toggling grout or inclination recording changes bits of the status byte, so the status line
    ''' is resent.
    ''' </summary>
    Private Sub RecordChanged() Handles mobjGrout.RecordChanged, mobjInclination.RecordChanged
        Try
            UpdateStatusLine()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LateralValueChanged() Handles mobjLateral.LateralChanged
        Try
            UpdateStatusLine()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each compensation change switches compensation back off and resends the setup byte.
    ''' </summary>
    Private Sub CompensationChanged() Handles mobjCompensation.CompensationChanged
        Try
            mobjCompensation.Enabled = False
            UpdateSetup()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Chunk length in characters for Print's chunked mode, read from the VL5000PrintChunkSize
    ''' setting; a missing or non-integer value reads as 40.
    ''' </summary>
    Public Property PrintChunkSize() As Integer
        Get
            Try
                Return CInt(GetRegValue("VL5000PrintChunkSize", "40"))
            Catch ex As Exception
                Return 40
            End Try
        End Get
        Set(ByVal Value As Integer)
            SetRegValue("VL5000PrintChunkSize", Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' When True, Print sends one positioned command per page line instead of chunked output;
    ''' unparsable settings read as False.
    ''' </summary>
    Public Property PrintPerLine() As Boolean
        Get
            Try
                Return Boolean.Parse(GetRegValue("VL5000PrintPerLine", "False"))
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            SetRegValue("VL5000PrintPerLine", Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Metric clears a bit of the setup byte, so a change of units resends the setup; assigning the
    ''' current value sends nothing.
    ''' </summary>
    Public Overrides Property Units() As IGOB.UnitTypes
        Get
            Return MyBase.Units
        End Get
        Set(ByVal Value As IGOB.UnitTypes)
            If Not mbolDisposing AndAlso MyBase.Units <> Value Then
                MyBase.Units = Value
                UpdateSetup()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The base style is always stored, then rows the style excludes are dropped: FootageOnly
    ''' removes the location row, and FieldsOnly removes the inclination and pressure rows. Nothing
    ''' is removed while disposing.
    ''' </summary>
    Public Overrides Property Style() As IGOB.OverlayStyle
        Get
            Return MyBase.Style
        End Get
        Set(ByVal Value As IGOB.OverlayStyle)
            Dim objData As IDataRow = Nothing

            MyBase.Style = Value
            If Not mbolDisposing Then
                If (MyBase.Style And IGOB.OverlayStyle.FootageOnly) = IGOB.OverlayStyle.FootageOnly Then
                    If Not IsNothing(mobjData.Row(IDataRow.ValueType.Location)) Then
                        mobjData.Remove(mobjData.Row(IDataRow.ValueType.Location))
                    End If
                End If
                If (MyBase.Style And IGOB.OverlayStyle.FieldsOnly) = IGOB.OverlayStyle.FieldsOnly Then
                    If Not IsNothing(mobjData.Row(IDataRow.ValueType.Inclination)) Then
                        mobjData.Remove(mobjData.Row(IDataRow.ValueType.Inclination))
                    End If
                    If Not IsNothing(mobjData.Row(IDataRow.ValueType.Pressure)) Then
                        mobjData.Remove(mobjData.Row(IDataRow.ValueType.Pressure))
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reports VL5000 only while the port is open and the base type otherwise; an exception while
    ''' reading the port yields None.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As IGOB.OverlayTypes
        Get
            Try
                If mobjPort.IsOpen Then
                    Return IGOB.OverlayTypes.VL5000
                Else
                    Return MyBase.Type
                End If
            Catch ex As Exception
                Return IGOB.OverlayTypes.None
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Grout and inclination values are refreshed by a full device query, which updates location,
    ''' inclination and pressure together.
    ''' </summary>
    Private Sub ValueRequest() Handles mobjGrout.ValueRequest, _
        mobjInclination.ValueRequest
        Try
            LocationQuery()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Every read queries the device first, so the getter blocks for the command round trip and
    ''' returns the previous value if the reply is unusable.
    ''' </summary>
    Public Overrides Property Location() As Single
        Get
            LocationQuery()
            Return msngLocation
        End Get
        Set(ByVal Value As Single)
            'Value = Location in units
            Try
                If Not mbolDisposing Then
                    Dim sngMax As Single = 99.99
                    Dim sngMin As Single = 0

                    ' The upper limit depends on firmware: before 2.7 it is 99.99, or 32 in
                    ' metric; from 2.7 on it is 9999.9. Values at or above the limit, or below
                    ' zero, are neither stored nor sent, but LocationChanged is still raised.
                    If IsVersionLess("2.7") Then
                        If Units = IGOB.UnitTypes.Metric Then
                            sngMax = 32 'm
                        End If
                    Else
                        sngMax = 9999.9F
                    End If

                    If Value >= sngMax Then
                        RaiseEvent LocationChanged()
                        Exit Property
                    ElseIf Value < sngMin Then
                        RaiseEvent LocationChanged()
                        Exit Property
                    End If

                    msngLocation = Value
                    Dim strloc As String = ""
                    ' Location is sent in hundredths, with four digits before 2.7 and six from 2.7
                    ' on. For example, 12.34 becomes "1234" or "001234".
                    If IsVersionLess("2.7") Then
                        strloc = (Value * 100).ToString("0000")
                    Else
                        strloc = (Value * 100).ToString("000000")
                    End If
                    ' Lateral mode puts the digits after four ~ instead of three and shortens the
                    ' closing ~ run by one, so both frames have the same length.
                    If mobjLateral.Value Then
                        SendCommand(STX & "C~~~~" & strloc & "~~" & ETX, 3, False)
                    Else
                        SendCommand(STX & "C~~~" & strloc & "~~~" & ETX, 3, False)
                    End If
                    RaiseEvent LocationChanged()
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Overrides Property Mode() As IGOB.OverlayMode
        Get
            Return IGOB.OverlayMode.Font
        End Get
        Set(ByVal Value As IGOB.OverlayMode)
            'Not implemented
        End Set
    End Property

    Public Overrides Property BlacknessLevel() As Integer
        Get
            'Not implemented
        End Get
        Set(ByVal Value As Integer)
            'Not implemented
        End Set
    End Property

    Public Overrides Property WhitenessLevel() As Integer
        Get
            'Not implemented
        End Get
        Set(ByVal Value As Integer)
            'Not implemented
        End Set
    End Property

    ''' <summary>
    ''' Reverse sets a bit in the setup byte, so only an actual change resends the setup.
    ''' </summary>
    Public Overrides Property Reverse() As Boolean
        Get
            Return mbolReverse
        End Get
        Set(ByVal Value As Boolean)
            If Not mbolDisposing AndAlso mbolReverse <> Value Then
                mbolReverse = Value
                UpdateSetup()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts Print on a fresh background thread, passing the refresh type and current Row in a
    ''' Collection under TYPE and STARTROW. If a previous print is still running, Refresh waits for
    ''' it. It returns at once if this thread already holds the lock on the instance (reached
    ''' re-entrantly through DoEvents inside SendCommand), because the print thread needs that lock
    ''' to finish. Nothing happens while HoldRefresh is set or the object is disposing.
    ''' </summary>
    Public Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Dim intCounter As Integer = 0

        Try
            If Not HoldRefresh And Not mbolDisposing Then
                Dim objParam As Collection
                Dim intStart As Integer
                Dim strDisplayableData As String

                If IsNothing(objPrintThread) Then
                    objPrintThread = New Thread(AddressOf Print)
                End If
                Do While objPrintThread.IsAlive
                    If System.Threading.Monitor.IsEntered(Me) Then Exit Sub
                    Application.DoEvents()
                    Thread.Sleep(1)
                Loop
                If Not objPrintThread.IsAlive Then
                    objPrintThread = Nothing
                    objPrintThread = New Thread(AddressOf Print)
                    objParam = New Collection
                    objParam.Add(TypeOnly, "TYPE")
                    intStart = Row
                    strDisplayableData = mobjData.PageData(intStart, mobjPages.Page, mobjPages.SetCount)
                    objParam.Add(intStart, "STARTROW")
                    objPrintThread.Start(objParam)
                End If
                ' With Syncronize, waits for the print thread, aborting it after 10000 polls of at
                ' least 1 ms each, then waits until the port's output buffer is empty.
                If Syncronize Then
                    intCounter = 0
                    Do While objPrintThread.IsAlive
                        Application.DoEvents()
                        Thread.Sleep(1)
                        intCounter = intCounter + 1
                        If intCounter >= 10000 Then
                            objPrintThread.Abort()
                            intCounter = 0
                        End If
                    Loop
                    Do
                        Application.DoEvents()
                        Thread.Sleep(1)
                    Loop Until mobjPort.BytesToWrite <= 0
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Disposes first, so Dispose's clear and thread shutdown run before the base release.
    ''' </summary>
    Public Overrides Sub ReleaseObject()
        Dispose()
        MyBase.ReleaseObject()
    End Sub

    ''' <summary>
    ''' Sends the ANSI clear-screen sequence ESC [2J and waits 300 ms after it instead of the buffer
    ''' time; skipped while HoldRefresh is set or while disposing.
    ''' </summary>
    Public Overrides Sub Clear()
        Try
            If Not HoldRefresh And Not mbolDisposing Then
                SendCommand(STX & "V" & Chr(27) & "[2J" & ETX, 3, False, intPreWait:=300)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each move shifts the origin by one, clears the screen and redraws the whole page, since
    ''' Print places text relative to Row and Column.
    ''' </summary>
    Public Overrides Sub Down()
        Try
            Row = Row + 1
            Clear()
            Refresh()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same clear-and-redraw pattern as Down, one column to the left.
    ''' </summary>
    Public Overrides Sub Left()
        Try
            Column = Column - 1
            Clear()
            Refresh()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same clear-and-redraw pattern, one column to the right.
    ''' </summary>
    Public Overrides Sub Right()
        Try
            Column = Column + 1
            Clear()
            Refresh()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same clear-and-redraw pattern, one row up.
    ''' </summary>
    Public Overrides Sub Up()
        Try
            Row = Row - 1
            Clear()
            Refresh()
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Property code"
    ''' <summary>
    ''' Stores a location reported by the device without sending it back or raising LocationChanged,
    ''' unlike the Location setter; ignored while disposing.
    ''' </summary>
    Protected Friend WriteOnly Property SetLocation() As Single
        Set(ByVal Value As Single)
            If msngLocation <> Value And Not mbolDisposing Then
                msngLocation = Value
            End If
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Regex evaluator for prepVersion: surrounds each matched run with dots.
    ''' </summary>
    Private Function Eval(ByVal match As System.Text.RegularExpressions.Match) As String
        Return "." & match.Value & "."
    End Function
    ''' <summary>
    ''' Splits a version string into comparable parts: _, - and + become dots, every non-digit run
    ''' is wrapped in dots, and repeated dots are collapsed. For example, "2.7-rc1" becomes
    ''' "2.7.rc1", then "2.7..rc.1", then "2.7.rc.1", giving the parts 2, 7, rc and 1. An empty
    ''' string yields the single part "-8", which ranks below any non-negative number.
    ''' </summary>
    Private Function prepVersion(ByVal VersionValue As String) As String()
        Dim regex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("[_\-+]")

        'replace dots, hyphens, underscores and spaces with .
        VersionValue = regex.Replace(VersionValue, ".")
        'insert dots between non-numbers
        VersionValue = System.Text.RegularExpressions.Regex.Replace(VersionValue, "([^.\d]+)", AddressOf Eval)

        'remove repeating dots
        regex = New System.Text.RegularExpressions.Regex("\.{2,}")
        VersionValue = regex.Replace(VersionValue, ".")
        'trim
        If VersionValue.Length > 0 Then
            Return (VersionValue.Split("."c))
        Else
            Return New String() {CStr(-8)}
        End If
    End Function
    ''' <summary>
    ''' Maps one part to a number: empty gives 0, a numeric part is parsed, and text is looked up
    ''' among release labels. Every label result, and the -7 returned for unknown text when the
    ''' lookup throws, is negative. So any label ranks below a missing part or a plain number; for
    ''' example, 2.7.beta counts as older than 2.7.
    ''' </summary>
    Private Function numVersion(ByVal VersionNumber As String) As Integer
        If (String.IsNullOrEmpty(VersionNumber)) Then
            Return (0)
        End If

        If Not IsNumeric(VersionNumber) Then
            Dim specialCases As System.Collections.Generic.Dictionary(Of String, Integer) = New System.Collections.Generic.Dictionary(Of String, Integer)

            specialCases.Add("dev", -6)
            specialCases.Add("alpha", -5)
            specialCases.Add("a", -5)
            specialCases.Add("beta", -4)
            specialCases.Add("b", -4)
            specialCases.Add("RC", -3)
            specialCases.Add("rc", -3)
            '# can be used as a special case of / or . and equals #0 (less than patch level)
            specialCases.Add("#", -2)
            specialCases.Add("p", -1)
            specialCases.Add("pl", -1)

            Try
                Return (specialCases.Item(VersionNumber) Or -7)
            Catch ex As Exception
                Return -7
            End Try
        Else
            'cast
            Return (Int32.Parse(VersionNumber))
        End If
    End Function
    ''' <summary>
    ''' Compares part by part over the longer list; a missing part counts as empty, which is 0, so
    ''' "2.7" equals "2.7.0". Identical parts are skipped and the first differing numeric value
    ''' decides: "2.6.1" against "2.7" compares 6 with 7 and returns -1. Returns 0 when no part
    ''' differs.
    ''' </summary>
    Private Function version_compare(ByVal v1 As String, ByVal v2 As String) As Integer
        Dim v1Array() As String, v2Array() As String
        Dim loopIndex As Integer = 0, totalSteps As Integer = 0, returnVal As Integer = 0
        Dim strPart1 As String, strPart2 As String
        Dim intPart1 As Integer, intPart2 As Integer

        v1Array = prepVersion(v1)
        v2Array = prepVersion(v2)
        totalSteps = Math.Max(v1Array.Length, v2Array.Length)

        For loopIndex = 0 To totalSteps - 1
            strPart1 = If(loopIndex < v1Array.Length, v1Array(loopIndex), "")
            strPart2 = If(loopIndex < v2Array.Length, v2Array(loopIndex), "")
            If (strPart1 <> strPart2) Then
                intPart1 = numVersion(strPart1)
                intPart2 = numVersion(strPart2)

                If (intPart1 < intPart2) Then
                    returnVal = -1
                    Exit For
                ElseIf (intPart1 > intPart2) Then
                    returnVal = 1
                    Exit For
                End If
            End If
        Next
        Return (returnVal)
    End Function
    ''' <summary>
    ''' True when the device firmware is below the given version. Unknown firmware becomes the
    ''' single part -8 and so counts as older than 2.7.
    ''' </summary>
    Private Function IsVersionLess(ByVal Version As String) As Boolean
        Return (version_compare(GetVersionNumber, Version) < 0)
    End Function
    ''' <summary>
    ''' Takes the text after the last "v." in the stored version reply, so "... v.2.8" gives "2.8".
    ''' Returns an empty string when there is no version or no such marker.
    ''' </summary>
    Private Function GetVersionNumber() As String
        Try
            If String.IsNullOrEmpty(mstrVersion) Then
                Return ("")
            Else
                Dim vLoc As Integer = mstrVersion.LastIndexOf("v.")

                If (vLoc < 0) Then
                    Return ("")
                Else
                    Return (mstrVersion.Substring(vLoc + ("v.").Length))
                End If
            End If
        Catch ex As Exception
            Return ("")
        End Try
    End Function
    ''' <summary>
    ''' Sends one framed command under a lock on the instance, so commands from the print thread and
    ''' the UI thread do not interleave. It sets the receive threshold, writes, and polls every 10
    ''' ms until the output buffer drains. With bolRetVal it waits up to 2 s for intReceiveBytes
    ''' bytes, then appends bytes to strRetval one by one, 10 ms apart; otherwise pending input is
    ''' discarded. Every call ends with a pause of intPreWait, or of the buffer time when that is 0
    ''' or less.
    ''' </summary>
    Private Function SendCommand(ByVal Command As String, ByVal intReceiveBytes As Integer, ByVal bolRetVal As Boolean, Optional ByRef strRetval As String = "", Optional ByVal intPreWait As Integer = 0) As Boolean
        Dim bolReady As Boolean = False
        Dim dtmStart As Date = New Date
        Dim intAttempts As Integer = 0

        Try
            If mobjPort.IsOpen And Not mbolDisposing Then
                SyncLock Me
                    mobjPort.ReceivedBytesThreshold = intReceiveBytes
                    mobjPort.BaseStream.Flush()
                    Application.DoEvents()
                    Thread.Sleep(10)
                    mobjPort.Write(Command)
                    Do
                        mobjPort.BaseStream.Flush()
                        Application.DoEvents()
                        Thread.Sleep(10)
                    Loop Until mobjPort.BytesToWrite <= 0
                    dtmStart = Now
                    If bolRetVal Then
                        Do Until mobjPort.BytesToRead >= mobjPort.ReceivedBytesThreshold Or (Now - dtmStart).TotalSeconds >= 2
                            Application.DoEvents()
                        Loop
                        intAttempts = 0
                        Do While mobjPort.BytesToRead > 0
                            strRetval = strRetval & Chr(mobjPort.ReadByte)
                            Application.DoEvents()
                            Thread.Sleep(10)
                            intAttempts = intAttempts + 1
                            If intAttempts > mcintMaxBufferTimeNew Then
                                Exit Do
                            End If
                        Loop
                    Else
                        mobjPort.DiscardInBuffer()
                    End If
                    mobjPort.BaseStream.Flush()
                    Application.DoEvents()
                    If intPreWait <= 0 Then
                        Thread.Sleep(mintBufferTime)
                    Else
                        Thread.Sleep(intPreWait)
                    End If
                    ' True means the command was written, not that a reply arrived, so callers
                    ' check the reply text themselves. False comes from a closed port, disposal or
                    ' an exception.
                    Return (True)
                End SyncLock
            Else
                Return (False)
            End If
        Catch ex As Exception
            Return (False)
        End Try
    End Function

    Private Sub UpdateStatusLine()
        ' The status byte starts at 64; inclination recording adds 8, grout recording adds 1 and
        ' lateral mode adds 4. For example, inclination plus lateral gives 76. The second byte
        ' stays 64.
        Dim bytStatusLine As Byte = Convert.ToInt32("01000000", 2)
        Dim bytStatus As Byte = Convert.ToInt32("01000000", 2)

        Try
            If mobjInclination.Record Then
                bytStatusLine = CByte(bytStatusLine Or Convert.ToInt32("1000", 2))
            End If
            If mobjGrout.Record Then
                bytStatusLine = CByte(bytStatusLine Or Convert.ToInt32("1", 2))
            End If
            'Check for lateral
            If mobjLateral.Value Then
                bytStatusLine = CByte(bytStatusLine Or Convert.ToInt32("100", 2))
            End If
            'Assemble command
            SendCommand(STX & "C~~" & Chr(bytStatusLine) & Chr(bytStatus) & "~~~~" & ETX, 3, False)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateSetup()
        ' The setup byte starts at 72 (64 + 8). Reverse adds 4 in lateral mode or 2 otherwise, and
        ' metric clears the 8. For example, reverse without lateral in metric gives 72 Or 2 = 74,
        ' then 74 And 247 = 66. The second byte stays 64.
        Dim bytSetup As Byte = Convert.ToInt32("01001000", 2)
        Dim bytSetup2 As Byte = Convert.ToInt32("01000000", 2)

        Try
            'Check for reverse
            If Reverse Then
                If mobjLateral.Value Then
                    bytSetup = CByte(bytSetup Or Convert.ToInt32("100", 2)) ' this was 1000 which in fact masks the reverse bit
                Else
                    bytSetup = CByte(bytSetup Or Convert.ToInt32("10", 2))
                End If
            End If
            'Check for metric
            If Units = IGOB.UnitTypes.Metric Then
                bytSetup = CByte(bytSetup And Convert.ToInt32("11110111", 2))
            End If
            'Assemble command
            SendCommand(STX & "C~" & Chr(bytSetup) & Chr(bytSetup2) & "~~~~~" & ETX, 3, False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the print thread with the Collection built by Refresh. The static flag makes another
    ''' call on the same instance wait until the previous print and any HoldRefresh hold are over,
    ''' and only a call that took the flag clears it in Finally. A Location-only refresh sends
    ''' nothing, and any failure flushes and reopens the port.
    ''' </summary>
    Private Sub Print(ByVal objData As Object)
        Static bolPrinting As Boolean
        Dim bolLocation As Boolean
        Dim enumType As IDataRow.ValueType
        Dim intRowCount As Integer
        Dim intRow As Integer
        Dim objRow As DataRow = Nothing
        Dim intColumn As Integer = 1
        Dim strData As String = ""
        Dim bolEnd As Boolean
        Dim intBegin As Integer
        Dim intStartRow As Integer
        Dim bolSent As Boolean = False

        Try
            If mbolDisposing Then
                Exit Sub
            End If
            Do Until Not bolPrinting And Not HoldRefresh
                Application.DoEvents()
            Loop

            bolPrinting = True
            bolSent = True
            If Not IsNothing(objData) Then
                Dim objParam As Collection

                Try
                    objParam = CType(objData, Collection)
                    Try
                        enumType = CType(CInt(objParam.Item("TYPE")), IDataRow.ValueType)
                    Catch ex As Exception
                    End Try
                    Try
                        intStartRow = CInt(objParam.Item("STARTROW"))
                    Catch ex As Exception
                    End Try
                    objParam = Nothing
                    bolLocation = enumType = IDataRow.ValueType.Location
                Catch ex As Exception
                End Try
            End If
            ' Title style: the title text passes through a temporary data row to get its
            ' displayable lines. HoldRefresh is set meanwhile, so any Refresh reached during that
            ' time returns at once.
            If (Style And IGOB.OverlayStyle.TitleOnly) = IGOB.OverlayStyle.TitleOnly And Not bolLocation Then
                Dim strDisplayableData As String = ""
                Dim strColorKey As String = ""
                Dim strColor As String = ""
                Dim intTextRow As Integer = 0
                Dim intTextColumn As Integer = 0

                HoldRefresh = True
                objRow = mobjData.Add(mobjTitle.Text)
                strData = objRow.DisplayableData(False)
                strColor = objRow.ColorString
                mobjData.Remove(objRow)
                objRow = Nothing
                HoldRefresh = False
                ' Rows are placed from the number of title lines minus one. With 14 font rows and
                ' three lines, Middle starts at 7 - 2 = 5 and Bottom at 14 - 1 - 2 = 11; otherwise
                ' the title starts at row 0.
                intTextRow = strData.Split(CChar(vbCr)).GetUpperBound(0)
                Select Case True
                    Case (mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle
                        intTextRow = CInt((mobjFonts.ActiveFont.Rows / 2) - intTextRow)
                    Case (mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom
                        intTextRow = mobjFonts.ActiveFont.Rows - 1 - intTextRow
                    Case Else
                        intTextRow = 0
                End Select
                If intTextRow < 0 Then intTextRow = 0
                ' Center anchors at half the columns and Right at the last column, which is 17 or
                ' 34 with a 34-column font. Each line then starts half its length or its full
                ' length before that anchor, so a 10-character centred line starts at column 12.
                ' Other positions use column 0.
                Select Case True
                    Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                        intTextColumn = CInt(mobjFonts.ActiveFont.Columns / 2)
                    Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                        intTextColumn = mobjFonts.ActiveFont.Columns
                End Select
                If intTextColumn < 0 Then intTextColumn = 0
                intRow = 0
                For Each strDisplayableData In strData.Split(CChar(vbCr))
                    If intTextColumn > 0 Then
                        Select Case True
                            Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                                SendCommand(STX & "V" & Chr(27) & "[" & (intTextRow + intRow).ToString("0") & ";" & (intTextColumn - (strDisplayableData.Length / 2)).ToString("0") & "H" & strDisplayableData & ETX, 3, False)
                            Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                                SendCommand(STX & "V" & Chr(27) & "[" & (intTextRow + intRow).ToString("0") & ";" & (intTextColumn - strDisplayableData.Length).ToString("0") & "H" & strDisplayableData & ETX, 3, False)
                            Case Else
                                SendCommand(STX & "V" & Chr(27) & "[" & (intTextRow + intRow).ToString("0") & ";" & intTextColumn.ToString("0") & "H" & strDisplayableData & ETX, 3, False)
                        End Select
                    Else
                        SendCommand(STX & "V" & Chr(27) & "[" & (intTextRow + intRow).ToString("0") & ";" & intTextColumn.ToString("0") & "H" & strDisplayableData & ETX, 3, False)
                    End If
                    Thread.Sleep(mintBufferTime)
                    intRow = intRow + 1
                Next
            Else
                ' Body output starts at Row and Column, and each piece is sent with an ESC
                ' [row;colH cursor move.
                intBegin = Row
                intRow = 0
                If Not bolLocation Then
                    If PrintPerLine Then
                        strData = mobjData.PageData(intBegin, mobjPages.Page, mobjPages.SetCount)
                        For Each Line As String In strData.Split(CChar(vbCr))
                            SendCommand(STX & "V" & Chr(27) & "[" & (intBegin + intRow).ToString & ";" & Column.ToString & "H" & Line & ETX, 3, False)
                            mobjPort.BaseStream.Flush()
                            Application.DoEvents()
                            Thread.Sleep(mintBufferTime)
                            intRow = intRow + 1
                        Next
                    Else
                        ' Chunk mode inserts Column spaces after every line break so text sent in
                        ' one command stays aligned under the first line's column. Each chunk ends
                        ' at the last CRLF starting within the first PrintChunkSize characters.
                        ' With size 40 and breaks at 18 and 35, the first command carries 35
                        ' characters and two lines, and the row advances by 2. If no break lies in
                        ' that window the loop ends and the rest goes out in one command.
                        strData = mobjData.PageData(intBegin, mobjPages.Page, mobjPages.SetCount).Replace(vbCrLf, vbCrLf & Space(Column))
                        Do While strData.Length > Me.PrintChunkSize
                            Dim intIndex As Integer

                            intIndex = strData.LastIndexOf(vbCrLf, Me.PrintChunkSize - 1, Me.PrintChunkSize)
                            If intIndex < 0 Then Exit Do
                            SendCommand(STX & "V" & Chr(27) & "[" & (intBegin + intRow).ToString & ";" & Column.ToString & "H" & strData.Substring(0, intIndex) & ETX, 3, False)
                            mobjPort.BaseStream.Flush()
                            Application.DoEvents()
                            Thread.Sleep(mintBufferTime)
                            intRow += strData.Substring(0, intIndex + vbCrLf.Length).Split(CChar(vbCr)).Length - 1
                            ' Drops the sent text, its closing CRLF and the indent inserted after
                            ' it, since the next command positions the cursor itself.
                            strData = strData.Substring(intIndex + vbCrLf.Length + Column)
                        Loop
                        If strData.Length > 0 Then
                            SendCommand(STX & "V" & Chr(27) & "[" & (intBegin + intRow).ToString & ";" & Column.ToString & "H" & strData & ETX, 3, False)
                            mobjPort.BaseStream.Flush()
                            Application.DoEvents()
                            Thread.Sleep(mintBufferTime)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' On any failure the port is flushed, closed and reopened, each step guarded
            ' separately.
            Try
                mobjPort.BaseStream.Flush()
            Catch exp As Exception
            End Try
            If Not IsNothing(mobjPort) Then
                Try
                    mobjPort.Close()
                    mobjPort.Open()
                Catch exp As Exception
                End Try
            End If
        Finally
            If bolSent Then bolPrinting = False
        End Try
    End Sub

    ''' <summary>
    ''' Sends STX R ETX expecting 30 bytes and parses the text between the character after STX and
    ''' ETX. A usable reply has at least 30 characters: 0-6 location, 8-18 inclination, 19-23
    ''' pressure and 24-29 lateral distance in hundredths. Val reads the leading number of each
    ''' field, and short or unframed replies change nothing.
    ''' </summary>
    Private Sub LocationQuery()
        Try
            If mobjPort IsNot Nothing Then
                Dim strRec As String = ""

                If SendCommand(STX & "R" & ETX, 30, True, strRec) Then
                    If strRec.IndexOf(STX) >= 0 AndAlso strRec.IndexOf(ETX) > strRec.IndexOf(STX) Then
                        strRec = strRec.Substring(strRec.IndexOf(STX) + 2, strRec.IndexOf(ETX) - (strRec.IndexOf(STX) + 2))
                        'Parse commands
                        If strRec.Length >= 30 Then
                            Dim sngLocation As Single
                            Dim sngInclination As Single
                            Dim sngPressure As Single

                            'Location
                            sngLocation = CSng(Val(strRec.Substring(0, 7)))
                            ' Only one of the two distances becomes the location: the main field
                            ' outside lateral mode, or the lateral field divided by 100 in it, so
                            ' "001234" gives 12.34. SetLocation keeps the value from being written
                            ' back to the device.
                            If Not mobjLateral.Value Then
                                SetLocation = sngLocation
                            End If
                            'Inclination
                            sngInclination = CSng(Val(strRec.Substring(8, 11)))
                            mobjInclination.SetValue = sngInclination
                            'Pressure
                            sngPressure = CSng(Val(strRec.Substring(19, 5)))
                            mobjGrout.SetValue = sngPressure
                            'Lateral should be reported
                            sngLocation = CSng(Val(strRec.Substring(24, 6)))
                            If mobjLateral.Value Then
                                SetLocation = sngLocation / 100
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region
#Region "Constructors/Destructors"
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The screen is cleared, then the flag is set, so SendCommand, Clear and the setters do
    ''' nothing from here on. The print thread is aborted after 2000 polls.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim intCounter As Long = 0

        Try
            Clear()
            mbolDisposing = True
            If Not IsNothing(objPrintThread) Then
                ' Polls the print thread every millisecond with DoEvents; from poll 2000 on, Abort
                ' is requested on each further pass until the thread ends.
                Do While objPrintThread.IsAlive
                    Application.DoEvents()
                    Thread.Sleep(1)
                    intCounter = intCounter + 1
                    If intCounter >= 2000 Then
                        objPrintThread.Abort()
                    End If
                Loop
            End If
        Catch ex As Exception
        Finally
            ' The reference is cleared and the base dispose runs even if waiting failed.
            objPrintThread = Nothing
            MyBase.Dispose(disposing)
        End Try
    End Sub
#End Region
End Class
