' Drives a text overlay device on a serial port: commands in braces are written to the port, and a
' reply whose second character is "S" counts as accepted. OverlayTest reconfigures and reopens the
' port, checks the device with a status command, registers a 24-column by 11-row font and starts a
' background thread that polls the device's location. Screen output runs on a separate print
' thread started by Refresh, which positions and writes text lines and then sends the current
' location. Both threads send through SendCommand, which locks on the poll thread object so only
' one command and reply is in progress at a time. Setting mbolDisposing stops polling, printing
' and command sending.
Option Explicit On
Option Infer Off

Imports System.IO.Ports
Imports Microsoft.VisualBasic.Strings
Imports System.Threading
Imports Microsoft.VisualBasic

''' <summary>
''' The events declared below are exposed to COM clients through ILocationChanged as the source
''' interface.
''' </summary>
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(ILocationChanged))> _
<System.Runtime.InteropServices.Guid("35842D5D-546F-4f97-B41F-BEB4ADC47DB9")> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class VL2000
    Inherits GOB

#Region " Events "
    ''' <summary>
    ''' Raised by the Location setter and by SetLocation, and only when the stored location actually
    ''' changes.
    ''' </summary>
    Public Event LocationChanged As LocationChangedDelegate
    ''' <summary>
    ''' Raised from PortPinChanged when the carrier detect line drops while the port is open.
    ''' </summary>
    Public Event CarrierLost As CarrierLostDelegate
#End Region

#Region " Local Variables "
    ''' <summary>
    ''' Starts at a value far from any real reading, so the first location set or polled differs
    ''' from it and raises LocationChanged.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private msngLocation As Single = -999999
    <System.Runtime.InteropServices.ComVisible(False)> Private mintWhite As Int32 = 93
    <System.Runtime.InteropServices.ComVisible(False)> Private mintBlack As Int32 = 132
    <System.Runtime.InteropServices.ComVisible(False)> Private mbolReverse As Boolean = False
    ''' <summary>
    ''' Only stored and returned by Mode; nothing here changes device output from it.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private menuMode As IGOB.OverlayMode = IGOB.OverlayMode.Font
    ''' <summary>
    ''' Runs Print; Refresh creates a new thread for each redraw after the previous one has
    ''' finished.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private objPrintThread As Thread = Nothing
    ''' <summary>
    ''' Runs LocationQuery, and is also the lock object SendCommand uses and the object Refresh
    ''' checks with Monitor.IsEntered.
    ''' </summary>
    Private objLocationQueryThread As Thread = Nothing
    ''' <summary>
    ''' Backing field of the Reverse property.
    ''' </summary>
    Private bolReverse As Boolean = False
#End Region

    ''' <summary>
    ''' Any exception while reading the pin state is swallowed so a pin event never escapes into the
    ''' serial port's event thread.
    ''' </summary>
    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        Try
            ' Every pin event except a CTS change waits 10 ms before the carrier state is read.
            If e.EventType <> SerialPinChange.CtsChanged Then Thread.Sleep(10)

            If e.EventType = SerialPinChange.CDChanged AndAlso mobjPort.IsOpen AndAlso Not mobjPort.CDHolding AndAlso Not mbolDisposing Then
                RaiseEvent CarrierLost()
            End If
        Catch ex As Exception

        End Try
    End Sub

