' Drives an overlay device on a serial port: the overlay test reconfigures and reopens the port,
' reads a version reply to set up one font, then starts a background thread that keeps polling
' location, inclination and grout readings. Commands use two handshakes: a third-level command
' sends byte 3, waits for a byte-13 reply, sends the first command character, waits for 13 again,
' then sends the rest; a second-level command sends byte 22 and, on a 13 reply, the whole command.
' Port writes are wrapped in SyncLock on the polling thread object, so it must exist before any
' locked write. Screen output runs on a print thread that Refresh starts, passing the value type
' and start row in a Collection. mbolDisposing stops the loops and blocks most writes once Dispose
' begins.
Option Strict Off
Option Explicit On

Imports System.IO.Ports

<Runtime.InteropServices.ComSourceInterfaces(GetType(ILocationChanged))> _
<Runtime.InteropServices.Guid("F04A22EC-2939-467f-836C-C66E303D3B08")> _
<Runtime.InteropServices.ComVisible(True)> Public Class VL3000
    Inherits GOB

#Region " Private Types "

    ''' <summary>
    ''' Each member is a distinct power of two, so values can be combined with Or and tested with
    ''' And.
    ''' </summary>
    <Flags()> Private Enum State As Integer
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

#End Region

#Region " Ports and Properties "

    ''' <summary>
    ''' Raised by the Location setter and by SetLocation, and only when the stored value actually
    ''' changes.
    ''' </summary>
    Public Event LocationChanged As LocationChangedDelegate
    Public Event CarrierLost As CarrierLostDelegate

    ''' <summary>
    ''' CTS changes are ignored. Other pin events pause 10 ms before CDHolding is read, and
    ''' CarrierLost fires only while the port is open, carrier detect is not held and the object is
    ''' not disposing. Any exception is swallowed, so nothing propagates back to the port's event
    ''' thread.
    ''' </summary>
    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        Try
            If e.EventType <> SerialPinChange.CtsChanged Then
                System.Threading.Thread.Sleep(10)
                If e.EventType = SerialPinChange.CDChanged Then
                    If mobjPort.IsOpen AndAlso Not mobjPort.CDHolding AndAlso Not mbolDisposing Then
                        RaiseEvent CarrierLost()
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region " Data Request "

    ''' <summary>
    ''' Supplies values that mobjData asks for. Location is formatted with "0000.0 ", so 12.34
    ''' becomes "0012.3 " with a trailing space. RealTimeClock leaves strData as the caller passed
    ''' it, and any other type gets an empty string.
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

