' Drives a serial-port overlay device: the OverlayTest handler reopens and configures the port,
' checks for an 18-character status reply containing "F#" or "M#", registers a text font and moves
' into location state. Display commands are built as PREFIX, a command character, an optional
' payload and SUFFIX. SendCommand writes them under a lock on the instance, first discarding
' pending input and, when asked, polling up to two seconds for a reply. Refresh starts Print on a
' background thread with a Collection of TYPE and STARTROW values. Reading Location queries the
' device and parses the distance. Once Dispose sets mbolDisposing, most members stop sending.
Imports System.IO.Ports

'''<exclude/>
<System.Runtime.InteropServices.Guid("446C6C96-09A0-4150-915A-A5F127FC4670")> _
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(ILocationChanged))> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class ProData
    Inherits GOB

    ''' <summary>
    ''' LocationChanged is raised by the Location setter and by SetLocation. CarrierLost is raised
    ''' from PortPinChanged when carrier detect drops while the port is open.
    ''' </summary>
    Public Event LocationChanged As LocationChangedDelegate
    Public Event CarrierLost As CarrierLostDelegate

    ''' <summary>
    ''' menuState becomes Status while the connection test waits for the status reply and Location
    ''' once the test succeeds; it is None from construction.
    ''' </summary>
    Private Enum State As Integer
        None = 0
        Status = 1
        Location = 2
    End Enum

#Region " CONSTANTS "
    ''' <summary>
    ''' Single control characters that make up the command protocol; NULL also replaces each CRLF in
    ''' comment text sent to the device.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private Const NULL As String = Chr(0)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const PREFIX As String = Chr(1)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const DISP_MOVE As String = Chr(2), SPARE As String = Chr(3)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const SUFFIX As String = Chr(4)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const COMMENT_DISP As String = Chr(5), ACK As String = Chr(6)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const INC_INTENSITY As String = Chr(7), CURSOR_LEFT As String = Chr(8)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const DEC_INTENSITY As String = Chr(9), CURSOR_DOWN As String = Chr(10)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const CLEAR_CURSOR_DP As String = Chr(11), CLEAR_CURSOR_HP As String = Chr(12)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const CR As String = Chr(13), NEXT_LED_ITEM As String = Chr(14)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const MH_DISP As String = Chr(15), SET_UNIT_TYPE As String = Chr(19)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const COUNT_U_D As String = Chr(22), DISPLAY_INFO As String = Chr(23)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const SET_DATE As String = Chr(24), SET_TIME As String = Chr(25)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const CLEAR_DISP As String = Chr(26)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const DISABLE_DISTANCE_DISPLAY As String = Chr(27), ENABLE_DISTANCE_DISPLAY As String = Chr(28)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const DEFER_TEXT As String = Chr(29), PRESET_DISTANCE As String = Chr(30)
    <System.Runtime.InteropServices.ComVisible(False)> Private Const REQUEST_DATA_PACKET As String = Chr(31)
#End Region