#Region " Delegate Events "
    ''' <summary>
    ''' Supplies live text for data rows: a location of 12.3 is formatted as "0012.3 ".
    ''' </summary>
    Private Sub DataRequest(ByRef strData As String, ByVal Type As IDataRow.ValueType) Handles mobjData.DataRequest
        Select Case Type
            Case IDataRow.ValueType.Location
                strData = Location.ToString("0000.0 ")
            ' For the real-time clock case strData is left as the caller passed it.
            Case IDataRow.ValueType.RealTimeClock
            Case Else
                strData = ""
        End Select
    End Sub
#End Region

#Region " Functions "
    Public Overrides Sub ReleaseObject()
        Dispose()
        MyBase.ReleaseObject()
    End Sub

    ''' <summary>
    ''' Reports this overlay type only while the port is open; any exception reading the port state
    ''' gives None.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As IGOB.OverlayTypes
        Get
            Try
                If mobjPort.IsOpen Then Return IGOB.OverlayTypes.VL2000 Else Return MyBase.Type
            Catch ex As Exception
                Return IGOB.OverlayTypes.None
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Writes Command and waits, pumping UI messages, until intReceiveBytes bytes are available or
    ''' 2 seconds pass, then reads whatever has arrived. Returns True only if the port was open, the
    ''' object was not disposing and the second reply character is "S". When bolRetVal is set, the
    ''' payload between the two leading characters and the last one is appended to strRetval.
    ''' </summary>
    Private Function SendCommand(ByVal Command As String, ByVal intReceiveBytes As Int32, ByVal bolRetVal As Boolean, Optional ByRef strRetval As String = "") As Boolean
        Dim bolFoundS As Boolean = False
        Dim dtmDateTime As DateTime = New DateTime
        Dim acResponse(1024) As Char

        acResponse.Initialize()
        Try
            If mobjPort.IsOpen And Not mbolDisposing Then
                SyncLock objLocationQueryThread
                    mobjPort.ReceivedBytesThreshold = intReceiveBytes
                    mobjPort.Write(Command)
                    dtmDateTime = Now
                    ' The timeout is measured with Now, so the wait is at most about 2 s and never
                    ' blocks on a read.
                    While Not (mobjPort.BytesToRead >= mobjPort.ReceivedBytesThreshold Or (Now - dtmDateTime).TotalSeconds >= 2)
                        System.Windows.Forms.Application.DoEvents()
                    End While
                    Array.Clear(acResponse, 0, 1023)
                    mobjPort.Read(acResponse, 0, mobjPort.BytesToRead)
                    ' A short or missing reply leaves this position as the cleared Nul character,
                    ' so the command counts as failed.
                    If CType(acResponse(1), String) = "S" Then bolFoundS = True
                    If bolFoundS Then
                        ' With 9 expected bytes, Substring(2, 6) takes characters 2 to 7; a reply
                        ' whose payload is "012345" yields "012345".
                        If bolRetVal Then strRetval = (strRetval & New String(acResponse)).Substring(2, mobjPort.ReceivedBytesThreshold - 3)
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
    ''' Handles OverlayTest, and only acts when the port is already open. It reopens the port with
    ''' fixed settings and checks the device with a status command. On success it registers the font
    ''' and starts polling. If the port is not open on entry, bolOK stays False and no error is
    ''' filled in.
    ''' </summary>
    Friend Sub VL2000_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As ILocationChanged.ErrorType, ByRef ErrorText As String) Handles Me.OverlayTest
        Dim objFont As Font

        Try
            bolOK = False
            If mobjPort.IsOpen Then
                mobjPort.Close()
                System.Windows.Forms.Application.DoEvents()

                'Ensure processing queue is empty before we start locking it when we do stuff.
                Thread.Sleep(200)
                ' The old poll thread is stopped before the port settings change, so no command is
                ' written while the port is reconfigured.
                If Not IsNothing(objLocationQueryThread) Then objLocationQueryThread.Abort()
                objLocationQueryThread = Nothing

                ' 19200 baud, 8 data bits, odd parity, one stop bit, no handshake, with DTR and
                ' RTS raised.
                mobjPort.BaudRate = 19200
                mobjPort.DataBits = 8
                mobjPort.DiscardNull = False
                mobjPort.DtrEnable = True
                mobjPort.Handshake = Handshake.None
                mobjPort.Parity = Parity.Odd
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
                    ' When BufferTime reads as the default of 100, that value is written back to
                    ' the registry. The stored value is then used as a settle delay in
                    ' milliseconds before the first command.
                    If GenFuncs.GetRegValue("BufferTime", 100) = "100" Then GenFuncs.SetRegValue("BufferTime", "100")
                    ' The thread is only created here; it is started only after the status command
                    ' succeeds.
                    objLocationQueryThread = New Thread(New ThreadStart(AddressOf LocationQuery))
                    Thread.Sleep(CType(GenFuncs.GetRegValue("BufferTime", 100), Integer))
                    mobjPort.BaseStream.Flush()
                    ' "{@}" must come back with the "S" marker within 2 s, or the test fails with
                    ' a Status error and polling is never started.
                    If SendCommand("{@}", 3, False) Then
                        objFont = New Font
                        objFont.SetActive = True
                        objFont.SetIndex = 0
                        objFont.SetIsFont = True
                        objFont.SetIsGraphic = False
                        ' Registers the device's single font, whose grid size (24 columns, 11
                        ' rows) is used by Print for title placement.
                        mobjFonts.Add(objFont, -1)
                        With objFont
                            .SetColumns = 24
                            .SetRows = 11
                        End With

                        objFont = Nothing
                        ' Sets a known reverse state on the device by sending "{HU}".
                        Reverse = False
                        mobjPort.BaseStream.Flush()
                        objLocationQueryThread.Start()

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

#End Region

#Region " Private Functions "
    ''' <summary>
    ''' Values are distinct bits, so several states can be combined in one value.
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

    ''' <summary>
    ''' Poll loop for the location thread; it ends when mbolDisposing is set or when any exception,
    ''' including a thread abort, occurs.
    ''' </summary>
    Private Sub LocationQuery()
        Static bolReceived As Boolean = False

        Try
            While Not mbolDisposing
                If Not IsNothing(mobjPort) Then
                    Dim strPosition As String = ""
                    ' "{I}" expects a 9-byte reply; a payload of "012345" gives Val 12345, and
                    ' 1234.5 is passed to SetLocation.
                    If SendCommand("{I}", 9, True, strPosition) Then SetLocation = CType(Val(strPosition) / 10, Single)

                    Thread.Sleep(100)

                    ' Each enabled inclination or grout object adds another 100 ms, so a cycle
                    ' takes 100 to 300 ms plus the command time.
                    If Not IsNothing(mobjInclination) Then If mobjInclination.Enabled Then Thread.Sleep(100)

                    If Not IsNothing(mobjGrout) Then If mobjGrout.Enabled Then Thread.Sleep(100)
                End If
            End While
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stops both threads before the base dispose runs, waiting with message pumping and aborting a
    ''' thread that does not finish.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim lngTimeout As Long = 0

        Try
            ' The screen is cleared, then this flag is set so the poll loop ends and Print, Refresh
            ' and SendCommand stop issuing commands.
            Clear()
            mbolDisposing = True

            If Not IsNothing(objPrintThread) Then
                While objPrintThread.IsAlive
                    System.Windows.Forms.Application.DoEvents()
                    Thread.Sleep(1)
                    lngTimeout = lngTimeout + 1
                    If lngTimeout >= 2000 Then objPrintThread.Abort()
                End While
            End If

            ' lngTimeout is not reset between the two waits, so both share one budget of 2000
            ' one-millisecond iterations before an abort.
            If Not IsNothing(objLocationQueryThread) Then
                While objLocationQueryThread.IsAlive
                    System.Windows.Forms.Application.DoEvents()
                    Thread.Sleep(1)
                    lngTimeout = lngTimeout + 1
                    If lngTimeout >= 2000 Then objLocationQueryThread.Abort()
                End While
            End If
        Catch ex As Exception
        Finally
            objPrintThread = Nothing
            objLocationQueryThread = Nothing
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

