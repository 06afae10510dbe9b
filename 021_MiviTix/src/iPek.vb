' Drives a serial-port overlay device that reports a footage counter and an inclination reading
' and draws text on screen. All traffic goes through SendCommand, which frames a command, waits
' for the reply and locks on the query thread object so that only one exchange runs at a time.
' OverlayTest reopens the port, checks the version reply, sends a fixed setup sequence and then
' starts LocationQuery, which polls the counter and inclination until disposal. Refresh runs Print
' on its own thread to write titles and data rows. Location, SetLocation and LateralValueChanged
' share msngLocation, with the compensation factor converting between device units and displayed
' units.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.IO.Ports
Imports System.Text.Encoding
Imports MiviTix.IGOB.OverlayFonts

''' <summary>
''' Overlay driver built on GOB and exposed to COM, with ILocationChanged as its event source
''' interface; it raises location, inclination and carrier-lost events.
''' </summary>
<ComSourceInterfaces(GetType(ILocationChanged)), ComVisible(True), Guid("98C9593B-C502-481a-8FF6-8B9224A966C3")> Public Class iPek
    Inherits GOB

    ''' <summary>
    ''' Last known counter in displayed units. It starts at a sentinel, so any realistic first value
    ''' from the device or a caller differs from it and is taken.
    ''' </summary>
    <ComVisible(False)> Private msngLocation As Single = -999999
    <ComVisible(False)> Private mintWhite As Integer = 93
    <ComVisible(False)> Private mintBlack As Integer = 132
    <ComVisible(False)> Private mbolReverse As Boolean = False
    Private mbolUseNewInclination As Boolean = False
    <ComVisible(False)> Private menuMode As IGOB.OverlayMode = IGOB.OverlayMode.Font
    <ComVisible(False)> Private objPrintThread As Thread = Nothing
    Private objLocationQueryThread As Thread = Nothing
    ''' <summary>
    ''' The values are powers of two, so they can be combined as bit flags.
    ''' </summary>
    Private Enum State
        None = 0
        Status = 1
        Total = 2
        CurrentFont = 4
        Fonts = 8
        Graphics = 16
        Columns = 32
        Rows = 64
        Location = 128
        Acknowedgement = 256
    End Enum
    Private bolReverse As Boolean = False

    Public Event InclincationChanged As InclinationChangedDelegate

    Public Event LocationChanged As LocationChangedDelegate

    Public Event CarrierLost As CarrierLostDelegate

    ''' <summary>
    ''' Forwards the inclination object's change to COM clients, unless disposal has begun.
    ''' </summary>
    Private Sub InclinationChange() Handles mobjInclination.InclinationChanged
        If mbolDisposing Then Exit Sub
        RaiseEvent InclincationChanged()
    End Sub

    ''' <summary>
    ''' Location rows are removed as soon as they are reported. The counter is not drawn as a data
    ''' row; Print places it with a separate positioned command.
    ''' </summary>
    Private Sub RawDataChanged(ByVal Index As Integer) Handles mobjData.RawDataChanged
        Try
            If Not IsNothing(mobjData) Then
                If Not IsNothing(mobjData.Item(Index)) Then
                    If mobjData.Item(Index).DataType = IDataRow.ValueType.Location Then
                        mobjData.Remove(Index)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Only a carrier-detect drop on an open port raises CarrierLost. CTS changes are ignored, and
    ''' the 10 ms pause lets the pin settle before CDHolding is read.
    ''' </summary>
    Private Sub PortPinChanged(ByVal sender As Object, _
    ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        Try
            If e.EventType <> SerialPinChange.CtsChanged Then
                Thread.Sleep(10)
                If e.EventType = SerialPinChange.CDChanged Then
                    If mobjPort.IsOpen Then
                        If Not mobjPort.CDHolding Then
                            If mbolDisposing Then Exit Sub
                            RaiseEvent CarrierLost()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Supplies the text for a dynamic field. For example, a location of 12.34 gives "0012.3 " with
    ''' a trailing space. The real-time-clock case leaves strData as the caller passed it, and every
    ''' other type gets an empty string.
    ''' </summary>
    Private Sub DataRequest(ByRef strData As String, ByVal Type As IDataRow.ValueType) _
    Handles mobjData.DataRequest
        Select Case Type
            Case IDataRow.ValueType.Location
                strData = Location.ToString("0000.0 ")
            Case IDataRow.ValueType.RealTimeClock
            Case Else
                strData = ""
        End Select
    End Sub

    ''' <summary>
    ''' Dispose runs first so the worker threads are stopped before the base class releases shared
    ''' objects.
    ''' </summary>
    Public Overrides Sub ReleaseObject()
        Me.Dispose()
        MyBase.ReleaseObject()
    End Sub

    ''' <summary>
    ''' Reports the iPek type only while the port is open. If reading the port throws, for example
    ''' because there is no port object, the type is None.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As IGOB.OverlayTypes
        Get
            Try
                If mobjPort.IsOpen Then
                    Return IGOB.OverlayTypes.iPek
                Else
                    Return MyBase.Type
                End If
            Catch ex As Exception
                Return IGOB.OverlayTypes.None
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Sends one command and decides success from the reply. Framed commands are wrapped between
    ''' bytes 2 and 3, and the call waits up to 2 seconds for intReceiveBytes bytes, or for 1023
    ''' when the count is zero or less. It succeeds when the first byte received has code 6. With
    ''' bolRetVal, that byte is dropped and the rest is returned, so a 30-byte reply yields 29
    ''' characters. Straight text is written unframed, nothing is awaited, and the call returns
    ''' True.
    ''' </summary>
    Private Function SendCommand(ByVal Command As String, _
        ByVal intReceiveBytes As Integer, ByVal bolRetVal As Boolean, _
        Optional ByRef strRetval As String = "", _
        Optional ByVal bolStraightText As Boolean = False) As Boolean
        Dim bolChanged As Boolean = False
        Dim objData(1024) As Char
        Dim dteTime As Date = Nothing
        Dim intLast As Integer = 0
        Dim intStayCounter As Integer

        objData.Initialize()

        Try
            If mobjPort.IsOpen And Not mbolDisposing Then
                ' The query thread object is the lock shared with LocationQuery and Print. It must
                ' exist before the first call, otherwise SyncLock throws and the call returns
                ' False.
                SyncLock objLocationQueryThread
                    If Not bolStraightText Then
                        ' The threshold is used here only as the target count for the wait loop
                        ' below.
                        If intReceiveBytes > 0 Then
                            mobjPort.ReceivedBytesThreshold = intReceiveBytes
                        Else
                            mobjPort.ReceivedBytesThreshold = 1023
                        End If
                        mobjPort.Write(Chr(2) & Command & Chr(3))
                        dteTime = Now
                        intStayCounter = 0
                        ' The loop yields to the message pump with DoEvents, so a UI-thread caller
                        ' keeps painting while it waits.
                        While mobjPort.BytesToRead < mobjPort.ReceivedBytesThreshold _
                        And (Now - dteTime).TotalSeconds < 2
                            ' The unchanged-count exit applies only to negative counts. The reply
                            ' is treated as complete once a nonzero byte count has stayed the same
                            ' for more than 1000 polls.
                            If intReceiveBytes < 0 Then
                                If intLast = mobjPort.BytesToRead And intLast <> 0 Then
                                    If intStayCounter >= 1000 Then
                                        Exit While
                                    Else
                                        intStayCounter += 1
                                    End If
                                Else
                                    intStayCounter = 0
                                End If
                                intLast = mobjPort.BytesToRead
                            End If
                            Application.DoEvents()
                        End While
                        Array.Clear(objData, 0, 1023)
                        ' The threshold is reset to the number of bytes actually waiting, which
                        ' later sets how many characters are kept from the reply.
                        If mobjPort.BytesToRead > 0 Then
                            mobjPort.ReceivedBytesThreshold = mobjPort.BytesToRead
                        End If
                        mobjPort.Read(objData, 0, mobjPort.BytesToRead)
                        ' Only the first byte decides acceptance; any other content of the reply
                        ' is not checked here.
                        If Asc(objData(0)) = 6 Then
                            bolChanged = True
                        End If
                    Else
                        mobjPort.Write(Command)
                        bolChanged = True
                    End If

                    If bolChanged = True Then
                        If bolRetVal Then
                            strRetval = strRetval & New String(objData)
                            ' For example, with an 11-byte reply the result keeps received bytes 2
                            ' through 11, so offset 0 of strRetval is the second byte on the wire.
                            strRetval = strRetval.Substring(1, mobjPort.ReceivedBytesThreshold - 1)
                        End If
                        Return True
                    End If
                End SyncLock
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resets the port and tests for the device. It runs only when the port is already open;
    ''' otherwise bolOK stays False and no error text is set. On success it sets up the font,
    ''' compensation, inclination and lateral objects and starts polling.
    ''' </summary>
    Friend Sub iPek_OverlayTest(ByRef bolOK As Boolean, _
            ByRef ErrorType As _
            ILocationChanged.ErrorType, _
            ByRef ErrorText As String) Handles Me.OverlayTest
        Dim objFont As Font
        Try
            bolOK = False
            ' The port is closed and the polling thread aborted before reconfiguring, so no poll
            ' can run while the settings change.
            If mobjPort.IsOpen Then
                mobjPort.Close()
                Application.DoEvents()
                System.Threading.Thread.Sleep(200)
                If Not IsNothing(objLocationQueryThread) Then
                    objLocationQueryThread.Abort()
                End If
                objLocationQueryThread = Nothing
                ' Fixed line settings of 9600 baud, 8 data bits, no parity, one stop bit and no
                ' handshake, with DTR and RTS raised.
                mobjPort.BaudRate = 9600
                mobjPort.DataBits = 8
                mobjPort.DiscardNull = False
                mobjPort.DtrEnable = True
                mobjPort.Handshake = Handshake.None
                mobjPort.Parity = Parity.None
                mobjPort.ReadBufferSize = 1024
                mobjPort.ReadTimeout = 2000
                mobjPort.WriteTimeout = 500
                mobjPort.ReceivedBytesThreshold = 3
                mobjPort.RtsEnable = True
                mobjPort.StopBits = StopBits.One
                mobjPort.Encoding = System.Text.Encoding.Default
                mobjPort.Open()
                Application.DoEvents()
                If mobjPort.IsOpen Then
                    If GenFuncs.GetRegValue("BufferTime", CStr(100)) = "100" Then
                        GenFuncs.SetRegValue("BufferTime", "100")
                    End If
                    ' Picks which inclination request format LocationQuery uses. A missing or
                    ' unparsable registry value leaves it False.
                    Boolean.TryParse(GenFuncs.GetRegValue("iPekNewInclination", "False"), mbolUseNewInclination)
                    ' The thread is created here, before any SendCommand call, because SendCommand
                    ' locks on this object. It is started only at the end, after setup succeeds.
                    objLocationQueryThread = New Thread(AddressOf LocationQuery)
                    Thread.Sleep(CInt(GenFuncs.GetRegValue("BufferTime", CStr(100))))
                    mobjPort.BaseStream.Flush()
                    ' The version reply must have at least 30 bytes and begin with the acceptance
                    ' byte. NUL characters are then turned into spaces so that the text search
                    ' works.
                    If SendCommand(Chr(255) & Chr(1) & Chr(0) & Chr(0), 30, True, mstrVersion) Then
                        mstrVersion = mstrVersion.Replace(Chr(0), " ")
                        If mstrVersion.IndexOf("iPEK") >= 0 Then
                            ' Registers a single active text font with a 44-column by 16-row grid.
                            ' Print uses these sizes to place titles.
                            objFont = New Font
                            With objFont
                                .SetActive = True
                                .SetIndex = 0
                                .SetIsFont = True
                                .SetIsGraphic = False
                                mobjFonts.Add(objFont)
                                .SetColumns = 44
                                .SetRows = 16
                            End With

                            objFont = Nothing
                            ' Stale bytes from the version exchange are discarded so they cannot
                            ' be read as acknowledgements for the setup sequence.
                            mobjPort.DiscardInBuffer()
                            mobjPort.DiscardOutBuffer()
                            ' A fixed setup sequence of four-byte commands. Each waits only for
                            ' the 1-byte acknowledgement, and failures are not checked, so setup
                            ' continues whatever the replies are.
                            SendCommand(Chr(49) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(55) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(65) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(81) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(97) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(100) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(113) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(129) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(177) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(145) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(148) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(151) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(154) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(161) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(164) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(167) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(170) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(193) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(196) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(199) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(202) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(36) & Chr(0) & Chr(0) & Chr(0), 1, False, "")

                            SendCommand(Chr(32) & Chr(0) & Chr(0) & Chr(0), 1, False, "")

                            SendCommand(Chr(34) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(36) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(209) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(Chr(128) & Chr(0) & Chr(0) & Chr(0), 1, False, "")

                            SendCommand(Chr(136) & Chr(0) & Chr(0) & Chr(0), 1, False, "")

                            ' With compensation on, device values are multiplied by this factor
                            ' when read (SetLocation) and divided by it when written (Location).
                            mobjCompensation.Enabled = True
                            mobjCompensation.Value = 3.28084! 'Convert to feet from meters

                            ' Inclination is held in degrees, within the range of the arctangent
                            ' conversion in LocationQuery.
                            mobjInclination.MinValue = -180
                            mobjInclination.MaxValue = 180

                            Dim bolEnable As Boolean = False
                            Boolean.TryParse(GenFuncs.GetRegValue("iPekInclinationEnable", "False"), bolEnable)
                            mobjInclination.SetEnabled = bolEnable

                            ' Lateral counting is available but starts off, so polling begins on
                            ' the main counter.
                            mobjLateral.SetEnabled = True
                            mobjLateral.Value = False

                            mobjPort.BaseStream.Flush()
                            ' Polling starts only after every setup step has run, so its requests
                            ' never interleave with the setup sequence.
                            objLocationQueryThread.Start()

                            bolOK = True

                        Else
                            ErrorType = ILocationChanged.ErrorType.Status
                            ErrorText = "Status string does not have iPEK."
                        End If
                    Else
                        ErrorType = ILocationChanged.ErrorType.Status
                        ErrorText = "Sending status to iPEK failed."
                    End If
                Else
                    ErrorType = ILocationChanged.ErrorType.CommPortError
                    ErrorText = mobjPort.PortName & " is not open."
                End If
            End If

        Catch ex As Exception
            ErrorType = ILocationChanged.ErrorType.Other
            ErrorText = ex.Message
            bolOK = False
        End Try
    End Sub

    ''' <summary>
    ''' Switching lateral mode swaps the shown counter with the value kept for the other mode. For
    ''' example, at 120.5 with lateral turned on for the first time, 120.5 is kept in sngFeet and
    ''' the location becomes 0. Turning lateral off later brings back 120.5. Both kept values are
    ''' clamped to ±9999.9.
    ''' </summary>
    Private Sub LateralValueChanged() Handles mobjLateral.LateralChanged
        Static sngFeet As Single = 0
        Static sngMeters As Single = 0
        Try
            ' Holds the same lock as the counter read in LocationQuery, so a poll cannot store a
            ' reading from the other counter in the middle of a switch.
            SyncLock mobjLateral
                If mobjLateral.Enabled And Not mbolDisposing Then
                    ' msngLocation is written directly, so nothing is sent to the device and
                    ' LocationChanged is not raised by this swap.
                    If mobjLateral.Value Then
                        sngFeet = msngLocation
                        If sngFeet < -9999.9 Then
                            sngFeet = -9999.9
                        ElseIf sngFeet > 9999.9 Then
                            sngFeet = 9999.9
                        End If
                        If sngMeters < -9999.9 Then
                            sngMeters = -9999.9
                        ElseIf sngMeters > 9999.9 Then
                            sngMeters = 9999.9
                        End If
                        msngLocation = sngMeters
                    Else
                        sngMeters = msngLocation
                        If sngMeters < -9999.9 Then
                            sngMeters = -9999.9
                        ElseIf sngMeters > 9999.9 Then
                            sngMeters = 9999.9
                        End If
                        If sngFeet < -9999.9 Then
                            sngFeet = -9999.9
                        ElseIf sngFeet > 9999.9 Then
                            sngFeet = 9999.9
                        End If
                        msngLocation = sngFeet
                    End If

                    ' After a 150 ms pause the location row is marked changed so the new value is
                    ' redrawn.
                    Application.DoEvents()
                    Thread.Sleep(150)
                    If Not IsNothing(mobjData) Then
                        If Not IsNothing(mobjData.Row(IDataRow.ValueType.Location)) Then
                            DataChanged(mobjData.Row(IDataRow.ValueType.Location).Index)
                        End If
                    End If
                End If
            End SyncLock

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Polling loop on its own thread that runs until disposal begins. Each pass reads the active
    ''' counter and, when enabled, the inclination, with about 100 ms pauses between requests.
    ''' Exceptions other than an abort are swallowed and the loop goes on.
    ''' </summary>
    Private Sub LocationQuery()
        Static bolRunning As Boolean = False
        While mbolDisposing = False
            Try
                If Not IsNothing(mobjPort) Then
                    Dim strLocation As String = ""
                    Dim strBuffer As String
                    ' Leftover input is drained first so stale bytes cannot be mixed into the
                    ' next reply. The drain takes SendCommand's lock, so it never takes the
                    ' reply of a command another thread is waiting for.
                    SyncLock objLocationQueryThread
                        Do
                            strBuffer = mobjPort.ReadExisting
                        Loop While mobjPort.BytesToRead > 0
                    End SyncLock

                    ' The lateral flag is read under its lock, so the request and the mode used to
                    ' decode it match.
                    SyncLock mobjLateral
                        If mobjLateral.Enabled AndAlso mobjLateral.Value Then
                            ' The counter arrives as four bytes, most significant first, at reply
                            ' offsets 5 to 8. They are put into reverse order so that BitConverter
                            ' reads them correctly on a little-endian host.
                            If SendCommand(Chr(54) & Chr(1) & Chr(0) & Chr(0), 11, True, strLocation) Then
                                Dim htcVal(3) As Byte
                                htcVal(0) = Asc(strLocation.Substring(8, 1))
                                htcVal(1) = Asc(strLocation.Substring(7, 1))
                                htcVal(2) = Asc(strLocation.Substring(6, 1))
                                htcVal(3) = Asc(strLocation.Substring(5, 1))
                                SetLocation = BitConverter.ToSingle(htcVal, 0)
                            End If
                        Else
                            ' Same decoding as the lateral branch, using the request for the main
                            ' counter.
                            If SendCommand(Chr(48) & Chr(1) & Chr(0) & Chr(0), 11, True, strLocation) Then
                                Dim htcVal(3) As Byte
                                htcVal(0) = Asc(strLocation.Substring(8, 1))
                                htcVal(1) = Asc(strLocation.Substring(7, 1))
                                htcVal(2) = Asc(strLocation.Substring(6, 1))
                                htcVal(3) = Asc(strLocation.Substring(5, 1))
                                SetLocation = BitConverter.ToSingle(htcVal, 0)
                            End If
                        End If
                    End SyncLock


                    ' The pause keeps consecutive requests apart on the line.
                    mobjPort.BaseStream.Flush()
                    Thread.Sleep(100)
                    If Not IsNothing(mobjInclination) AndAlso mobjInclination.Enabled Then
                        strLocation = ""
                        If mbolUseNewInclination Then
                            ' The reply frame is found by its three-character header, so extra
                            ' leading bytes do not shift the offsets. The four bytes after it are
                            ' reversed into a float, divided by 100 and passed through the
                            ' arctangent in degrees; for example, a reading of 100 gives atan(1),
                            ' which is 45 degrees.
                            If SendCommand(Chr(177) & Chr(1) & Chr(1) & Chr(0) & Chr(0), _
                                12, True, strLocation) Then
                                Dim intIndex As Integer = strLocation.IndexOf(Chr(2) & Chr(177) & Chr(1))
                                If intIndex >= 0 Then
                                    If strLocation.Substring(intIndex).Length > 10 Then
                                        Dim htcVal(3) As Byte
                                        htcVal(0) = Asc(strLocation.Substring(intIndex + 9, 1))
                                        htcVal(1) = Asc(strLocation.Substring(intIndex + 8, 1))
                                        htcVal(2) = Asc(strLocation.Substring(intIndex + 7, 1))
                                        htcVal(3) = Asc(strLocation.Substring(intIndex + 6, 1))
                                        Dim sngInclination As Single = BitConverter.ToSingle(htcVal, 0)
                                        sngInclination = CType(Math.Atan(CType((sngInclination / 100), _
                                        Double)) * 180 / Math.PI, Single)
                                        mobjInclination.SetValue = sngInclination
                                    End If
                                End If
                            End If
                        Else
                            ' The older format sends a preparatory command first and then requests
                            ' a 16-bit reading, with the high byte at offset 7 and the low byte at
                            ' offset 6 from the header.
                            SendCommand(Chr(36) & Chr(0) & Chr(0) & Chr(0), 1, False)
                            If SendCommand(Chr(32) & Chr(1) & Chr(0) & Chr(0), 8, True, _
                                            strLocation) Then
                                Dim intIndex As Integer = strLocation.IndexOf(Chr(2) & Chr(32) & Chr(1))
                                If intIndex >= 0 Then
                                    If strLocation.Substring(intIndex).Length > 7 Then
                                        Dim sngInclination As Single = Asc(strLocation.Substring(7 + intIndex, 1)) * 256
                                        sngInclination += Asc(strLocation.Substring(6 + intIndex, 1))
                                        ' Worked example: a raw value of 1000 gives 0.03214 × 1000
                                        ' − 16.4 = 15.74, which becomes 0.1574 after dividing by
                                        ' 100, and atan of that is about 8.945 degrees after
                                        ' rounding to three places.
                                        sngInclination = (0.03214 * sngInclination) - 16.4
                                        sngInclination /= 100
                                        sngInclination = CType(Math.Atan(CDbl(sngInclination)) * _
                                                               (180 / Math.PI), Single)
                                        sngInclination = System.Math.Round(sngInclination, 3)
                                        mobjInclination.SetValue = sngInclination
                                    End If
                                End If
                            End If
                        End If
                        ' Anything left over after the inclination reply is read away under the
                        ' send lock before the next pass.
                        SyncLock objLocationQueryThread
                            Dim strTrash As String = mobjPort.ReadExisting
                        End SyncLock
                        mobjPort.BaseStream.Flush()
                        Thread.Sleep(100)
                    End If
                    If Not IsNothing(mobjGrout) AndAlso mobjGrout.Enabled Then
                        Thread.Sleep(100)
                    End If
                End If
            Catch ex As System.Threading.ThreadAbortException
                Exit Sub
            Catch ex As Exception
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Shuts down the worker threads before base disposal. The single counter is shared by both
    ''' waits, so together they get about 2000 one-millisecond polls; after that each remaining poll
    ''' calls Abort.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim lngCount As Long = 0
        Try
            ' Clear runs before the disposing flag is set, because Clear sends nothing once that
            ' flag is on.
            Clear()
            ' Setting this flag ends the LocationQuery and Print loops and makes SendCommand
            ' return False.
            mbolDisposing = True
            If Not IsNothing(objPrintThread) Then
                While objPrintThread.IsAlive
                    Application.DoEvents()
                    Thread.Sleep(1)
                    lngCount += 1
                    If lngCount >= 2000 Then
                        objPrintThread.Abort()
                    End If
                End While
            End If
            If Not IsNothing(objLocationQueryThread) Then
                While objLocationQueryThread.IsAlive
                    Application.DoEvents()
                    Thread.Sleep(1)
                    lngCount += 1
                    If lngCount >= 2000 Then
                        objLocationQueryThread.Abort()
                    End If
                End While
            End If
        Catch ex As Exception
        Finally
            ' The thread fields are cleared even if a wait throws, so later SendCommand calls fail
            ' their lock instead of using a stopped thread.
            objPrintThread = Nothing
            objLocationQueryThread = Nothing
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the screen-clear command, the same command that ends the setup sequence, unless
    ''' refresh is on hold or disposal has begun.
    ''' </summary>
    Public Overrides Sub Clear()
        Try
            If Not HoldRefresh And Not mbolDisposing Then
                'Clear
                SendCommand(Chr(136) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Down, Left, Right and Up shift the text origin by one cell, then clear and redraw. Print
    ''' sends Row and Column as single characters, so they must stay within character range.
    ''' </summary>
    Public Overrides Sub Down()
        Try
            Row += 1
            Clear()
            Refresh()
        Catch

        End Try
    End Sub

    Public Overrides Sub Left()
        Try
            Column -= 1
            Clear()
            Refresh()
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Always reports that negative counter values are supported.
    ''' </summary>
    Friend ReadOnly Property NegativeLocation() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Sets the counter on the device. The displayed value is stored, divided by the compensation
    ''' factor when that is enabled, and sent as four bytes, most significant first, to the main or
    ''' lateral counter. For example, 32.8 feet is sent as about 9.997. Nothing is sent if the value
    ''' is unchanged, and send failures are not reported.
    ''' </summary>
    Public Overrides Property Location() As Single
        Set(ByVal value As Single)
            Try
                If msngLocation <> value And Not mbolDisposing Then

                    msngLocation = value

                    If Not IsNothing(mobjCompensation) Then
                        If mobjCompensation.Enabled = True Then
                            value /= mobjCompensation.Value
                        End If
                    End If

                    Dim mydata() As Byte
                    mydata = System.BitConverter.GetBytes(value)

                    If mobjLateral.Enabled AndAlso mobjLateral.Value Then
                        SendCommand(Chr(54) & Chr(2) & Chr(4) & Chr(0) & Chr(mydata(3)) & Chr(mydata(2)) _
                                        & Chr(mydata(1)) & Chr(mydata(0)), 1, False)
                    Else
                        SendCommand(Chr(48) & Chr(2) & Chr(4) & Chr(0) & Chr(mydata(3)) & Chr(mydata(2)) _
                                        & Chr(mydata(1)) & Chr(mydata(0)), 1, False)
                    End If

                    RaiseEvent LocationChanged()
                End If
            Catch

            End Try
        End Set
        Get
            Return msngLocation
        End Get
    End Property

    ''' <summary>
    ''' Changing the style flips ShowDynamicLabels on every data row, but only when the Labels flag
    ''' itself changes. The location is then redrawn unless the style is FootageOnly.
    ''' </summary>
    Public Overrides Property Style() As IGOB.OverlayStyle
        Set(ByVal Value As IGOB.OverlayStyle)
            Dim bolLabels As Boolean = False, bolLabeled As Boolean = False
            Dim objData As IDataRow = Nothing
            Try
                If menuStyle <> Value Then
                    'Check for Labels setting change and set all labels to either
                    'hidden or showing
                    bolLabels = (menuStyle And IGOB.OverlayStyle.Labels) = _
                                                            IGOB.OverlayStyle.Labels
                    menuStyle = Value
                    If (menuStyle And IGOB.OverlayStyle.Labels) = IGOB.OverlayStyle.Labels Then
                        If Not bolLabels Then
                            For Each objData In mobjData
                                objData.ShowDynamicLabels = True
                            Next
                        End If
                    Else
                        If bolLabels Then
                            For Each objData In mobjData
                                objData.ShowDynamicLabels = False
                            Next
                        End If
                    End If
                    If (menuStyle And IGOB.OverlayStyle.FootageOnly) <> _
                    IGOB.OverlayStyle.FootageOnly Then
                        Refresh(IDataRow.ValueType.Location, False)
                    End If
                End If
            Catch ex As Threading.ThreadAbortException
                ' Cancels a pending abort so the calling thread keeps running after the style
                ' change.
                Threading.Thread.ResetAbort()
            Catch ex As Exception
            End Try
        End Set
        Get
            Return MyBase.Style
        End Get
    End Property

    ''' <summary>
    ''' Stores a counter value read from the device. It converts to displayed units, rounds to one
    ''' decimal and raises LocationChanged only on a real change; for example, 10 with compensation
    ''' gives 32.8. Unlike Location, it writes nothing back to the port.
    ''' </summary>
    Protected Friend WriteOnly Property SetLocation() As Single

        Set(ByVal value As Single)
            If Not IsNothing(mobjCompensation) Then
                If mobjCompensation.Enabled = True Then
                    value *= mobjCompensation.Value
                End If
            End If
            value = Math.Round(value, 1)
            If msngLocation <> value And Not mbolDisposing Then
                msngLocation = value

                RaiseEvent LocationChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Always returns an empty string, so no color prefix is produced.
    ''' </summary>
    Private Function GetColorString(Optional ByVal bolFootageString As Boolean = False) As String
        Return ""
    End Function

    ''' <summary>
    ''' Body of the print thread. objData is a Collection with the keys TYPE and STARTROW; a missing
    ''' key leaves its default. It draws either the title, the data rows with an optional counter
    ''' label, or, for location and clock types, only the counter mode commands. Each path exits
    ''' after one pass.
    ''' </summary>
    Private Sub Print(ByVal objData As Object)
        ' Shared across print threads. Only one pass draws at a time, and others spin with
        ' DoEvents until it clears.
        Static bolWorking As Boolean
        Static enuLastStyle As IGOB.OverlayStyle = IGOB.OverlayStyle.None

        Dim bolDefault As Boolean
        Dim objRow As DataRow = Nothing
        Dim intScrollCount As Integer = 1
        Dim strString As String = ""
        Dim vType As IDataRow.ValueType = IDataRow.ValueType.Normal
        Dim intStartRow As Integer = 0
        Dim bolLocation As Boolean = False
        Dim bolRTC As Boolean = False
        Dim intRow As Integer

        bolDefault = False

        Try
            While mbolDisposing = False
                If bolWorking Or HoldRefresh Then
                    Application.DoEvents()
                Else
                    ' bolDefault marks that this call took the guard, so only this call releases
                    ' it in Finally.
                    bolWorking = True
                    bolDefault = True
                    If Not IsNothing(objData) Then
                        Try
                            With CType(objData, Collection)
                                Try
                                    vType = CType(.Item("TYPE"), Integer)
                                Catch Exception1 As Exception
                                End Try
                                Try
                                    intStartRow = CType(.Item("STARTROW"), Integer)
                                Catch Exception1 As Exception
                                End Try
                            End With
                            bolLocation = (vType = IDataRow.ValueType.Location)
                            bolRTC = (vType = IDataRow.ValueType.RealTimeClock)
                        Catch Exception1 As Exception
                        End Try
                    End If

                    ' Title mode renders the title through a temporary data row to get its display
                    ' text, then removes the row. HoldRefresh is on during that, so adding the row
                    ' does not start another refresh.
                    If (Me.Style And IGOB.OverlayStyle.TitleOnly) = _
                    IGOB.OverlayStyle.TitleOnly And Not bolLocation And Not bolRTC Then
                        Dim strRowString As String = ""
                        Dim strColor As String = ""
                        Dim intColumn As Integer = 0, intRowTitle As Integer = 0

                        HoldRefresh = True
                        objRow = mobjData.Add(mobjTitle.Text)
                        strString = objRow.DisplayableData
                        strColor = objRow.ColorString
                        mobjData.Remove(objRow)
                        objRow = Nothing
                        HoldRefresh = False
                        intRowTitle = +strString.Split(CType(vbCrLf, Char)).GetUpperBound(0)

                        ' Vertical placement counts lines from the upper bound. For example, on 16
                        ' rows a 3-line title gives 16/2 − 2 = 6 for Middle and 16 − 1 − 2 = 13
                        ' for Bottom, and the result is clamped at 0.
                        Select Case True
                            Case (mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle
                                intRowTitle = CInt((CType(mobjFonts.ActiveFont, IFont).Rows / 2) - intRowTitle)
                            Case (mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom
                                intRowTitle = CType(mobjFonts.ActiveFont, IFont).Rows - 1 - intRowTitle
                            Case Else
                                intRowTitle = 0
                        End Select

                        If intRowTitle < 0 Then intRowTitle = 0

                        ' Horizontal anchor on the 44-column font: Center gives column 22, and
                        ' each line then starts at 22 minus half its length, so a 10-character
                        ' line starts at 17. Right gives column 44, and each line starts at 44
                        ' minus its length.
                        Select Case True
                            Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                                intColumn = CInt(CType(mobjFonts.ActiveFont, IFont).Columns / 2)
                            Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                                intColumn = CType(mobjFonts.ActiveFont, IFont).Columns
                        End Select
                        If intColumn < 0 Then intColumn = 0
                        If strColor.Length > 0 Then
                            SendCommand(strColor, 3, False)
                        End If
                        intScrollCount = 0
                        ' Each title line is placed with a cursor command that carries the column
                        ' and the row plus 2. Its text is sent unframed with no acknowledgement
                        ' awaited.
                        For Each strRowString In strString.Split(CType(vbCrLf, Char))
                            If intColumn > 0 Then
                                Select Case True
                                    Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                                        SendCommand(Chr(98) & Chr(2) & Chr(2) & Chr(0) & _
                                                    Chr(Math.Max(0, CInt(intColumn - (strRowString.Length / 2)))) & _
                                                    Chr(intRowTitle + intScrollCount + 2), _
                                                    1, False, "")
                                    Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right

                                        SendCommand(Chr(98) & Chr(2) & Chr(2) & Chr(0) & _
                                                    Chr(Math.Max(0, intColumn - strRowString.Length)) & Chr(intRowTitle + intScrollCount + 2), _
                                                    1, False, "")
                                    Case Else

                                        SendCommand(Chr(98) & Chr(2) & Chr(2) & Chr(0) & _
                                                    Chr(intColumn) & Chr(intRowTitle + intScrollCount + 2), _
                                                    1, False, "")
                                End Select
                            Else
                                SendCommand(Chr(98) & Chr(2) & Chr(2) & Chr(0) & Chr(0) & _
                                            Chr(intRowTitle + intScrollCount + 2), 1, False, "")
                            End If
                            SendCommand(Chr(134) & Chr(0) & Chr(0) & Chr(0), 1, False, "")

                            SendCommand(strRowString, 0, False, "", True)

                            intScrollCount += 1

                        Next
                        Exit Sub
                    End If

                    ' Data mode. When the Labels flag has changed since the last pass, a counter
                    ' command is sent first, unless the style is FootageOnly.
                    If bolLocation = False And bolRTC = False Then


                        If (enuLastStyle And IGOB.OverlayStyle.Labels) <> _
                        (Style And IGOB.OverlayStyle.Labels) Then
                            If Not (Style And IGOB.OverlayStyle.FootageOnly) = _
                            IGOB.OverlayStyle.FootageOnly Then
                                SendCommand(Chr(49) & Chr(0) & Chr(0) & Chr(0), 1, _
                                                False, "")
                            End If
                        End If

                        ' Rows are placed at the origin row plus 3. The first line goes at that
                        ' row, and each later line at one row further, since the count starts at
                        ' 1.
                        intRow = Row
                        strString = mobjData.PageData(intRow, mobjPages.Page, mobjPages.SetCount)

                        SendCommand(Chr(98) & Chr(2) & Chr(2) & Chr(0) & Chr(Column) _
                                    & Chr(intRow + 3), 1, False, "")
                        While strString.IndexOf(vbCrLf) >= 0

                            SendCommand(Chr(134) & Chr(0) & Chr(0) & Chr(0), 1, False, "")

                            SendCommand(strString.Substring(0, strString.IndexOf(vbCrLf)), _
                                        0, False, "", True)

                            SendCommand(Chr(98) & Chr(2) & Chr(2) & Chr(0) & Chr(Column) _
                                        & Chr(intRow + intScrollCount + 3), 1, False, "")

                            ' The text is cut after each line break, and any text after the last
                            ' break is sent at the end.
                            strString = strString.Substring(strString.IndexOf(vbCrLf) + vbCrLf.Length)
                            intScrollCount += 1

                        End While
                        If strString.Length > 0 Then
                            SendCommand(Chr(134) & Chr(0) & Chr(0) & Chr(0), 1, False, "")
                            SendCommand(strString, 0, False, "", True)
                        End If

                        ' Waits for the port to finish sending the text before positioning the
                        ' counter.
                        While mobjPort.BytesToWrite > 0
                            Application.DoEvents()
                        End While

                        If (Me.Style And IGOB.OverlayStyle.FootageOnly) = _
                        IGOB.OverlayStyle.FootageOnly Then

                            ' intX is the length of the label just written: 12 for "Lat Meters: ",
                            ' 8 for "Meters: ", 10 for "Lat Feet: " and 6 for "Feet: ". The
                            ' counter is then placed directly after the label.
                            Dim intX As Integer = 0
                            If (Me.Style And IGOB.OverlayStyle.Labels) = _
                            IGOB.OverlayStyle.Labels Then
                                SendCommand(Chr(98) & Chr(2) & Chr(2) & Chr(0) & _
                                            Chr(Column) & Chr(intRow + intScrollCount + 3), _
                                            1, False, "")
                                Select Case Me.Units
                                    Case IGOB.UnitTypes.Metric
                                        If mobjLateral.Value Then
                                            intX = 12
                                            SendCommand("Lat Meters: ", _
                                                        0, False, "", True)
                                        Else
                                            intX = 8
                                            SendCommand("Meters: ", _
                                                        0, False, "", True)
                                        End If
                                    Case Else
                                        If mobjLateral.Value Then
                                            intX = 10
                                            SendCommand("Lat Feet: ", _
                                                        0, False, "", True)
                                        Else
                                            intX = 6
                                            SendCommand("Feet: ", _
                                                        0, False, "", True)
                                        End If
                                End Select
                            End If
                            ' Positions whichever counter is active, lateral or main, on the line
                            ' after the data text.
                            If mobjLateral.Enabled _
                                AndAlso mobjLateral.Value Then

                                SendCommand(Chr(56) & Chr(2) & Chr(2) & Chr(0) & _
                                            Chr(Column + intX) & Chr(intRow + intScrollCount + 3), _
                                            1, False, "")
                            Else
                                SendCommand(Chr(50) & Chr(2) & Chr(2) & Chr(0) & _
                                            Chr(Column + intX) & Chr(intRow + intScrollCount + 3), _
                                            1, False, "")
                            End If
                        End If


                        ' When the Labels flag has changed and the style is FootageOnly, a plain
                        ' command is sent for the active counter.
                        If (enuLastStyle And IGOB.OverlayStyle.Labels) <> _
                        (Style And IGOB.OverlayStyle.Labels) Then
                            If (Style And IGOB.OverlayStyle.FootageOnly) = _
                            IGOB.OverlayStyle.FootageOnly Then
                                If mobjLateral.Enabled _
                                    AndAlso mobjLateral.Value Then

                                    SendCommand(Chr(54) & Chr(0) & Chr(0) & Chr(0), 1, False)
                                Else

                                    SendCommand(Chr(48) & Chr(0) & Chr(0) & Chr(0), 1, False)
                                End If
                            End If
                        End If
                        ' Remembered so the next pass can tell whether the Labels flag changed.
                        enuLastStyle = Me.Style

                        Exit Sub

                    Else
                        ' Location and clock types draw no text. They only send a command for the
                        ' active counter when the Labels flag has changed, and the command depends
                        ' on whether the style is FootageOnly.
                        If (enuLastStyle And IGOB.OverlayStyle.Labels) <> _
                        (Style And IGOB.OverlayStyle.Labels) Then
                            If (Me.Style And IGOB.OverlayStyle.FootageOnly) = _
                            IGOB.OverlayStyle.FootageOnly Then
                                If mobjLateral.Enabled _
                                    AndAlso mobjLateral.Value Then

                                    SendCommand(Chr(54) & Chr(0) & Chr(0) & Chr(0), 1, False)
                                Else
                                    SendCommand(Chr(48) & Chr(0) & Chr(0) & Chr(0), 1, False)
                                End If
                            Else
                                If mobjLateral.Enabled _
                                    AndAlso mobjLateral.Value Then

                                    SendCommand(Chr(55) & Chr(0) & Chr(0) & Chr(0), 1, False)
                                Else

                                    SendCommand(Chr(49) & Chr(0) & Chr(0) & Chr(0), 1, False)
                                End If

                            End If

                        End If
                        enuLastStyle = Me.Style
                        Exit Sub
                    End If
                End If
            End While

        Catch ex As Exception
            ' After an error the port is flushed and then closed and reopened under the send lock,
            ' so no command is in progress while it resets.
            Try
                mobjPort.BaseStream.Flush()
            Catch exFlush As Exception

            End Try

            If Not IsNothing(mobjPort) Then
                Try
                    SyncLock objLocationQueryThread
                        mobjPort.Close()
                        mobjPort.Open()
                    End SyncLock
                Catch exReopen As Exception
                End Try
            End If
        Finally
            If bolDefault Then
                bolWorking = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Starts a new print pass. It first waits for the previous print thread, aborting it after
    ''' every 2000 polls, then starts Print with the value type and start row. With Syncronize, it
    ''' also waits for the new pass and for the port's output buffer to empty.
    ''' </summary>
    Public Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = _
                                 IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Dim intRow As Integer
        Dim intCount As Long = 0
        Try
            If Not HoldRefresh And Not mbolDisposing Then
                'Cancel any running print threads
                If IsNothing(objPrintThread) Then
                    'Otherwise spawn a new print thread 
                    objPrintThread = _
                        New System.Threading.Thread(AddressOf Print)
                End If
                intCount = 0
                While objPrintThread.IsAlive
                    Application.DoEvents()
                    Thread.Sleep(1)
                    intCount += 1
                    If intCount >= 2000 Then
                        objPrintThread.Abort()
                        intCount = 0
                    End If
                End While
                ' A thread can be started only once, so every refresh needs a fresh Thread object.
                objPrintThread = Nothing
                objPrintThread = _
                    New System.Threading.Thread(AddressOf Print)

                Dim objData As New Collection
                objData.Add(TypeOnly, "TYPE", , )
                intRow = Me.Row
                Dim strString As String = _
                        mobjData.PageData(intRow, mobjPages.Page, mobjPages.SetCount)
                objData.Add(intRow, "STARTROW", , )
                objPrintThread.Start(objData)
                If Syncronize Then
                    intCount = 0
                    While objPrintThread.IsAlive
                        Application.DoEvents()
                        Thread.Sleep(1)
                        intCount += 1
                        If intCount >= 2000 Then
                            objPrintThread.Abort()
                            intCount = 0
                        End If
                    End While
                    Do
                        Application.DoEvents()
                        Thread.Sleep(1)
                    Loop While mobjPort.BytesToWrite > 0
                End If
            End If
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

    ''' <summary>
    ''' The mode is only stored; nothing is sent to the device.
    ''' </summary>
    Public Overrides Property Mode() As IGOB.OverlayMode
        Set(ByVal value As IGOB.OverlayMode)
            If menuMode <> value Then
                menuMode = value
            End If
        End Set
        Get
            Return menuMode
        End Get
    End Property

    ''' <summary>
    ''' Not supported by this device. The setter ignores values, and both this property and
    ''' WhitenessLevel always read 0.
    ''' </summary>
    Public Overrides Property BlacknessLevel() As Integer
        Set(ByVal Value As Integer)

        End Set
        Get
            Return 0
        End Get
    End Property

    Public Overrides Property WhitenessLevel() As Integer
        Set(ByVal Value As Integer)

        End Set
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Stores the flag and sends one of two framed text commands, unless disposal has begun. The
    ''' stored value changes even if the send fails.
    ''' </summary>
    Public Overrides Property Reverse() As Boolean
        Set(ByVal value As Boolean)
            bolReverse = value

            If Not mbolDisposing Then
                If bolReverse Then
                    SendCommand("{HD}", 3, False)
                Else
                    SendCommand("{HU}", 3, False)
                End If

            End If

        End Set
        Get
            Return bolReverse
        End Get
    End Property
End Class