#Region " VARIABLES "
    ''' <summary>
    ''' mintWhite tracks the intensity level in the 0..16 range that WhitenessLevel steps through;
    ''' mbolReverse only caches the last value given to Reverse.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private msngLocation As Single, mintWhite As Integer, mbolReverse As Boolean, menuState As State
    <System.Runtime.InteropServices.ComVisible(False)> Private menuMode As IGOB.OverlayMode
    ''' <summary>
    ''' Background thread running Print; Refresh and Dispose both wait on it while pumping Windows
    ''' messages.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private objPrintThread As System.Threading.Thread
    ''' <summary>
    ''' Style value last seen by Print, compared there to detect a change in the FootageOnly bit.
    ''' </summary>
    Private menuOldStyle As IGOB.OverlayStyle
#End Region

#Region " CONSTRUCTOR "
    Sub New()
        ' Sentinel start value: SetLocation raises LocationChanged only when the value differs, so
        ' the first parsed reading normally differs from this and raises the event.
        msngLocation = -999999
        ' Starts at the top of the range that WhitenessLevel clamps to, so the first lower setting
        ' steps down from 16.
        mintWhite = 16
        mbolReverse = False
        menuState = State.None
        menuMode = IGOB.OverlayMode.Font
        objPrintThread = Nothing
        menuOldStyle = IGOB.OverlayStyle.None
    End Sub
#End Region

#Region " PROPERTIES "

    ''' <summary>
    ''' Ignores CTS changes. For any other pin event it sleeps 10 ms and then acts only on a
    ''' carrier-detect change: if the port is open, CD is no longer held and the object is not
    ''' disposing, CarrierLost is raised. Any exception is swallowed.
    ''' </summary>
    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        Try
            If e.EventType <> SerialPinChange.CtsChanged Then
                System.Threading.Thread.Sleep(10)
                If e.EventType = SerialPinChange.CDChanged Then
                    If (mobjPort.IsOpen) Then
                        If mobjPort.CDHolding = False Then
                            If mbolDisposing = False Then RaiseEvent CarrierLost()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " DATA_REQUEST "
    ''' <summary>
    ''' Supplies display text for data rows on request. A Location row gets the distance in the
    ''' "0000.0 " pattern with the current culture, e.g. 12.5 gives "0012.5 ". Because the Location
    ''' getter queries the device, each such request causes serial traffic. RealTimeClock leaves
    ''' strData as it was; every other type gets an empty string.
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
#End Region

#Region " EVENTS"
    ''' <summary>
    ''' Disposes this object, which stops the print thread, before the base class releases its own
    ''' resources.
    ''' </summary>
    Public Overrides Sub ReleaseObject()
        Me.Dispose()
        MyBase.ReleaseObject()
    End Sub

    ''' <summary>
    ''' Reports ProData only while the port is open and otherwise the base type; if reading the port
    ''' state throws, it reports None.
    ''' </summary>
    Public Overrides ReadOnly Property Type As IGOB.OverlayTypes
        Get
            Try
                If mobjPort.IsOpen Then
                    Return IGOB.OverlayTypes.ProData
                Else
                    Return MyBase.Type
                End If
            Catch ex As Exception
                Return IGOB.OverlayTypes.None
            End Try
        End Get
    End Property

    ''' <summary>
    ''' After storing the style, turning on FootageOnly removes the Location row from mobjData,
    ''' unless the object is disposing or no such row exists.
    ''' </summary>
    Public Overrides Property Style As IGOB.OverlayStyle
        Get
            Return MyBase.Style
        End Get
        Set(ByVal Value As IGOB.OverlayStyle)
            Dim intLocation As IDataRow = Nothing
            MyBase.Style = Value
            If mbolDisposing = False Then
                If (MyBase.Style And IGOB.OverlayStyle.FootageOnly) = IGOB.OverlayStyle.FootageOnly Then
                    If Not IsNothing(mobjData.Row(IDataRow.ValueType.Location)) Then
                        mobjData.Remove(mobjData.Row(IDataRow.ValueType.Location))
                    End If
                End If
            End If
        End Set
    End Property

#End Region

#Region " PRIVATE_FUNCTIONS "
    ''' <summary>
    ''' Returns False if the port is closed, the object is disposing or anything throws. It returns
    ''' True after the write even when no reply arrived in time. The receive threshold is set to
    ''' intReceiveBytes, or at least 1, and the same value is used as the byte count to wait for.
    ''' </summary>
    Private Function SendCommand(ByVal Command As String, ByVal intReceiveBytes As Integer, ByVal bolRetVal As Boolean, Optional ByRef strRetval As String = "") As Boolean
        Dim chrRetval(1024) As Char, dtmStart As DateTime = Nothing, intRetval As Integer = 0, intLoops As Integer

        chrRetval.Initialize()

        Try
            If mobjPort.IsOpen And Not mbolDisposing Then
                SyncLock Me
                    If intReceiveBytes > 0 Then
                        mobjPort.ReceivedBytesThreshold = intReceiveBytes
                    Else
                        mobjPort.ReceivedBytesThreshold = 1
                    End If
                    Try
                        ' Flush the serial port
                        intLoops = 0
                        ' Discards stale input so that it is not read as the reply. It reads and
                        ' drops whatever is buffered until a read comes back empty, with a cap of
                        ' 10000 passes.
                        Do Until intLoops >= 10000 Or mobjPort.ReadExisting.Length <= 0
                            System.Windows.Forms.Application.DoEvents()
                            intLoops += 1
                        Loop
                    Catch excError1 As Exception
                    End Try

                    ' Send command to port
                    dtmStart = Now()
                    mobjPort.Write(Command)

                    ' Polls until the threshold number of bytes is buffered or two seconds have
                    ' passed since the write. It then reads whatever is available, which can be
                    ' fewer bytes than requested after a timeout.
                    If bolRetVal Then
                        ' Wait for incoming bytes or timeout
                        Do Until (mobjPort.BytesToRead >= mobjPort.ReceivedBytesThreshold) Or (Now() - dtmStart).TotalSeconds >= 2
                            System.Windows.Forms.Application.DoEvents()
                        Loop

                        ' Get return value
                        Array.Clear(chrRetval, 0, 1023)
                        intRetval = mobjPort.BytesToRead
                        mobjPort.Read(chrRetval, 0, mobjPort.BytesToRead)
                        ' Callers pass an empty strRetval, so this gives exactly the intRetval
                        ' characters read; e.g. 18 bytes read give an 18-character string.
                        strRetval = (strRetval & New String(chrRetval)).Substring(0, intRetval)
                    Else
                        ' Give the port a chance to breathe
                        System.Windows.Forms.Application.DoEvents()
                    End If

                    Return True
                End SyncLock
            Else
                Return False
            End If
        Catch exc As Exception
            Return False
        End Try
    End Function
