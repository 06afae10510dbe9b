' Drives a serial-port text overlay device through the GOB overlay base. OverlayTest reopens the
' port with fixed settings and detects the device from its version reply. After detection it
' starts a background thread that polls the location counter and reports changes through
' SetLocation and LocationChanged. Screen updates go through Refresh, which starts a fresh Print
' thread and passes it the value type and start row in a Collection; Print builds
' cursor-positioned escape sequences and writes them with SendCommData. Once Dispose has cleared
' the screen it sets mbolDisposing, and that flag halts the query loop, location events and all
' further sends and reads.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
<ComVisible(True), Guid("BD75DD28-5939-4263-BBE8-D68DD57CD5CF"), ComSourceInterfaces(GetType(ILocationChanged))> Partial Public Class XBob4
    Inherits GOB
    ''' <summary>
    ''' Milliseconds slept between reads in GetCommData, and also the cap on that method's read
    ''' iterations. OverlayTest replaces it with the GetRegValue result for "BufferTime", passing
    ''' "20" as the default.
    ''' </summary>
    Private mintBufferTime As Integer = 50
    ''' <summary>
    ''' Starts at a sentinel so that the first real reading differs from it and raises
    ''' LocationChanged.
    ''' </summary>
    Private msngLocation As Single = -999999
    Private Const ESC As Char = Chr(&H1B)
    ''' <summary>
    ''' Only one Print thread is kept; Refresh waits for it or aborts it before creating the next
    ''' one.
    ''' </summary>
    Dim objPrintThread As System.Threading.Thread = Nothing
    ''' <summary>
    ''' Created only after OverlayTest detects the device; LocationQuery ends on its own once
    ''' mbolDisposing becomes True.
    ''' </summary>
    Dim objQueryThread As System.Threading.Thread = Nothing

    Public Event LocationChanged As LocationChangedDelegate
    Public Event CarrierLost As CarrierLostDelegate

    ''' <summary>
    ''' Fills in text when mobjData asks for a value. Location gets four integer digits, one decimal
    ''' and a trailing space, so 12.3 becomes "0012.3 ". The clock uses the long time pattern, and
    ''' every other type gets an empty string.
    ''' </summary>
    Private Sub DataRequest(ByRef strData As String, ByVal Type As IDataRow.ValueType) Handles mobjData.DataRequest
        Select Case Type

            Case IDataRow.ValueType.Location
                strData = Location.ToString("0000.0 ")
            Case IDataRow.ValueType.RealTimeClock
                strData = Now.ToString("T")
            Case Else
                strData = ""
        End Select

    End Sub
    ''' <summary>
    ''' CTS changes are ignored. For other pin changes it waits 10 ms so the line can settle, then
    ''' raises CarrierLost if carrier detect has dropped on an open port outside disposal. Any
    ''' exception is swallowed.
    ''' </summary>
    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        Try
            If e.EventType <> IO.Ports.SerialPinChange.CtsChanged Then
                System.Threading.Thread.Sleep(10)
                If e.EventType = IO.Ports.SerialPinChange.CDChanged Then
                    If Me.mobjPort.IsOpen = True Then
                        If mobjPort.CDHolding = False Then
                            If mbolDisposing = False Then
                                RaiseEvent CarrierLost()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
  
    ''' <summary>
    ''' Disposes this instance, which stops both threads, before the base class releases its own
    ''' resources.
    ''' </summary>
    Public Overrides Sub ReleaseObject()
        Dispose()
        MyBase.ReleaseObject()
    End Sub
    ''' <summary>
    ''' Reports XBob4 only while the port is open and otherwise defers to the base type. A failure,
    ''' such as mobjPort being Nothing, yields None.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As IGOB.OverlayTypes
        Get
            Try
                If Me.mobjPort.IsOpen Then
                    Return IGOB.OverlayTypes.XBob4
                Else
                    Return MyBase.Type
                End If
            Catch ex As Exception
                Return IGOB.OverlayTypes.None
            End Try
        End Get
    End Property
    ''' <summary>
    ''' intCount is never reset between the two waits, so both threads share one budget of about
    ''' 2000 one-millisecond sleeps. If the query thread uses up the budget, the print thread is
    ''' aborted on its first wait iteration. Base disposal runs in the Finally block even when a
    ''' wait throws.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim intCount As Integer = 0
        Try
            ' The screen is cleared first; the flag then stops the query loop, SetLocation events and SendCommData.
            Clear()
            mbolDisposing = True
            ' The query thread exits by itself once it sees the flag; DoEvents keeps the UI
            ' message queue pumping while this loop waits.
            If Not IsNothing(objQueryThread) Then
                While objQueryThread.IsAlive
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                    intCount = intCount + 1
                    If intCount >= 2000 Then
                        objQueryThread.Abort()
                    End If
                End While

            End If
            If Not IsNothing(objPrintThread) Then
                While objPrintThread.IsAlive
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                    intCount = intCount + 1
                    If intCount >= 2000 Then
                        objPrintThread.Abort()
                    End If
                End While

            End If
        Catch ex As Exception

        Finally
            MyBase.Dispose(disposing)
        End Try


    End Sub
    ''' <summary>
    ''' Called by the query thread with each parsed reading. Compensation multiplies the reading and
    ''' rounds the product to one decimal: a factor of 1.05 and a reading of 100.0 give 105.0. The
    ''' event fires only when the stored value actually changes.
    ''' </summary>
    Protected Friend WriteOnly Property SetLocation() As Single
        Set(ByVal value As Single)

            If Compensation.Enabled Then
                value = Convert.ToSingle((Compensation.Value * value).ToString("0.0"))
            End If

            If msngLocation <> value And mbolDisposing = False Then
                msngLocation = value
                RaiseEvent LocationChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reads a reply one byte at a time, optionally sleeping first so the device has time to
    ''' answer. The loop stops after more than mintBufferTime iterations or more than 20 characters.
    ''' With a buffer time of 20 that is at most 21 passes of 20 ms, about 420 ms. When
    ''' WaitforSpaceonReturn is set, the loop keeps polling even with nothing to read and stops at a
    ''' line feed.
    ''' </summary>
    Private Function GetCommData(Optional ByRef RawData As String = "", _
                                    Optional ByVal bolDelay As Boolean = True, _
                                                         Optional ByVal WaitforSpaceonReturn As Boolean = False) As String


        Dim strWork As String = ""
        Dim intCount As Integer = 0
        Try
            If IsNothing(mobjPort) = False And mbolDisposing = False Then
                If mobjPort.IsOpen = True Then
                    If bolDelay Then
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(mintBufferTime)
                    End If

                    intCount = 0
                    ' Or evaluates both sides, so when waiting for a line feed the loop runs until
                    ' the count or length limit even if no bytes arrive.
                    While mobjPort.BytesToRead > 0 Or WaitforSpaceonReturn = True
                        If mobjPort.BytesToRead > 0 Then
                            ' Each byte becomes one character through Chr, independent of the
                            ' port's Encoding setting.
                            strWork = strWork & Chr(mobjPort.ReadByte)
                        End If

                        If bolDelay Then
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(mintBufferTime)
                        End If
                        intCount = intCount + 1
                        If intCount > mintBufferTime Or strWork.Length > 20 Then
                            Exit While
                        End If
                        If strWork.Length > 0 Then

                            ' Keys.LineFeed has the value 10, the line feed character that ends a
                            ' location reply.
                            If WaitforSpaceonReturn = True And strWork.Substring(strWork.Length - 1) = Chr(Keys.LineFeed) Then Exit While
                        End If
                    End While
                    ' A reply that does not end in a line feed is discarded. If nothing was read
                    ' at all, Substring(-1) throws and the Catch returns an empty string, leaving
                    ' RawData unchanged.
                    If WaitforSpaceonReturn = True And strWork.Substring(strWork.Length - 1) <> Chr(Keys.LineFeed) Then
                        strWork = ""
                    End If
                    ' RawData receives the text before NUL characters are stripped; the return
                    ' value has them removed.
                    RawData = strWork
                    strWork = strWork.Replace(Chr(0), "")

                End If
            End If
            Return strWork
        Catch ex As Exception
            Return ""
        End Try


    End Function
    ''' <summary>
    ''' Writes one command while holding the lock on this instance, so writes from the print, query
    ''' and UI threads do not interleave. Any reply is read after the lock is released. The result
    ''' is True once a write was attempted on an open port, even if that write failed.
    ''' </summary>
    Private Function SendCommData(ByVal Data As String, Optional ByVal bolReturnValue As Boolean = False, Optional ByRef strReturnValue As String = "", Optional ByVal WaitforSpaceonReturn As Boolean = False) As Boolean
        Dim bolReturn As Boolean = False
        Try
            If IsNothing(mobjPort) = False And mbolDisposing = False Then
                If mobjPort.IsOpen = True Then
                    SyncLock Me
                        ' Stale input is drained first so that the reply read afterwards belongs
                        ' to this command.
                        While mobjPort.BytesToRead > 0
                            mobjPort.BaseStream.Flush()
                            mobjPort.ReadExisting()
                        End While
                        Try
                            mobjPort.Write(Data)
                        Catch tout As TimeoutException
                            Dim strTmp As String
                            mobjPort.BaseStream.Flush()
                            While mobjPort.BytesToRead > 0
                                strTmp = mobjPort.ReadExisting
                                mobjPort.DiscardInBuffer()
                                mobjPort.DiscardOutBuffer()
                            End While
                            mobjPort.Write(Data)
                        Catch tab As System.Threading.ThreadAbortException
                            ' Aborts issued by Refresh or Dispose are cancelled here so that the
                            ' thread finishes its remaining steps normally.
                            System.Threading.Thread.ResetAbort()
                        Catch ex As Exception

                        End Try

                    End SyncLock
                    If bolReturnValue Then GetCommData(strReturnValue, True, WaitforSpaceonReturn)
                    bolReturn = True
                End If
            End If
            Return bolReturn
        Catch tab As Threading.ThreadAbortException
            ' After the reset, the function falls through and returns its default value, False.
            System.Threading.Thread.ResetAbort()
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs only when the port is already open; if it is closed, bolOK stays False and the error
    ''' fields are left untouched. The port is closed, then reopened at 9600 baud, 8 data bits, no
    ''' parity, one stop bit and XOn/XOff. The 200 ms pause lets the close complete first.
    ''' </summary>
    Friend Sub XBob_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As ILocationChanged.ErrorType, ByRef ErrorText As String) Handles MyBase.OverlayTest
        Dim strWork As String
        Try
            Dim objFont As Font
            bolOK = False
            If Me.mobjPort.IsOpen Then
                Me.mobjPort.Close()
                Application.DoEvents()
                System.Threading.Thread.Sleep(200)
                mintBufferTime = Val(GetRegValue("BufferTime", "20"))
                With mobjPort
                    .BaudRate = 9600
                    .DataBits = 8
                    .DiscardNull = False
                    .DtrEnable = True
                    .Handshake = IO.Ports.Handshake.XOnXOff
                    .Parity = System.IO.Ports.Parity.None
                    .ReadBufferSize = 1024
                    .ReadTimeout = 1500
                    .WriteTimeout = 2000
                    .ReceivedBytesThreshold = 1
                    .RtsEnable = True
                    .StopBits = System.IO.Ports.StopBits.One
                    .Encoding = System.Text.Encoding.Default
                    .Open()
                    Application.DoEvents()
                End With
                If mobjPort.IsOpen Then
                    strWork = ""
                    ' The version is the text that starts just after the "v" of "v4" and runs up
                    ' to the next space. A reply "X v4.1 ok" gives "4.1". With no following space
                    ' the length goes negative, Substring throws and the version becomes empty.
                    Me.SendCommData(ESC & "[1}", True, strWork)
                    Try

                        If strWork.IndexOf("v4") >= 0 Then
                            Me.mstrVersion = strWork.Substring(strWork.IndexOf("v4") + 1, strWork.IndexOf(" ", strWork.IndexOf("v4") + 1) - (strWork.IndexOf("v4") + 1))
                        Else
                            Me.mstrVersion = ""
                        End If
                    Catch ex As Exception
                        Me.mstrVersion = ""
                    End Try
                    ' An empty version means no device answered, and the test fails with a comm
                    ' port error.
                    If mstrVersion.Length > 0 Then
                        Me.mobjVolume.SetEnabled = False
                        Me.mobjInclination.SetEnabled = False
                        Me.mobjGrout.SetEnabled = False
                        Me.mobjLateral.SetEnabled = False
                        ' The cursor is sent to row 99, column 99 and its position is then
                        ' requested with the ANSI cursor position report. The reply ESC "[15;33R"
                        ' yields rows "15" from offset 2 and columns "33" from offset 5.
                        ' Unparsable replies fall back to 15 rows and 33 columns.
                        Me.SendCommData(ESC & "[99;99H")
                        Me.SendCommData(ESC & "[6n", True, strWork)
                        objFont = New Font
                        With objFont
                            .SetActive = True
                            .SetIndex = 0
                            .SetIsFont = True
                            .SetIsGraphic = False
                            mobjFonts.Add(objFont)
                            Try
                                .SetRows = strWork.Substring(2, 2)
                            Catch ex As Exception
                                .SetRows = 15
                            End Try
                            Try
                                .SetColumns = strWork.Substring(5, 2)
                            Catch ex As Exception
                                .SetColumns = 33
                            End Try
                        End With
                        objFont = Nothing
                        ' Location polling begins only after the device has been detected and its
                        ' font registered.
                        objQueryThread = New Threading.Thread(AddressOf LocationQuery)

                        objQueryThread.Start()
                        bolOK = True
                    Else
                        ErrorType = ILocationChanged.ErrorType.CommPortError
                        ErrorText = "XBOB4 not detected on " & mobjPort.PortName & "."


                    End If
                Else
                    ErrorType = ILocationChanged.ErrorType.CommPortError
                    ErrorText = "Comm port not open."

                End If

            End If


        Catch ex As Exception
            ErrorType = ILocationChanged.ErrorType.Other
            ErrorText = ex.Message
            bolOK = False

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Polls the location with ESC[100| and waits for a reply ending in a line feed. The device
    ''' reports tenths, so "1234" becomes 123.4 before it passes through SetLocation. Unparsable or
    ''' empty replies are skipped, and exceptions inside an iteration are swallowed so polling
    ''' continues. The 10 ms sleep separates polls.
    ''' </summary>
    Private Sub LocationQuery()
        Dim strRows As String
        Dim strTmp As String = ""
        Dim sngHoldLocation As Single
        strRows = ""
        Try

            While mbolDisposing = False
                Dim strData As String = ""
                sngHoldLocation = 0
                Try
                    If IsNothing(mobjPort) = False Then
                        If mobjPort.IsOpen = True Then

                            Me.SendCommData(ESC & "[100|", True, strData, True)
                            If strData.Trim.Length > 0 Then
                                If Single.TryParse(strData.Trim, sngHoldLocation) Then
                                    sngHoldLocation = sngHoldLocation / 10
                                    Me.SetLocation = sngHoldLocation
                                End If
                            End If
                            System.Threading.Thread.Sleep(10)


                        End If
                    End If
                Catch ex As Exception

                End Try
            End While
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Each cursor move shifts the drawing origin by one, clears the device screen and redraws the
    ''' page at the new Row or Column; Row grows downward.
    ''' </summary>
    Public Overrides Sub Down()
        Try
            Row = Row + 1


            Me.Clear()
            Me.Refresh()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Moves the page origin one column to the left, then redraws.
    ''' </summary>
    Public Overrides Sub Left()
        Try


            Column = Column - 1


            Me.Clear()
            Me.Refresh()
        Catch ex As Exception
        End Try
    End Sub
    Public Overrides Sub Right()
        Try

            Column = Column + 1

            Me.Clear()
            Me.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub Up()
        Try

            Row = Row - 1

            Me.Clear()
            Me.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sends the ANSI erase-display sequence. Dispose calls this before setting mbolDisposing,
    ''' because SendCommData sends nothing once that flag is set.
    ''' </summary>
    Public Overrides Sub Clear()
        Dim ex As Exception
        Try

            If Not IsNothing(mobjPort) Then
                Me.SendCommData(ESC & "[2J")
            End If
        Catch ex
        End Try
    End Sub

    ''' <summary>
    ''' Setting Location stores the compensated value directly, without raising LocationChanged. It
    ''' then loads the device counter with the uncompensated value in tenths. With a factor of 1.05,
    ''' a value of 105.0 becomes 100.0 and is sent as ESC[101;1000|. Negative values get a "&lt;"
    ''' before the number. Only the location row is redrawn afterwards.
    ''' </summary>
    Public Overrides Property Location() As Single
        Get
            Return msngLocation
        End Get
        Set(ByVal value As Single)
            msngLocation = value
            If mbolDisposing = False Then
                Dim sngVal As Single
                If Compensation.Enabled Then
                    sngVal = CSng((msngLocation / Compensation.Value).ToString("0.0"))
                Else
                    sngVal = msngLocation
                End If
                If msngLocation >= 0 Then

                    Me.SendCommData(ESC & "[101;" & (sngVal * 10).ToString & "|")
                Else
                    Me.SendCommData(ESC & "[101;<" & (sngVal * 10).ToString & "|")
                End If
                Me.Refresh(IDataRow.ValueType.Location)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Runs on the print thread. Its argument is a Collection keyed "TYPE" and "STARTROW", and a
    ''' missing key keeps Normal or 0. It takes one of three paths: title only, the whole page, or
    ''' the single row of the requested type.
    ''' </summary>
    Private Sub Print(ByVal objData As Object)

        Dim objDataRows As Collection
        Dim objDataRow As DataRow = Nothing
        Dim intStartRow As Integer = 1
        Dim strDisplay As String = ""
        Dim strDisplayCommand As String = ""
        Dim intType As IDataRow.ValueType = IDataRow.ValueType.Normal
        Dim intStartBasicRow As Integer = 0
        Dim bolLocation As Boolean = False
        Dim bolPressureInPSI As Boolean = False
        Dim bolInclination As Boolean = False
        Dim bolVolume As Boolean = False
        Dim bolClock As Boolean = False
        Try
            If mbolDisposing Then Exit Sub
            If IsNothing(objData) = False Then
                Try
                    objDataRows = CType(objData, Collection)
                    Try
                        intType = objDataRows.Item("TYPE")
                    Catch ex As Exception

                    End Try
                    Try
                        intStartBasicRow = objDataRows.Item("STARTROW")
                    Catch ex As Exception

                    End Try
                    objDataRows = Nothing
                    bolLocation = intType = IDataRow.ValueType.Location
                    bolPressureInPSI = intType = IDataRow.ValueType.Pressure
                    bolInclination = intType = IDataRow.ValueType.Inclination
                    bolVolume = intType = IDataRow.ValueType.Volume
                    bolClock = intType = IDataRow.ValueType.RealTimeClock

                Catch ex As Exception

                End Try
            End If

            ' The title-only path applies when the style has the TitleOnly flag and no specific
            ' value type was requested; it draws the title and returns without page data.
            If (Me.Style And IGOB.OverlayStyle.TitleOnly) = IGOB.OverlayStyle.TitleOnly And bolLocation = False And bolPressureInPSI = False And bolInclination = False And bolVolume = False And bolClock = False Then
                Dim strData As String = ""
                Dim strcommand As String = ""
                Dim intTitleEndRow As Integer = 0
                Dim intTitleEndColumn As Integer = 0
                ' The title is passed through a temporary data row to obtain its displayable form.
                ' HoldRefresh makes Refresh do nothing while that row exists.
                Me.HoldRefresh = True
                objDataRow = mobjData.Add(Me.mobjTitle.Text)
                strDisplay = objDataRow.DisplayableData
                mobjData.Remove(objDataRow)
                objDataRow = Nothing
                Me.HoldRefresh = False
                ' The number of line breaks is the line count minus one. For Bottom with 15 rows
                ' and a three-line title, 15 - 1 - 2 gives 12, so the lines land on rows 12 to 14.
                ' Top and unflagged positions start at row 0.
                intTitleEndRow = strDisplay.Split(Chr(13)).GetUpperBound(0)
                Select Case True
                    Case (Me.mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle
                        intTitleEndRow = CType(mobjFonts.ActiveFont, IFont).Rows / 2 - intTitleEndRow
                    Case (Me.mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom
                        intTitleEndRow = CType(mobjFonts.ActiveFont, IFont).Rows - 1 - intTitleEndRow
                    Case Else
                        intTitleEndRow = 0
                End Select
                If intTitleEndRow < 0 Then intTitleEndRow = 0
                Select Case True
                    Case (Me.mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                        ' Center uses half the column count: 33 / 2 is 16.5, which is stored as 16
                        ' because Integer conversion rounds to even. Right uses the full width,
                        ' and other positions leave the column at 0.
                        intTitleEndColumn = CType(mobjFonts.ActiveFont, IFont).Columns / 2
                    Case (Me.mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                        intTitleEndColumn = CType(mobjFonts.ActiveFont, IFont).Columns
                End Select
                If intTitleEndColumn < 0 Then intTitleEndColumn = 0

                intStartBasicRow = 0
                For Each strTitleRow As String In strDisplay.Split(Chr(13))
                    strData = strTitleRow
                    If intTitleEndColumn > 0 Then
                        Select Case True
                            Case (Me.mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                                ' Each centered line starts half its length before the center
                                ' column; a 10-character line with center 16 starts at column 11.
                                strcommand = strcommand & ESC & "[" & (intTitleEndRow + intStartBasicRow).ToString & ";" & CInt(intTitleEndColumn - strData.Length / 2).ToString & "H" & strData
                            Case (Me.mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                                strcommand = strcommand & ESC & "[" & (intTitleEndRow + intStartBasicRow).ToString("00") & ";" & (intTitleEndColumn - strData.Length).ToString("00") & "H" & strData
                            Case Else
                                strcommand = strcommand & ESC & "[" & (intTitleEndRow + intStartBasicRow).ToString & ";" & intTitleEndColumn.ToString & "H" & strData
                        End Select
                    Else
                        ' Left-aligned lines start at column 0 with a two-digit row number.
                        strcommand = strcommand & ESC & "[" & (intTitleEndRow + intStartBasicRow).ToString("00") & ";0H" & strData
                    End If
                    intStartBasicRow += 1
                Next
                ' All title lines go out in one write.
                Me.SendCommData(strcommand)
                Exit Sub

            End If

            ' The full-page path starts at Row and Column and replaces each CR LF with a cursor
            ' move to the next row at the same column. With Row 2, "A" CR LF "B" becomes ESC[2;cHA
            ' ESC[3;cHB.
            If bolLocation = False And bolPressureInPSI = False And bolInclination = False And bolVolume = False And bolClock = False Then
                Dim intStartRow2 As Integer = Row
                strDisplay = mobjData.PageData(intStartRow2, mobjPages.Page, mobjPages.SetCount)
                strDisplay = ESC & "[" & intStartRow2.ToString & ";" & Column.ToString & "H" & strDisplay
                While strDisplay.IndexOf(Chr(13) & Chr(10)) >= 0
                    strDisplay = strDisplay.Substring(0, strDisplay.IndexOf(Chr(13) & Chr(10))) & ESC & "[" & (intStartRow2 + intStartRow).ToString & ";" & Column.ToString("") & "H" & strDisplay.Substring(strDisplay.IndexOf(Chr(13) & Chr(10)) + (Chr(13) & Chr(10)).Length)
                    intStartRow += 1
                End While
            Else
                ' The single-row path draws only when a row of the requested type exists on the
                ' current page. It walks the rows in order to find the screen line where that row
                ' begins. A multi-line row advances by its line count, and an empty row takes no
                ' line because the -1 cancels the +1.
                If IsNothing(mobjData.Row(intType)) = False AndAlso mobjData.Row(intType).Page = mobjPages.Page Then
                    intStartRow = intStartBasicRow
                    For Each objDataRow In mobjData

                        If objDataRow.DataType = intType Then
                            strDisplay = objDataRow.ColorString & ESC & "[" & intStartRow.ToString("") & ";" & Column.ToString & "H" & objDataRow.DisplayableData
                            Exit For
                        Else
                            If objDataRow.DisplayableData.IndexOf(Chr(13) & Chr(10)) >= 0 Then
                                intStartRow = intStartRow + objDataRow.DisplayableData.Split(Chr(13)).GetLength(0) - 1
                            ElseIf String.IsNullOrEmpty(objDataRow.DisplayableData) Then
                                intStartRow -= 1
                            End If
                            intStartRow += 1
                        End If
                    Next


                End If
            End If


            ' If the single-row path found nothing, strDisplay is still empty and an empty string
            ' is written.
            Me.SendCommData(strDisplay)


        Catch tab As Threading.ThreadAbortException
            System.Threading.Thread.ResetAbort()
        Catch ex As Exception
            ' On any other failure, the port handshake is set to None and back to XOnXOff before
            ' the thread ends.
            If IsNothing(mobjPort) = False Then
                mobjPort.Handshake = IO.Ports.Handshake.None
                mobjPort.Handshake = IO.Ports.Handshake.XOnXOff
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The Static lock belongs to this instance and serializes Refresh calls. Each call waits about
    ''' 2000 ms for the previous Print thread, aborting it if it is still running, then starts a new
    ''' one. The STARTROW passed on is Row as it stands after the PageData call. With Syncronize,
    ''' the call also waits for the thread and then, with no time limit, for the output buffer to
    ''' empty.
    ''' </summary>
    Public Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Try
            Dim intStartRow2 As Integer
            If HoldRefresh = False And mbolDisposing = False Then
                Static thisLock As Object = New Object
                SyncLock thisLock

                    Dim lngCount As Long

                    Try
                        ' On the first call the thread is created but not started, so IsAlive is
                        ' False and the wait is skipped.
                        If IsNothing(objPrintThread) Then
                            objPrintThread = New System.Threading.Thread(AddressOf Print)
                        End If
                        lngCount = 0

                        While objPrintThread.IsAlive
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(1)
                            lngCount += 1
                            If lngCount >= 2000 Then
                                objPrintThread.Abort()
                                lngCount = 0
                            End If
                        End While
                        objPrintThread = Nothing
                        objPrintThread = New System.Threading.Thread(AddressOf Print)


                        Dim objData As New Collection
                        objData.Add(TypeOnly, "TYPE")
                        intStartRow2 = Row
                        Dim strData As String = mobjData.PageData(intStartRow2, mobjPages.Page, mobjPages.SetCount)
                        objData.Add(intStartRow2, "STARTROW")

                        ' The Collection reaches Print as its single Object parameter.
                        objPrintThread.Start(objData)
                        If Syncronize Then
                            'Wait for objPrintThread to die
                            lngCount = 0
                            While objPrintThread.IsAlive
                                Application.DoEvents()
                                System.Threading.Thread.Sleep(1)
                                lngCount += 1
                                If lngCount >= 2000 Then
                                    objPrintThread.Abort()
                                    lngCount = 0
                                End If
                            End While
                            'wait for bytestowrite to go down to 0
                            Do
                                ' This loop has no time limit; it ends only when the port reports
                                ' no bytes left to write.
                                Application.DoEvents()
                                System.Threading.Thread.Sleep(1)
                            Loop Until mobjPort.BytesToWrite <= 0
                        End If

                    Catch ex As Exception
                    Finally
                    End Try

                End SyncLock
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