#Region " Non-Inherited Functions and Subroutines "

    ''' <summary>
    ''' Dispose runs first so the print and polling threads are stopped before the base object is
    ''' released.
    ''' </summary>
    Public Overrides Sub ReleaseObject()
        Dispose()
        MyBase.ReleaseObject()
    End Sub

    ''' <summary>
    ''' Reports VL3000 only while the port is open and falls back to the base type otherwise. Any
    ''' exception, such as mobjPort being Nothing, yields None.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As IGOB.OverlayTypes
        Get
            Try
                If mobjPort.IsOpen Then
                    Return IGOB.OverlayTypes.VL3000
                Else
                    Return MyBase.Type
                End If
            Catch ex As Exception
                Return IGOB.OverlayTypes.None
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Packs the foreground color into the high four bits and the background into the low four bits
    ''' of one character. A foreground enum value of 2 with a background of 0 gives 2*16 Or 0 = 32,
    ''' returned as Chr(32). Colors outside each accepted list fall back to White in front and
    ''' Transparent behind. On an exception it returns "", so callers then send Chr(28) alone.
    ''' </summary>
    Private Function ColorString() As String
        Dim intColor As Integer = 0
        Dim enuForeColor As IDataRow.DataColor = IDataRow.DataColor.White
        Dim enuBackColor As IDataRow.DataColor = IDataRow.DataColor.Transparent

        Try
            ColorGet(enuForeColor, enuBackColor)
            Select Case enuForeColor
                Case IDataRow.DataColor.Black, IDataRow.DataColor.Red, IDataRow.DataColor.Green, _
                        IDataRow.DataColor.Yellow, IDataRow.DataColor.Blue, IDataRow.DataColor.Fuchsia, IDataRow.DataColor.Aqua, _
                        IDataRow.DataColor.Transparent, IDataRow.DataColor.Shadow
                    intColor = CInt(enuForeColor) * 16
                Case Else
                    intColor = CInt(IDataRow.DataColor.White) * 16
            End Select
            Select Case enuBackColor
                Case IDataRow.DataColor.Black, IDataRow.DataColor.Red, IDataRow.DataColor.Green, _
                        IDataRow.DataColor.Yellow, IDataRow.DataColor.Blue, IDataRow.DataColor.Fuchsia, IDataRow.DataColor.Aqua, _
                        IDataRow.DataColor.White, IDataRow.DataColor.Shadow
                    intColor = intColor Or CInt(enuBackColor)
                Case Else
                    intColor = intColor Or CInt(IDataRow.DataColor.Transparent)
            End Select
            Return Chr(intColor)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Sends a third-level command under the port lock and returns True once the whole command is
    ''' written; when bolRetVal is set, it also needs a full reply of intReceiveBytes characters.
    ''' Example: Chr(48) &amp; Chr(1) with 9 expected bytes writes byte 3 and waits for 13, writes
    ''' byte 48 and waits for 13, writes byte 1, then waits up to 2 s for 9 bytes and returns the
    ''' first 9 characters in strRetVal. Any timeout, wrong acknowledgement or exception returns
    ''' False.
    ''' </summary>
    Private Function SendThirdLevelCommand(ByVal Command As String, ByVal intReceiveBytes As Integer, _
            ByVal bolRetVal As Boolean, Optional ByRef strRetVal As String = "") As Boolean
        Dim bolOK As Boolean = False, intIndex As Integer
        Dim chrData(1024) As Char, datStart As DateTime = Nothing

        ' strRetVal is emptied before anything else, so a failed call never leaves an earlier
        ' reply in the caller's variable.
        chrData.Initialize()
        strRetVal = ""
        Try
            If mobjPort.IsOpen And Not mbolDisposing Then
                SyncLock objLocationQueryThread
                    mobjPort.Write(Chr(3))
                    datStart = Now

                    ' Waits for at least one byte or 2 seconds. DoEvents keeps the message loop
                    ' running when the call comes from the UI thread.
                    Do Until mobjPort.BytesToRead >= 1 Or (Now - datStart).TotalSeconds >= 2
                        System.Windows.Forms.Application.DoEvents()
                    Loop

                    ' The buffer is cleared before each read. If nothing arrived in time, Read
                    ' copies no bytes, chrData(0) stays Nul and the test for 13 fails.
                    Array.Clear(chrData, 0, 1023)
                    mobjPort.Read(chrData, 0, mobjPort.BytesToRead)
                    If Asc(chrData(0)) = 13 Then bolOK = True

                    If bolOK Then
                        bolOK = False
                        ' Only the first command character is sent before the second
                        ' acknowledgement is awaited.
                        mobjPort.Write(Command.Substring(0, 1))
                        datStart = Now
                        Do Until mobjPort.BytesToRead >= 1 Or (Now - datStart).TotalSeconds >= 2
                            System.Windows.Forms.Application.DoEvents()
                        Loop

                        Array.Clear(chrData, 0, 1023)
                        mobjPort.Read(chrData, 0, mobjPort.BytesToRead)
                        If Asc(chrData(0)) = 13 Then bolOK = True

                        If bolOK Then
                            ' The remaining characters are written one at a time with no
                            ' acknowledgement between them.
                            For intIndex = 1 To Command.Length - 1
                                mobjPort.Write(Command.Substring(intIndex, 1))
                            Next intIndex

                            If bolRetVal Then
                                ' The threshold is set to the expected reply length, and the wait
                                ' loop compares BytesToRead against it.
                                mobjPort.ReceivedBytesThreshold = intReceiveBytes
                                datStart = Now
                                Do Until mobjPort.BytesToRead >= mobjPort.ReceivedBytesThreshold Or (Now - _
                                        datStart).TotalSeconds >= 2
                                    System.Windows.Forms.Application.DoEvents()
                                Loop
                                Array.Clear(chrData, 0, 1023)
                                If mobjPort.Read(chrData, 0, mobjPort.BytesToRead) < mobjPort.ReceivedBytesThreshold Then Return False
                                strRetVal &= New String(chrData)
                                ' chrData holds 1025 characters, so the joined string is always
                                ' long enough to cut to the requested length. A short reply is
                                ' rejected above.
                                strRetVal = strRetVal.Substring(0, mobjPort.ReceivedBytesThreshold)
                            End If
                            Return True
                        End If
                    End If
                End SyncLock
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Works like the third-level sender but uses lead byte 22 and writes the whole command after a
    ''' single acknowledgement of 13. The reply is appended to strRetval, which is not emptied
    ''' first, and then cut to the threshold length. The calls shown all pass bolRetVal False.
    ''' </summary>
    Private Function SendSecondLevelCommand(ByVal Command As String, ByVal intReceiveBytes As Integer, _
                ByVal bolRetVal As Boolean, Optional ByRef strRetval As String = "") As Boolean
        Dim bolOK As Boolean = False
        Dim chrData(1024) As Char, datStart As DateTime = Nothing

        chrData.Initialize()
        Try
            If mobjPort.IsOpen And Not mbolDisposing Then
                SyncLock objLocationQueryThread
                    mobjPort.Write(Chr(22))
                    datStart = Now
                    Do Until mobjPort.BytesToRead >= 1 Or (Now - datStart).TotalSeconds >= 2
                        System.Windows.Forms.Application.DoEvents()
                    Loop

                    Array.Clear(chrData, 0, 1023)
                    mobjPort.Read(chrData, 0, mobjPort.BytesToRead)
                    If Asc(chrData(0)) = 13 Then bolOK = True

                    If bolOK Then
                        bolOK = False
                        mobjPort.Write(Command)

                        If bolRetVal Then
                            mobjPort.ReceivedBytesThreshold = intReceiveBytes
                            datStart = Now
                            Do Until mobjPort.BytesToRead >= mobjPort.ReceivedBytesThreshold Or (Now - datStart).TotalSeconds >= 2
                                System.Windows.Forms.Application.DoEvents()
                            Loop
                            Array.Clear(chrData, 0, 1023)
                            mobjPort.Read(chrData, 0, mobjPort.BytesToRead)
                            strRetval &= New String(chrData)
                            strRetval = strRetval.Substring(0, mobjPort.ReceivedBytesThreshold)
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
    ''' Acts only when the port is already open; otherwise bolOK stays False and the error outputs
    ''' are left untouched. It closes the port, aborts any polling thread, applies 19200 baud, 8
    ''' data bits, no parity, one stop bit and RTS handshaking, then reopens the port. Each failure
    ''' path sets ErrorType and ErrorText, and an exception reports its message as ErrorType Other.
    ''' </summary>
    Friend Sub VL3000_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As ILocationChanged.ErrorType, ByRef ErrorText As String) Handles MyBase.OverlayTest
        Try
            bolOK = False
            If mobjPort.IsOpen Then
                mobjPort.Close()
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(200)
                If Not IsNothing(objLocationQueryThread) Then objLocationQueryThread.Abort()
                objLocationQueryThread = Nothing
                mobjPort.BaudRate = 19200
                mobjPort.DataBits = 8
                mobjPort.DiscardNull = False
                mobjPort.DtrEnable = True
                mobjPort.Handshake = Handshake.RequestToSend
                mobjPort.Parity = Parity.None
                mobjPort.ReadBufferSize = 1024
                mobjPort.ReadTimeout = 2000
                mobjPort.WriteTimeout = 500
                mobjPort.ReceivedBytesThreshold = 3
                mobjPort.RtsEnable = True
                mobjPort.StopBits = StopBits.One
                mobjPort.Encoding = System.Text.Encoding.Default

                mobjPort.Open()
                System.Windows.Forms.Application.DoEvents()
                If mobjPort.IsOpen Then
                    ' If the BufferTime registry read yields "100", that value is written back.
                    ' The value is then used as the number of milliseconds to sleep after the
                    ' thread object is created.
                    If GenFuncs.GetRegValue("BufferTime", 100) = "100" Then _
                        GenFuncs.SetRegValue("BufferTime", "100")

                    ' The thread object is created but not yet started. SyncLock throws on
                    ' Nothing, so SendThirdLevelCommand needs this object in place before the
                    ' version query can run.
                    objLocationQueryThread = New System.Threading.Thread(AddressOf LocationQuery)
                    System.Threading.Thread.Sleep(GenFuncs.GetRegValue("BufferTime", 100))

                    mobjPort.BaseStream.Flush()
                    ' Get the current version and register if it is a supported version.
                    If SendThirdLevelCommand(Chr(1) & Chr(1), 30, True, mstrVersion) Then
                        If mstrVersion.Length = 30 Then
                            Dim TempFont As Font

                            TempFont = New Font
                            TempFont.SetActive = True
                            TempFont.SetIndex = 0
                            TempFont.SetIsFont = True
                            TempFont.SetIsGraphic = False
                            Me.mobjFonts.Add(TempFont)
                            TempFont.SetColumns = 40
                            ' Mid$ is 1-based, so this reads the 19th reply character. Its
                            ' character code minus 2 gives the row count: a code of 16 gives 14
                            ' rows. The column count is fixed at 40.
                            TempFont.SetRows = CInt(Val(Asc(Mid$(mstrVersion, 19, 1))) - 2)
                            TempFont = Nothing
                            SyncLock objLocationQueryThread
                                ' Byte 18 is written directly, outside the command handshakes, but
                                ' still under the port lock.
                                mobjPort.Write(Chr(18))
                            End SyncLock
                            SendThirdLevelCommand(Chr(96) & Chr(1), -1, False)
                            ' Enabling inclination and grout makes LocationQuery poll them.
                            ' Inclination is limited to -90 through 90.
                            mobjInclination.MaxValue = 90
                            mobjInclination.MinValue = -90
                            mobjInclination.SetEnabled = True
                            mobjGrout.SetEnabled = True
                            mobjPort.BaseStream.Flush()
                            ' Polling starts only after every setup command above has been
                            ' written.
                            objLocationQueryThread.Start()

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
    ''' Writes byte 28 directly. The port and thread checks come first because the lock object must
    ''' not be Nothing.
    ''' </summary>
    Public Sub ToggleCursor()
        Try
            If Not IsNothing(mobjPort) And Not IsNothing(objLocationQueryThread) And Not mbolDisposing Then
                SyncLock objLocationQueryThread
                    mobjPort.Write(Chr(28))
                End SyncLock
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Line One is a single direct byte 21. Lines Two, Three and Four are second-level commands 80,
    ''' 81 and 84 sent without a reply. Exceptions are swallowed.
    ''' </summary>
    Public Sub ToggleStatusLine(ByVal enuStatusLine As StatusLine)
        Try
            Select Case enuStatusLine
                Case StatusLine.One
                    If Not mbolDisposing Then
                        SyncLock objLocationQueryThread
                            mobjPort.Write(Chr(21))
                        End SyncLock
                    End If
                Case StatusLine.Two
                    SendSecondLevelCommand(Chr(80), -1, False)
                Case StatusLine.Three
                    SendSecondLevelCommand(Chr(81), -1, False)
                Case StatusLine.Four
                    SendSecondLevelCommand(Chr(84), -1, False)
            End Select
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region " Inherited Functions and Subroutines "