#End Region

#Region " PUBLIC_SUBS_AND_FUNCTIONS "
    ''' <summary>
    ''' Works only if the port is already open. Otherwise nothing happens: bolOK stays False and
    ''' ErrorType and ErrorText are left as they were. The port is closed, reconfigured as 9600
    ''' baud, 8 data bits, no parity, one stop bit, no handshake, with DTR and RTS on and 2-second
    ''' timeouts, and then reopened.
    ''' </summary>
    Friend Sub ProData_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As ILocationChanged.ErrorType, ByRef ErrorText As String) Handles Me.OverlayTest
        Dim strData As String = "", objFont As Font

        Try
            bolOK = False

            If mobjPort.IsOpen Then
                mobjPort.Close()
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(200)

                ' Set port settings
                mobjPort.BaudRate = 9600
                mobjPort.DataBits = 8
                mobjPort.DiscardNull = False
                mobjPort.DtrEnable = True
                mobjPort.Handshake = Handshake.None
                mobjPort.Parity = Parity.None
                mobjPort.ReadBufferSize = 1024
                mobjPort.ReadTimeout = 2000
                mobjPort.WriteTimeout = 2000
                mobjPort.ReceivedBytesThreshold = 3
                mobjPort.RtsEnable = True
                mobjPort.StopBits = StopBits.One
                mobjPort.Encoding = System.Text.Encoding.Default

                ' Open ProData Connection
                mobjPort.Open()
                System.Windows.Forms.Application.DoEvents()

                If mobjPort.IsOpen Then
                    ' Set menu state and request status
                    menuState = State.Status
                    ' The status reply is expected to be exactly 18 characters, so reads wait for
                    ' that many bytes.
                    mobjPort.ReceivedBytesThreshold = 18

                    ' The BufferTime registry value, default 100, is written back when it reads as
                    ' "100" so that the key exists. The test then sleeps that many milliseconds
                    ' before reading the status. A non-numeric value makes CInt throw, which ends
                    ' in ErrorType Other.
                    If GenFuncs.GetRegValue("BufferTime", 100) = "100" Then GenFuncs.SetRegValue("BufferTime", "100")
                    System.Threading.Thread.Sleep(CInt(GenFuncs.GetRegValue("BufferTime", 100)))

                    mobjPort.BaseStream.Flush()
                    SendCommand("", 18, True, strData)

                    ' Only an exact 18-character reply that contains "F#" or "M#" counts as a
                    ' device present.
                    If strData.Length = 18 AndAlso (strData.IndexOf("F#") >= 0 Or strData.IndexOf("M#") >= 0) Then
                        bolOK = True
                        ' Registers one active text font of 28 columns. Its row count comes from
                        ' the ProDataRows registry value when that is numeric, otherwise 9.
                        objFont = New Font
                        objFont.SetActive = True
                        objFont.SetIndex = 0
                        objFont.SetIsFont = True
                        objFont.SetIsGraphic = False
                        mobjFonts.Add(objFont)
                        objFont.SetColumns = 28

                        If GenFuncs.GetRegValue("ProDataRows", "9").Length >= 0 AndAlso IsNumeric(GenFuncs.GetRegValue("ProDataRows", "9")) Then
                            objFont.SetRows = CLng(GenFuncs.GetRegValue("ProDataRows", "9"))
                        Else
                            objFont.SetRows = 9
                        End If

                        objFont = Nothing

                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")
                        SendCommand("", 0, False, "")

                        ' Setting Reverse here also resets mbolReverse before the state switches
                        ' to Location.
                        Reverse = False
                        menuState = State.Location
                    Else
                        ' A wrong-length or unrecognised status reply leaves bolOK False and
                        ' reports a Status error.
                        ErrorType = ILocationChanged.ErrorType.Status
                        ErrorText = "Status not received."
                    End If
                Else
                    ErrorType = ILocationChanged.ErrorType.CommPortError
                    ErrorText = mobjPort.PortName & " is not open."
                End If
            End If
        Catch exc As Exception
            ' Any exception during the test, including registry or port failures, is reported as
            ' Other with the exception message.
            ErrorType = ILocationChanged.ErrorType.Other
            ErrorText = exc.Message
            bolOK = False
        End Try
    End Sub

    ''' <summary>
    ''' Reads an 18-byte packet. If anything arrived, that packet is dropped and a second one is
    ''' read, so the parsed value comes from the newer packet. Only a packet containing "F#" with at
    ''' least 7 characters in front of it is parsed: if the last "F#" is at index 9, characters 2
    ''' through 8 are read as a Single in the invariant culture. Packets with only "M#", or parse
    ''' failures, leave the location unchanged.
    ''' </summary>
    Private Sub LocationQuery()
        Dim strReceive As String = ""

        Try
            ' Query the location
            strReceive = ""
            SendCommand("", 18, True, strReceive)
            If strReceive.Length > 0 Then
                strReceive = ""
                SendCommand("", 18, True, strReceive)
            End If

            ' Parse location
            If strReceive.Length > 0 Then
                If strReceive.LastIndexOf("F#") >= 7 Then
                    strReceive = strReceive.Substring(strReceive.LastIndexOf("F#") - 7, 7)
                    SetLocation = Convert.ToSingle(strReceive, Globalization.CultureInfo.InvariantCulture)
                End If
            End If

        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clear runs before mbolDisposing is set, because Clear does nothing once disposing. Setting
    ''' the flag then stops Print and most sends. The wait loop sleeps 1 ms per pass and calls Abort
    ''' on every pass from the 2000th on, until the thread is no longer alive. The Finally block
    ''' drops the thread and calls the base Dispose even if anything above throws.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        Try
            Dim lngCount As Long = 0

            ' Clean up the object
            Me.Clear()

            ' Signal a shutdown
            mbolDisposing = True

            ' Wait for the print thread to finish
            If Not IsNothing(objPrintThread) Then
                Do While objPrintThread.IsAlive
                    System.Windows.Forms.Application.DoEvents()
                    Threading.Thread.Sleep(1)
                    lngCount += 1&
                    If lngCount >= 2000 Then
                        objPrintThread.Abort()
                    End If
                Loop
            End If

        Catch exc As Exception
        Finally
            objPrintThread = Nothing
            MyBase.Dispose(disposing)
        End Try

    End Sub

    ''' <summary>
    ''' When refresh is not held and the object is not disposing, HoldRefresh is set True and then
    ''' restored to its prior value, which is False on this path.
    ''' </summary>
    Public Overrides Sub Clear()
        Dim bolOld As Boolean = False

        Try
            If Not HoldRefresh And Not mbolDisposing Then
                bolOld = HoldRefresh
                HoldRefresh = True
                HoldRefresh = bolOld
            End If
        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sends the move command with "C". Row is incremented even when disposing or when the send
    ''' fails. Up, Left and Right follow the same pattern with "A", "H" and "D".
    ''' </summary>
    Public Overrides Sub Down()
        Try
            If Not mbolDisposing Then SendCommand(PREFIX & DISP_MOVE & "C" & SUFFIX, 0, False)
            Row += 1
        Catch exc As Exception
        End Try
    End Sub

    Public Overrides Sub Left()
        Try
            If Not mbolDisposing Then SendCommand(PREFIX & DISP_MOVE & "H" & SUFFIX, 0, False)
            Column -= 1
        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each read queries the device first, so it can block for up to about four seconds across two
    ''' reply waits. The setter sends a distance preset: the value is formatted as 0000.0 in the
    ''' invariant culture and the point is dropped. E.g. 12.5 gives "0012.5", then "00125", sent as
    ''' "+00125"; -12.5 is sent as "-00125" and 0 as "00000" with no sign. Unlike SetLocation, it
    ''' raises LocationChanged even when the value is unchanged.
    ''' </summary>
    Public Overrides Property Location() As Single
        Get
            LocationQuery()
            Return msngLocation
        End Get
        Set(ByVal Value As Single)
            Try
                If Not mbolDisposing Then
                    If Value > 0 Then
                        SendCommand(PREFIX & PRESET_DISTANCE & "+" & Value.ToString("0000.0", Globalization.CultureInfo.InvariantCulture).Replace(".", "") & SUFFIX, 0, False)
                    Else
                        SendCommand(PREFIX & PRESET_DISTANCE & Value.ToString("0000.0", Globalization.CultureInfo.InvariantCulture).Replace(".", "") & SUFFIX, 0, False)
                    End If
                    msngLocation = Value
                    RaiseEvent LocationChanged()
                End If
            Catch exc As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Used by LocationQuery to store a parsed reading. It raises LocationChanged only when the
    ''' value actually changes and the object is not disposing.
    ''' </summary>
    Protected Friend WriteOnly Property SetLocation() As Single
        Set(ByVal Value As Single)
            If msngLocation <> Value And Not mbolDisposing Then
                msngLocation = Value
                RaiseEvent LocationChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Runs on objPrintThread. The Static bolBusy is kept per instance and makes a second Print
    ''' wait, pumping messages, while a first one runs or while HoldRefresh is set. bolPrinting
    ''' ensures that only a call that set bolBusy clears it in Finally, so the early exit on
    ''' disposing cannot release another call's claim.
    ''' </summary>
    Private Sub Print(ByVal objData As Object)
        Const intStartRow As Integer = 1
        Static bolBusy As Boolean

        Dim drwRow As DataRow = Nothing, strData As String = "", intValueType As IDataRow.ValueType = IDataRow.ValueType.Normal, intRow As Integer = 0, bolLocation As Boolean = False, bolClock As Boolean = False, bolPrinting As Boolean = False

        Try
            If mbolDisposing Then Exit Sub
            Do While bolBusy Or HoldRefresh : System.Windows.Forms.Application.DoEvents() : Loop
            bolBusy = True
            bolPrinting = True

            ' Check Refresh parameters
            If Not IsNothing(objData) Then
                Try
                    With CType(objData, Collection)
                        Try : intValueType = .Item("TYPE") : Catch exc1 As Exception : End Try
                        Try : intRow = .Item("STARTROW") : Catch exc2 As Exception : End Try
                    End With

                    bolLocation = (intValueType = IDataRow.ValueType.Location)
                    bolClock = (intValueType = IDataRow.ValueType.RealTimeClock)
                Catch exc3 As Exception
                End Try
            End If

            ' Title Only
            If (Me.Style And IGOB.OverlayStyle.TitleOnly) = IGOB.OverlayStyle.TitleOnly And Not bolLocation And Not bolClock Then
                Dim strData1 As String = "", strData2 As String = "", intIndex1 As Integer = 0, intIndex2 As Integer = 0
                HoldRefresh = True
                drwRow = mobjData.Add(mobjTitle.Text)
                strData = drwRow.DisplayableData
                mobjData.Remove(drwRow)
                drwRow = Nothing
                HoldRefresh = False
                SendCommand(PREFIX & COMMENT_DISP & strData.Replace(vbCrLf, NULL) & CURSOR_DOWN & NULL & SUFFIX, 0, False)
                SendCommand("", 0, False, "")
                Exit Sub
            End If

            ' Not Location or Clock, get data
            If Not bolLocation And Not bolClock Then
                ' Takes the page text for the current Row on the current page and set.
                Dim intPageRow As Integer = Row
                strData = mobjData.PageData(intPageRow, mobjPages.Page, mobjPages.SetCount)
            End If

            ' Print Comment
            If strData.Length > 0 Then
                ' Comment text is sent with each CRLF replaced by NULL and ends with a cursor-down
                ' and NULL before SUFFIX.
                SendCommand(PREFIX & COMMENT_DISP & strData.Replace(vbCrLf, NULL) & CURSOR_DOWN & NULL & SUFFIX, 0, False)
                strData = ""
            Else
                SendCommand("", 0, False, "")
            End If

            ' Other commands
            If (menuOldStyle And IGOB.OverlayStyle.FootageOnly) <> (Me.Style And IGOB.OverlayStyle.FootageOnly) Then
                If (Me.Style And IGOB.OverlayStyle.FootageOnly) = IGOB.OverlayStyle.FootageOnly Then
                    SendCommand("", 0, False)
                Else
                    SendCommand(PREFIX & DISABLE_DISTANCE_DISPLAY & SUFFIX, 0, False)
                End If
                menuOldStyle = Me.Style
            Else
                SendCommand(PREFIX & CLEAR_CURSOR_DP & SUFFIX & NULL, 0, False)
            End If

        Catch exc4 As Exception
            ' After any failure the port is flushed and then closed and reopened, each step
            ' ignoring its own errors.
            Try : mobjPort.BaseStream.Flush() : Catch exc5 As Exception : End Try
            Try : mobjPort.Close() : mobjPort.Open() : Catch exc6 As Exception : End Try
        Finally
            If bolPrinting Then bolBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns at once when refresh is held or the object is disposing. While a previous print
    ''' thread is alive, it waits for that thread. It returns instead if the calling thread holds
    ''' the lock on Me, which Print's own SendCommand calls need.
    ''' </summary>
    Public Overloads Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Dim intStartRow As Integer, objParameters As Collection, strData As String

        Try
            If HoldRefresh = True Or mbolDisposing Then Exit Sub
            If Not IsNothing(objPrintThread) Then
                Do While objPrintThread.IsAlive
                    If System.Threading.Monitor.IsEntered(Me) Then Exit Sub
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                Loop
            Else
                objPrintThread = New System.Threading.Thread(AddressOf Print)
            End If

            ' A new print thread is started only for the Normal type, with the current Row as
            ' STARTROW. For any other type the thread is created but not started, so nothing is
            ' printed.
            If Not objPrintThread.IsAlive Then
                objPrintThread = Nothing
                objPrintThread = New System.Threading.Thread(AddressOf Print)
                If TypeOnly = IDataRow.ValueType.Normal Then
                    objParameters = New Collection
                    objParameters.Add(TypeOnly, "TYPE")
                    intStartRow = Row
                    strData = mobjData.PageData(intStartRow, mobjPages.Page, mobjPages.SetCount)
                    objParameters.Add(intStartRow, "STARTROW")
                    objPrintThread.Start(objParameters)
                End If
            End If

            ' With Syncronize, the call blocks until the print thread ends and the serial output
            ' buffer has drained.
            If Syncronize Then
                Do While objPrintThread.IsAlive
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                Loop

                Do
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                Loop While mobjPort.BytesToWrite > 0
            End If

        Catch exc As Exception
        End Try
    End Sub

    Public Overrides Sub Right()
        Try
            If Not mbolDisposing Then SendCommand(PREFIX & DISP_MOVE & "D" & SUFFIX, 0, False)
            Column += 1
        Catch exc As Exception
        End Try
    End Sub

    Public Overrides Sub Up()
        Try
            If Not mbolDisposing Then SendCommand(PREFIX & DISP_MOVE & "A" & SUFFIX, 0, False)
            Row -= 1
        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only stores the mode; no command is sent to the device.
    ''' </summary>
    Public Overrides Property Mode() As IGOB.OverlayMode
        Get
            Return menuMode
        End Get
        Set(ByVal Value As IGOB.OverlayMode)
            If menuMode <> Value Then
                menuMode = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clamps the value to 0..16, then moves one level at a time with 10 ms between steps. Each
    ''' step down sends DEC_INTENSITY, so going from 16 to 12 sends four commands. Disposing stops
    ''' the loop midway and leaves mintWhite at the level reached.
    ''' </summary>
    Public Overrides Property WhitenessLevel() As Integer
        Get
            Return mintWhite
        End Get
        Set(ByVal Value As Integer)

            If Value > 16 Then Value = 16
            If Value < 0 Then Value = 0

            Try
                Do While mintWhite <> Value And Not mbolDisposing
                    If mintWhite > Value Then
                        SendCommand(PREFIX & DEC_INTENSITY & SUFFIX, 0, False)
                        mintWhite -= 1
                    Else
                        SendCommand("", 0, False)
                        mintWhite += 1
                    End If
                    System.Threading.Thread.Sleep(10)
                Loop
            Catch exc As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The flag is stored even while disposing; the device is contacted only when not disposing.
    ''' </summary>
    Public Overrides Property Reverse() As Boolean
        Get
            Return mbolReverse
        End Get
        Set(ByVal Value As Boolean)

            Try
                mbolReverse = Value
                If Not mbolDisposing Then
                    If mbolReverse Then
                        SendCommand("", 0, False)
                    Else
                        SendCommand("", 0, False)
                    End If
                End If
            Catch exc As Exception
            End Try

        End Set
    End Property

#Region " Units "
    ''' <summary>
    ''' Acts only when the unit type actually changes and the object is not disposing; the base
    ''' class keeps the value.
    ''' </summary>
    Public Overrides Property Units() As IGOB.UnitTypes
        Get
            Return MyBase.Units
        End Get
        Set(ByVal Value As IGOB.UnitTypes)
            If MyBase.Units <> Value And Not mbolDisposing Then
                MyBase.Units = Value
                If Value = IGOB.UnitTypes.English Then
                    SendCommand("", 0, False)
                Else
                    SendCommand("", 0, False)
                End If
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Whenever a row's raw data changes and that row is a Location row, it is removed from
    ''' mobjData. Errors are ignored.
    ''' </summary>
    Public Sub RawDataChanged(ByVal Index As Integer) Handles mobjData.RawDataChanged
        Try
            If Not IsNothing(mobjData(Index)) Then
                If mobjData(Index).DataType = IDataRow.ValueType.Location Then mobjData.Remove(Index)
            End If
        Catch exc As Exception
        End Try
    End Sub

#End Region

End Class