#Region " Public functions "

#Region " Declarations "
    ''' <summary>
    ''' Sends "{A}" unless redraws are held or the object is disposing.
    ''' </summary>
    Public Overrides Sub Clear()
        Try
            If Not HoldRefresh And Not mbolDisposing Then SendCommand("{A}", 3, False)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Down, Left, Right and Up each move the text origin by one, clear the screen and start a
    ''' redraw.
    ''' </summary>
    Public Overrides Sub Down()
        Try
            Row = Row + 1
            Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub Left()
        Try
            Column = Column - 1
            Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Always True; no condition is checked.
    ''' </summary>
    Friend ReadOnly Property NegativeLocation() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Setting a new value stores it, sends it to the device as "{G...}" in tenths, and raises
    ''' LocationChanged. The stored value does not have compensation applied; the value sent is
    ''' divided by it.
    ''' </summary>
    Public Overrides Property Location() As Single
        Get
            Return msngLocation
        End Get
        Set(ByVal Value As Single)
            Try
                If Not msngLocation = Value And Not mbolDisposing Then
                    msngLocation = Value

                    If Not IsNothing(mobjCompensation) Then
                        ' SetLocation multiplies by the same factor, so values coming from the
                        ' device and going to it use matching scaling.
                        If mobjCompensation.Enabled Then Value = Value / mobjCompensation.Value
                    End If

                    ' A plus sign is added only for non-negative values: 12.3 becomes "{G+00123}",
                    ' while -12.3 formats as "-00123" and becomes "{G-00123}".
                    If Value >= 0 Then
                        SendCommand("{G+" & (Value * 10).ToString("00000") & "}", 3, False)
                    Else
                        SendCommand("{G" & (Value * 10).ToString("00000") & "}", 3, False)
                    End If

                    RaiseEvent LocationChanged()
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Used by the poll thread for values read from the device. It applies compensation and raises
    ''' LocationChanged without sending anything back to the port.
    ''' </summary>
    Protected Friend WriteOnly Property SetLocation() As Single
        Set(ByVal Value As Single)
            If Not IsNothing(mobjCompensation) Then
                If mobjCompensation.Enabled Then Value = Value * mobjCompensation.Value
            End If

            If Not msngLocation = Value And Not mbolDisposing Then
                msngLocation = Value
                RaiseEvent LocationChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Body of the print thread. objData is the Collection built by Refresh, holding TYPE and
    ''' STARTROW. It draws either the title, the current page, or just the single location or clock
    ''' row, and always sends the location at the end as "{J...}".
    ''' </summary>
    Private Sub Print(ByVal objData As Object)
        Static bolPrinting As Boolean
        Dim bolIsLocation As Boolean = False
        Dim bolIsClock As Boolean = False
        Dim bolLock As Boolean = False
        Dim objDataRow As DataRow = Nothing
        Dim intRow As Int32 = 1
        Dim strData As String = ""
        Dim Type As IDataRow.ValueType = IDataRow.ValueType.Normal
        Dim intStartRow As Int32 = 0

        Try
            ' Acts as a single check: a print started while disposing returns at once.
            While mbolDisposing : Return : End While
            ' bolPrinting is Static, so it is shared by all calls; a second print busy-waits here
            ' until the first finishes or redraws are released.
            While bolPrinting Or HoldRefresh : System.Windows.Forms.Application.DoEvents() : End While
            bolPrinting = True
            bolLock = True
            If Not IsNothing(objData) Then
                Try
                    With CType(objData, Collection)
                        ' A missing key leaves the default: Normal type and start row 0.
                        Try : Type = CType(.Item("TYPE"), IDataRow.ValueType) : Catch ex As Exception : End Try
                        Try : intStartRow = CType(.Item("STARTROW"), Int32) : Catch ex As Exception : End Try
                    End With
                    bolIsLocation = Type = IDataRow.ValueType.Location
                    bolIsClock = Type = IDataRow.ValueType.RealTimeClock
                Catch ex As Exception

                End Try
            End If

            ' Title-only display redraws only the title, and only for full redraws, not location
            ' or clock updates.
            If (Style And IGOB.OverlayStyle.TitleOnly) = IGOB.OverlayStyle.TitleOnly And Not bolIsLocation And Not bolIsClock Then
                Dim strLine As String = ""
                Dim strColorString As String = ""
                Dim intYPos As Integer = 0
                Dim intXPos As Integer = 0

                HoldRefresh = True
                ' A data row is added just to get the title's displayable text and color string,
                ' then removed. HoldRefresh is held meanwhile so the add and remove start no
                ' redraw.
                objDataRow = mobjData.Add(mobjTitle.Text)
                strData = objDataRow.DisplayableData(False)
                strColorString = objDataRow.ColorString

                mobjData.Remove(objDataRow)
                objDataRow = Nothing
                HoldRefresh = False

                ' The upper bound is the number of title lines minus one.
                intYPos = strData.Split(vbCrLf).GetUpperBound(0)
                Select Case True
                    ' Middle with 11 rows and 3 lines gives 5.5 - 2 = 3.5, which the conversion
                    ' rounds to 4. Bottom gives 11 - 1 - 2 = 8, so the lines fill rows 8 to 10.
                    Case (mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle : intYPos = CType(CType(mobjFonts.ActiveFont, IFont).Rows / 2 - intYPos, Integer)
                    Case (mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom : intYPos = CType(mobjFonts.ActiveFont, IFont).Rows - 1 - intYPos
                    Case Else : intYPos = 0
                End Select
                If intYPos < 0 Then intYPos = 0

                Select Case True
                    Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center : intXPos = CType(CType(mobjFonts.ActiveFont, IFont).Columns / 2, Integer)
                    ' Right uses the full 24 columns; each line is then shifted left by its own
                    ' length below, and centred lines by half their length.
                    Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right : intXPos = CType(mobjFonts.ActiveFont, IFont).Columns
                End Select
                If intXPos < 0 Then intXPos = 0

                SendCommand(strColorString, 3, False)
                intRow = 0
                ' Each title line gets a "{B" command with two-digit column and row, followed by a
                ' "{C" command with its text.
                For Each strLine In strData.Split(New String() {vbCrLf}, StringSplitOptions.None)
                    If intXPos > 0 Then
                        Select Case True
                            Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                                SendCommand("{B" & (intXPos - strLine.Length / 2).ToString("00") & (intYPos + intRow).ToString("00") & "}", 3, False)
                            Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                                SendCommand("{B" & (intXPos - strLine.Length).ToString("00") & (intYPos + intRow).ToString("00") & "}", 3, False)
                            Case Else
                                SendCommand("{B" & (intXPos).ToString("00") & (intYPos + intRow).ToString("00") & "}", 3, False)
                        End Select
                    Else
                        SendCommand("{B00" & (intYPos + intRow).ToString("00") & "}", 3, False)
                    End If
                    SendCommand("{C" & strLine & "}", 3, False)

                    intRow = intRow + 1
                Next
                Exit Try
            End If

            ' Normal redraw of the current page starting at Row and Column.
            If Not bolIsLocation And Not bolIsClock Then
                Dim intPageRow As Int32
                intPageRow = Row
                strData = mobjData.PageData(intPageRow, mobjPages.Page, mobjPages.SetCount)
                ' The first four characters of the page data are sent on their own before any
                ' text; the rest is split on CRLF.
                SendCommand(strData.Substring(0, 4), 3, False)
                strData = strData.Substring(4)
                SendCommand("{B" & (Column.ToString("00")) & (intPageRow.ToString("00")) & "}", 3, False)
                ' Lines after the first go to rows Row+1, Row+2 and so on. Text after the last
                ' CRLF is left in strData and written after the loop.
                Do While strData.IndexOf(vbCrLf) >= 0
                    SendCommand("{C" & strData.Substring(0, strData.IndexOf(vbCrLf)) & "}", 3, False)
                    SendCommand("{B" & (Column.ToString("00")) & (intPageRow + intRow).ToString("00") & "}", 3, False)
                    strData = strData.Substring(strData.IndexOf(vbCrLf) + vbCrLf.Length)
                    intRow = intRow + 1
                Loop
            Else
                ' Rewrites only the one row of the requested type, and only when that row is on
                ' the page shown. Its screen row is found by counting the rows before it from the
                ' start row.
                If Not IsNothing(mobjData.Row(Type)) AndAlso mobjData.Row(Type).Page = mobjPages.Page Then
                    intRow = intStartRow
                    For Each objDataRow In mobjData
                        If objDataRow.DataType = Type Then
                            SendCommand("{B" & (Column.ToString("00")) & (intRow.ToString("00")) & "}", 3, False)
                            SendCommand("{C" & objDataRow.DisplayableData(False) & "}", 3, False)
                            Exit For
                        Else
                            ' A multi-line row moves the count down by its extra lines; an empty
                            ' row takes no screen line at all.
                            If objDataRow.DisplayableData(False).IndexOf(vbCrLf) >= 0 Then
                                intRow = intRow + objDataRow.DisplayableData(False).Split(vbCrLf).GetLength(0) - 1
                            Else
                                If String.IsNullOrEmpty(objDataRow.DisplayableData(False)) Then intRow = intRow - 1
                            End If
                        End If
                        intRow = intRow + 1
                    Next
                End If
            End If
            ' In the location or clock branch strData is still empty, so nothing extra is sent.
            If strData.Length > 0 Then SendCommand("{C" & strData & "}", 3, False)
            If Location >= 0 Then
                SendCommand("{J+" & (Location * 10).ToString("00000") & "}", 3, False)
            Else
                SendCommand("{J" & (Location * 10).ToString("00000") & "}", 3, False)
            End If
        Catch ex As Exception
            ' After any print error the stream is flushed and the port is closed and reopened;
            ' failures of these steps are ignored.
            Try
                mobjPort.BaseStream.Flush()
            Catch exInner As Exception
            End Try
            If Not IsNothing(mobjPort) Then
                Try
                    mobjPort.Close()
                    mobjPort.Open()
                Catch exReopen As Exception
                End Try
            End If
        Finally
            ' Only a call that took the print flag clears it, so a call that returned early never
            ' releases another call's flag.
            If bolLock Then bolPrinting = False
        End Try
    End Sub

    ''' <summary>
    ''' Starts a print thread unless redraws are held or the object is disposing. With Syncronize
    ''' set, it waits until printing ends and the port's output buffer is empty.
    ''' </summary>
    Public Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Dim intStartRow As Integer
        Dim objData As Collection
        Dim strData As String
        Try
            If HoldRefresh Or mbolDisposing Then Exit Sub
            ' A Thread object that was never started reports IsAlive False, so the wait below is
            ' skipped on the first call.
            If IsNothing(objPrintThread) Then objPrintThread = New Thread(AddressOf Print)
            While objPrintThread.IsAlive
                ' True only when this thread already holds the lock taken in SendCommand, such as
                ' a re-entry through DoEvents during a command. Waiting then would never end,
                ' because the print thread needs that same lock.
                If System.Threading.Monitor.IsEntered(objLocationQueryThread) Then Exit Sub
                System.Windows.Forms.Application.DoEvents() : Thread.Sleep(1)
            End While
            If Not objPrintThread.IsAlive Then
                objPrintThread = Nothing
                objPrintThread = New Thread(AddressOf Print)

                objData = New Collection
                objData.Add(TypeOnly, "TYPE")
                intStartRow = Row
                ' The start row value after this call is the one passed to Print under STARTROW.
                strData = mobjData.PageData(intStartRow, mobjPages.Page, mobjPages.SetCount)
                objData.Add(intStartRow, "STARTROW")
                objPrintThread.Start(objData)
            End If

            If Syncronize Then
                While objPrintThread.IsAlive : System.Windows.Forms.Application.DoEvents() : Thread.Sleep(1) : End While

                Do : System.Windows.Forms.Application.DoEvents()
                    Thread.Sleep(1)
                Loop While mobjPort.BytesToWrite > 0
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub Right()
        Try
            Column = Column + 1
            Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub Up()
        Try
            Row = Row - 1
            Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mode only stores the value.
    ''' </summary>
    Public Overrides Property Mode() As IGOB.OverlayMode
        Get
            Return menuMode
        End Get
        Set(ByVal Value As IGOB.OverlayMode)
            If Not menuMode = Value Then menuMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Blackness and whiteness levels always read 0, and setting them has no effect.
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

    ''' <summary>
    ''' Each change while not disposing sends "{HD}" for True or "{HU}" for False, even when the
    ''' value is unchanged.
    ''' </summary>
    Public Overrides Property Reverse() As Boolean
        Get
            Return bolReverse
        End Get
        Set(ByVal Value As Boolean)
            If Not mbolDisposing = True Then
                bolReverse = Value
                If bolReverse Then SendCommand("{HD}", 3, False) Else SendCommand("{HU}", 3, False)
            End If
        End Set
    End Property
#End Region

#End Region
End Class