#Region " Query Loop "

    ''' <summary>
    ''' Body of the polling thread, which runs until mbolDisposing is set. Each pass requests
    ''' location (48,1; 9 bytes), then inclination (48,7; 5 bytes) and grout (48,11; 3 bytes) when
    ''' those are enabled, and sleeps 100 ms after each request. A failed request leaves the
    ''' previous value in place.
    ''' </summary>
    Private Sub LocationQuery()
        Try
            Do Until mbolDisposing
                If Not IsNothing(mobjPort) Then
                    Dim strReturn As String = ""
                    ' Get the location
                    If SendThirdLevelCommand(Chr(48) & Chr(1), 9, True, strReturn) Then
                        ' Replies use a comma as the decimal mark, but Val reads only a period, so
                        ' "0012,500" becomes "0012.500" and then 12.5. The value goes through
                        ' SetLocation, which applies compensation and sends nothing back to the
                        ' device.
                        SetLocation = CSng(Val(strReturn.Replace(",", ".")))
                    End If
                    System.Threading.Thread.Sleep(100)

                    If Not IsNothing(mobjInclination) AndAlso mobjInclination.Enabled Then
                        If SendThirdLevelCommand(Chr(48) & Chr(7), 5, True, strReturn) Then
                            ' A reply containing the text OVR is stored as 0 instead of being
                            ' parsed.
                            If strReturn.IndexOf("OVR") >= 0 Then
                                mobjInclination.SetValue = 0.0F
                            Else
                                mobjInclination.SetValue = CSng(Val(strReturn))
                            End If
                        End If
                        System.Threading.Thread.Sleep(100)
                    End If

                    If Not IsNothing(mobjGrout) AndAlso mobjGrout.Enabled Then
                        If SendThirdLevelCommand(Chr(48) & Chr(11), 3, True, strReturn) Then _
                            mobjGrout.SetValue = CSng(Val(strReturn))
                        System.Threading.Thread.Sleep(100)
                    End If
                End If
            Loop
        Catch ex As Exception

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Clear runs before mbolDisposing is set, because Clear does nothing once the flag is True.
    ''' Setting the flag then ends the polling loop and stops Print from starting new work. The
    ''' method waits for the print thread and then the polling thread, sleeping 1 ms per pass.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim lngIndex As Long = 0
        Try
            Clear()
            mbolDisposing = True
            If Not IsNothing(objPrintThread) Then
                Do Until objPrintThread.IsAlive = False
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                    lngIndex += 1
                    ' lngIndex is not reset between the two waits. Once about 2000 passes in total
                    ' have gone by, each further pass calls Abort on the thread being waited for.
                    If lngIndex >= 2000 Then objPrintThread.Abort()
                Loop
            End If
            If Not IsNothing(objLocationQueryThread) Then
                Do Until objLocationQueryThread.IsAlive = False
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                    lngIndex += 1
                    If lngIndex >= 2000 Then objLocationQueryThread.Abort()
                Loop
            End If
        Catch ex As Exception
        Finally
            ' The thread fields are cleared and the base Dispose runs whether or not the waits
            ' succeeded.
            objPrintThread = Nothing
            objLocationQueryThread = Nothing
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes byte 12 under the port lock while HoldRefresh is True, so Refresh and Print hold off
    ''' during the write. It is skipped if HoldRefresh is already set or the object is disposing.
    ''' The inner Try makes sure HoldRefresh is reset even when the write fails.
    ''' </summary>
    Public Overrides Sub Clear()
        Try
            If Not HoldRefresh And Not mbolDisposing Then
                HoldRefresh = True
                Try
                    SyncLock objLocationQueryThread
                        mobjPort.Write(Chr(12))
                    End SyncLock
                Catch ex As Exception
                End Try

                HoldRefresh = False
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Moves one row down, then clears the screen and redraws at the new position.
    ''' </summary>
    Public Overrides Sub Down()
        Try
            Row += 1
            Clear()
            Refresh()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Moves one column left, then clears the screen and redraws.
    ''' </summary>
    Public Overrides Sub Left()
        Try
            Column -= 1
            Clear()
            Refresh()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' NegativeLocation always reports True.
    ''' </summary>
    Private Const mbolNegativeLocation As Boolean = True
    Friend ReadOnly Property NegativeLocation() As Boolean
        Get
            Return mbolNegativeLocation
        End Get
    End Property

    ''' <summary>
    ''' Starts at -999999, so the first reading or assignment that differs from it is stored and
    ''' raises LocationChanged.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)> Private msngLocation As Single = -999999.0F
    ''' <summary>
    ''' msngLocation holds the compensated value, while the device receives the raw one. The setter
    ''' divides by the compensation, and SetLocation multiplies by it. With compensation 2,
    ''' assigning 10 sends 5, and a device reading of 5 stores 10. A raw 12.5 is sent as Chr(177)
    ''' &amp; "+0012,500", and -3.25 as Chr(177) &amp; "-0003,250".
    ''' </summary>
    Public Overrides Property Location() As Single
        Get
            Return msngLocation
        End Get
        Set(ByVal Value As Single)
            Try
                If msngLocation <> Value And Not mbolDisposing Then
                    msngLocation = Value
                    If Not IsNothing(mobjCompensation) AndAlso mobjCompensation.Enabled Then _
                        Value /= mobjCompensation.Value
                    If Value >= 0 Then
                        SendThirdLevelCommand(Chr(177) & "+" & Value.ToString("0000.000").Replace(".", ","), -1, False)
                    Else
                        SendThirdLevelCommand(Chr(177) & "-" & Math.Abs(Value).ToString("0000.000").Replace(".", ","), -1, False)
                    End If
                    RaiseEvent LocationChanged()
                End If
            Catch ex As Exception

            End Try

        End Set
    End Property

    ''' <summary>
    ''' Called by the polling thread. It applies compensation before comparing, stores the result
    ''' and raises LocationChanged, but sends no command to the device.
    ''' </summary>
    Protected Friend WriteOnly Property SetLocation() As Single
        Set(ByVal Value As Single)
            If Not IsNothing(mobjCompensation) AndAlso mobjCompensation.Enabled Then _
                Value *= mobjCompensation.Value
            If msngLocation <> Value And Not mbolDisposing Then
                msngLocation = Value
                RaiseEvent LocationChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Third-level command 16,1 when Increase is set and 17,1 otherwise, neither expecting a reply.
    ''' </summary>
    Public Sub ChangeShadow(ByVal Increase As Boolean)
        If Increase Then
            SendThirdLevelCommand(Chr(16) & Chr(1), -1, False)
        Else
            SendThirdLevelCommand(Chr(17) & Chr(1), -1, False)
        End If
    End Sub

    ''' <summary>
    ''' Single second-level command 89 with no reply, like ToggleTime (87) and ToggleDate (86)
    ''' below.
    ''' </summary>
    Public Sub ToggleDistance()
        SendSecondLevelCommand(Chr(89), -1, False)
    End Sub

    Public Sub ToggleTime()
        SendSecondLevelCommand(Chr(87), -1, False)
    End Sub

    Public Sub ToggleDate()
        SendSecondLevelCommand(Chr(86), -1, False)
    End Sub

    ''' <summary>
    ''' Runs on the print thread with the Collection built by Refresh. The outer Do executes at most
    ''' once, because both branches end in Exit Do; it serves as an exit target. bolPrint is Static,
    ''' so it persists across calls and lets only one Print write at a time.
    ''' </summary>
    Private Sub Print(ByVal objData As Object)
        Static bolPrint As Boolean
        Dim bolDate As Boolean, bolLocation As Boolean, bolPrinted As Boolean
        Dim datRow As DataRow = Nothing, intIndex As Integer = 1, strData As String = "", enuType As IDataRow.ValueType = IDataRow.ValueType.Normal
        Dim intStartRow As Integer = 0, intRow As Integer

        Try
            Do Until mbolDisposing = True
                ' Wait for the last printing occur.
                Do Until bolPrint = False And HoldRefresh = False
                    System.Windows.Forms.Application.DoEvents()
                Loop
                bolPrint = True
                bolPrinted = True
                ' If there is data to output then...
                If Not IsNothing(objData) Then
                    Dim clcData As Collection

                    Try
                        clcData = CType(objData, Collection)
                        Try
                            ' A missing TYPE or STARTROW key throws inside the lookup and is
                            ' swallowed, leaving Normal and 0.
                            enuType = CType(clcData("TYPE"), IDataRow.ValueType)
                        Catch exType As Exception
                            ' Else to a normal print.
                        End Try

                        Try
                            intStartRow = CType(clcData("STARTROW"), Integer)
                        Catch exStart As Exception
                        End Try

                        clcData = Nothing

                        bolLocation = (enuType = IDataRow.ValueType.Location)
                        bolDate = (enuType = IDataRow.ValueType.RealTimeClock)
                    Catch exCol As Exception
                    End Try
                End If

                ' Title-only output is used unless this is a location or date update.
                If (Me.Style And IGOB.OverlayStyle.TitleOnly) = IGOB.OverlayStyle.TitleOnly And Not bolLocation And Not bolDate Then
                    Dim intLines As Integer, intCenter As Integer, strTitle As String = "", strLine As String = ""

                    intLines = 0
                    intCenter = 0
                    ' Make sure the title is last.
                    HoldRefresh = True
                    ' The title is added as a temporary data row only to get its DisplayableData,
                    ' then removed again. While HoldRefresh is True, Refresh returns without
                    ' starting a print.
                    datRow = CType(mobjData.Add(mobjTitle.Text), DataRow)
                    strData = datRow.DisplayableData
                    mobjData.Remove(datRow)
                    datRow = Nothing
                    HoldRefresh = False

                    ' intLines starts as the number of CR separators, one less than the line
                    ' count. With 14 rows and a three-line title (two CRs), Middle gives 7 - 2 = 5
                    ' and Bottom gives 13 - 2 = 11. Any other position gives 0, and negative
                    ' results are clamped to 0.
                    intLines = strData.Split(Chr(13)).GetUpperBound(0)
                    Select Case True
                        Case (mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle
                            intLines = CInt((CType(mobjFonts.ActiveFont, IFont).Rows / 2) - intLines)
                        Case (mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom
                            intLines = (CType(mobjFonts.ActiveFont, IFont).Rows - 1) - intLines
                        Case Else
                            intLines = 0
                    End Select
                    If intLines < 0 Then intLines = 0

                    ' With 40 columns, Center sets intCenter to 20 and Right sets it to 40. Other
                    ' positions leave it at 0, so lines start in column 0.
                    Select Case True
                        Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                            intCenter = CInt((CType(mobjFonts.ActiveFont, IFont).Columns / 2))
                        Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                            intCenter = CType(mobjFonts.ActiveFont, IFont).Columns
                    End Select
                    If intCenter < 0 Then intCenter = 0

                    ' The cursor and color command is sent before any text, with the color
                    ' character from ColorString.
                    SendThirdLevelCommand(Chr(28) & ColorString(), -1, False)
                    intIndex = 0
                    For Each strTitle In strData.Split(Chr(13))
                        If intCenter > 0 Then
                            Select Case True
                                Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                                    ' Positioning is second-level "S" followed by a row character
                                    ' and a column character. When centering, a 7-character line
                                    ' gives 20 - 3.5 = 16.5, which CInt rounds to the even number
                                    ' 16. When right-aligning, a 10-character line starts at 40 -
                                    ' 10 = 30. Math.Max keeps the column at 0 or above.
                                    SendSecondLevelCommand("S" & CStr(Chr(intLines + intIndex)) & CStr(Chr(Math.Max(0, CInt(intCenter - (strTitle.Length / 2))))), -1, False)
                                Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                                    SendSecondLevelCommand("S" & CStr(Chr(intLines + intIndex)) & CStr(Chr(Math.Max(0, intCenter - strTitle.Length))), -1, False)
                                Case Else
                                    SendSecondLevelCommand("S" & CStr(Chr(intLines + intIndex)) & CStr(Chr(intCenter)), -1, False)
                            End Select
                        Else
                            SendSecondLevelCommand("S" & CStr(Chr(intLines + intIndex)) & CStr(Chr(0)), -1, False)
                        End If

                        SyncLock objLocationQueryThread
                            mobjPort.Write(strTitle)
                        End SyncLock

                        intIndex += 1
                    Next strTitle

                    ' Every title line is already written, so leaving here skips the shared write
                    ' below, which would otherwise send the whole title in strData a second time.
                    Exit Do
                Else
                    SendThirdLevelCommand(Chr(28) & ColorString(), -1, False)

                    ' Normal page output. The cursor is placed at the start row, and each text
                    ' before a vbCrLf is written and followed by positioning for the next row.
                    ' intIndex starts at 1, so the second line goes to intRow + 1. The last line
                    ' has no vbCrLf, so it stays in strData for the shared write below.
                    If Not bolLocation And Not bolDate Then
                        intRow = Me.Row
                        strData = mobjData.PageData(intRow, mobjPages.Page, mobjPages.SetCount)
                        SendSecondLevelCommand("S" & CStr(Chr(intRow)) & CStr(Chr(Me.Column)), -1, False)
                        Do Until strData.IndexOf(vbCrLf) < 0
                            SyncLock objLocationQueryThread
                                mobjPort.Write(strData.Substring(0, strData.IndexOf(vbCrLf)))
                            End SyncLock
                            SendSecondLevelCommand("S" & CStr(Chr(intRow + intIndex)) & CStr(Chr(Me.Column)), -1, False)
                            strData = strData.Substring(strData.IndexOf(vbCrLf) + vbCrLf.Length)
                            intIndex += 1
                        Loop
                    Else
                        ' An update to location or date data.
                        ' If the object does exist and is currently displayed then...
                        If Not IsNothing(mobjData.Row(enuType)) AndAlso mobjData.Row(enuType).Page = mobjPages.Page Then
                            intIndex = intStartRow
                            ' Find the actual start of the data start row.
                            For Each datRow In mobjData
                                If datRow.DataType = enuType Then
                                    SendSecondLevelCommand("S" & CStr(Chr(intIndex)) & CStr(Chr(Column)), -1, False)
                                    strData = datRow.DisplayableData
                                    Exit For
                                Else
                                    If datRow.DisplayableData.IndexOf(vbCrLf) >= 0 Then
                                        intIndex += datRow.DisplayableData.Split(Chr(13)).GetLength(0) - 1
                                    Else
                                        If String.IsNullOrEmpty(datRow.DisplayableData) Then intIndex -= 1
                                    End If
                                    intIndex += 1
                                End If
                            Next datRow
                        End If
                    End If
                End If

                ' Writes any remaining text under the port lock and waits until the transmit
                ' buffer is empty. Emptying strData ends the loop after one pass.
                SyncLock objLocationQueryThread
                    Do Until strData.Length <= 0
                        mobjPort.Write(strData)
                        Do Until mobjPort.BytesToWrite <= 0
                            System.Windows.Forms.Application.DoEvents()
                        Loop
                        strData = ""
                    Loop
                End SyncLock

                Exit Do
            Loop
        Catch ex As Exception
            ' On any failure the port is flushed and, if it is still open, reopened so the next
            ' print starts from a fresh connection.
            Try
                mobjPort.BaseStream.Flush()
            Catch exFlush As Exception
            End Try
            Try
                If Not IsNothing(mobjPort) AndAlso mobjPort.IsOpen AndAlso Not mbolDisposing Then
                    SyncLock objLocationQueryThread
                        mobjPort.Close()
                        mobjPort.Open()
                    End SyncLock
                End If
            Catch exReopen As Exception
            End Try
        Finally
            ' Tell the world the printing is complete.
            If bolPrinted Then bolPrint = False
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while HoldRefresh is set or disposing. It waits for any running print thread,
    ''' but returns at once if the calling thread holds the port lock, because Print needs that lock
    ''' to finish. It then starts a new print thread with TypeOnly and the current row in a
    ''' Collection.
    ''' </summary>
    Public Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Dim intRow As Integer
        Dim clcData As Collection
        Dim strData As String
        Try
            If Not HoldRefresh And Not mbolDisposing Then
                ' On the first call the thread is created but never started, so IsAlive is False
                ' and the wait is skipped.
                If IsNothing(objPrintThread) Then objPrintThread = New System.Threading.Thread(AddressOf Print)
                Do Until objPrintThread.IsAlive = False
                    If System.Threading.Monitor.IsEntered(objLocationQueryThread) Then Exit Sub
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                Loop
                If Not objPrintThread.IsAlive Then
                    objPrintThread = Nothing
                    objPrintThread = New System.Threading.Thread(AddressOf Print)

                    clcData = New Collection
                    clcData.Add(TypeOnly, "TYPE")
                    intRow = Me.Row
                    strData = mobjData.PageData(intRow, mobjPages.Page, mobjPages.SetCount)
                    clcData.Add(intRow, "STARTROW")

                    objPrintThread.Start(clcData)
                End If

                ' When Syncronize is set, the caller blocks until the print thread ends and the
                ' port has sent everything it queued.
                If Syncronize Then
                    Do Until objPrintThread.IsAlive = False
                        System.Windows.Forms.Application.DoEvents()
                        System.Threading.Thread.Sleep(1)
                    Loop
                    Do
                        System.Windows.Forms.Application.DoEvents()
                        System.Threading.Thread.Sleep(1)
                    Loop Until mobjPort.BytesToWrite <= 0
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Moves one column right, then clears the screen and redraws.
    ''' </summary>
    Public Overrides Sub Right()
        Try
            Column += 1
            Clear()
            Refresh()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Moves one row up, then clears the screen and redraws.
    ''' </summary>
    Public Overrides Sub Up()
        Try
            Row -= 1
            Clear()
            Refresh()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Mode only stores and returns the value; nothing is sent to the device.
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
    ''' Always reads 0, and assignments are ignored. WhitenessLevel and Reverse below behave the
    ''' same way with their fixed values.
    ''' </summary>
    Public Overrides Property BlacknessLevel() As Integer
        Get
            Return 0
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    Public Overrides Property WhitenessLevel() As Integer
        Get
            Return 0
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    Public Overrides Property Reverse() As Boolean
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

#End Region

#Region " Private/Shared Variables "

    ''' <summary>
    ''' Values match the cases handled by ToggleStatusLine; any other value sends nothing.
    ''' </summary>
    Public Enum StatusLine As Integer
        One = 1
        Two = 2
        Three = 3
        Four = 4
    End Enum

    <Runtime.InteropServices.ComVisible(False)> Private mintWhite As Integer = 93
    <Runtime.InteropServices.ComVisible(False)> Private mintBlack As Integer = 132
    <Runtime.InteropServices.ComVisible(False)> Private mbolReverse As Boolean = False
    <Runtime.InteropServices.ComVisible(False)> Private menuMode As IGOB.OverlayMode = IGOB.OverlayMode.Font

    ''' <summary>
    ''' Replaced with a new thread on each Refresh that starts printing, and waited on by Dispose.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)> Private objPrintThread As System.Threading.Thread = Nothing
    ''' <summary>
    ''' Besides running LocationQuery, this object is the lock for all port traffic, so it must be
    ''' set before any locked write.
    ''' </summary>
    Private objLocationQueryThread As System.Threading.Thread = Nothing

#End Region

End Class
