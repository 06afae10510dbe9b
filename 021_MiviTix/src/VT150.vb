' Drives a serial-port text overlay through a framed protocol, where each command is STX, a
' three-letter code, an optional payload and ETX. SendCommand is the single path to the port. It
' locks on the instance, writes the frame, waits up to two seconds for the expected reply length
' and then pauses for a buffer time, so UI calls and the background print thread take turns.
' OverlayTest must run first: it reopens the port with fixed settings, checks that the status word
' answers, detects whether the unit reports its own units, and creates the font. After that,
' Refresh hands page or title text to Print on a new thread. Location reads and writes the device
' counter, and Dispose waits for printing to finish before releasing the base object.
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' ComSourceInterfaces exposes the LocationChanged and CarrierLost events to COM clients through
''' ILocationChanged.
''' </summary>
<ComSourceInterfaces(GetType(ILocationChanged)), ComVisible(True), Guid("81E69610-5C8B-4455-BB49-D0ECC5BD70E1")> _
Public Class VT150
    Inherits GOB

#Region " * * * ILocationChanged Event Defintions * * * "

    ''' <summary>
    ''' Raised only by the Location setter after the new counter value is sent; values read back by
    ''' LocationQuery do not raise it.
    ''' </summary>
    Public Event LocationChanged As LocationChangedDelegate
    ''' <summary>
    ''' Raised from PortPinChanged when the carrier-detect line drops while the port is open.
    ''' </summary>
    Public Event CarrierLost As CarrierLostDelegate

#End Region

#Region " * * * Locals * * * "

    ''' <summary>
    ''' Every command and every reply is framed between these two characters.
    ''' </summary>
    Private Const STX As Char = Chr(&H2)
    Private Const ETX As Char = Chr(&H3)
    ''' <summary>
    ''' Three-letter codes placed right after STX; a good status reply comes back framed with the
    ''' code "FSW" followed by four hex digits.
    ''' </summary>
    Private Const ACK As String = "ACT"
    Private Const ClearSeq As String = "CLS"
    Private Const GetCounterSeq As String = "GDS"
    Private Const SetCounterSeq As String = "SDS"
    Private Const GetStatusSeq As String = "GSW"
    Private Const SetStatusSeq As String = "SSW"
    Private Const WriteTextSeq As String = "WTX"
    Private Const GetTextNumberSeq As String = "GTN"
    Private Const SetTextNumberSeq As String = "STN"

    ''' <summary>
    ''' Holds the last known location; it stays at -999999 until the Location setter or
    ''' LocationQuery stores a value.
    ''' </summary>
    <ComVisible(False)> _
    Private msngLocation As Single = -999999.0!

    ''' <summary>
    ''' Milliseconds to pause after each command and between printed lines; OverlayTest replaces it
    ''' with the "BufferTime" registry value.
    ''' </summary>
    Private mintBufferTime As Integer = 100

    ''' <summary>
    ''' True when the counter reply ends in 'M' or 'F'; the unit then reports its own units, so
    ''' locations pass through unconverted and Units follows the device.
    ''' </summary>
    Private mbolUnitFix As Boolean = False
#End Region

#Region " * * * Overlay Properties * * * "

    ''' <summary>
    ''' A change is pushed to the device through UpdateStatusLine only when the value actually
    ''' differs; writing MyBase.Units directly, as LocationQuery does, sends nothing.
    ''' </summary>
    Public Overrides Property Units() As MiviTix.IGOB.UnitTypes
        Get
            Return MyBase.Units
        End Get
        Set(ByVal value As MiviTix.IGOB.UnitTypes)
            If (Not Me.mbolDisposing) Then
                If (MyBase.Units <> value) Then
                    MyBase.Units = value
                    Me.UpdateStatusLine()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The base style is stored even while disposing. The flags are then tested separately, so a
    ''' combined style removes both sets of rows: FootageOnly drops the Location row and FieldsOnly
    ''' drops the Inclination and Pressure rows.
    ''' </summary>
    Public Overrides Property Style() As MiviTix.IGOB.OverlayStyle
        Get
            Return MyBase.Style
        End Get
        Set(ByVal value As MiviTix.IGOB.OverlayStyle)
            Dim objRemoveData As IDataRow = Nothing
            MyBase.Style = value
            If (Not mbolDisposing) Then
                If ((MyBase.Style And MiviTix.IGOB.OverlayStyle.FootageOnly) = MiviTix.IGOB.OverlayStyle.FootageOnly) AndAlso (Not IsNothing(Me.mobjData.Row(MiviTix.IDataRow.ValueType.Location))) Then
                    Me.mobjData.Remove(Me.mobjData.Row(MiviTix.IDataRow.ValueType.Location))
                End If
                If ((MyBase.Style And MiviTix.IGOB.OverlayStyle.FieldsOnly) = MiviTix.IGOB.OverlayStyle.FieldsOnly) Then
                    If (Not IsNothing(Me.mobjData.Row(MiviTix.IDataRow.ValueType.Inclination))) Then
                        Me.mobjData.Remove(Me.mobjData.Row(MiviTix.IDataRow.ValueType.Inclination))
                    End If
                    If (Not IsNothing(Me.mobjData.Row(MiviTix.IDataRow.ValueType.Pressure))) Then
                        Me.mobjData.Remove(Me.mobjData.Row(MiviTix.IDataRow.ValueType.Pressure))
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reports VT150 only while the port is open; an exception, for example from a missing port
    ''' object, reports None.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As MiviTix.IGOB.OverlayTypes
        Get
            Try
                If (Me.mobjPort.IsOpen) Then Return (MiviTix.IGOB.OverlayTypes.VT150)
                Return (MyBase.Type)
            Catch ex As Exception
                Return (MiviTix.IGOB.OverlayTypes.None)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Every read makes a GDS round trip (up to about two seconds plus the buffer time) before
    ''' returning; if the query fails, the previous value is returned.
    ''' </summary>
    Public Overrides Property Location() As Single
        Get
            LocationQuery()
            Return msngLocation
        End Get
        Set(ByVal value As Single)
            Dim sngMax As Single
            Dim sngMin As Single
            Dim strTempValue As String
            Try
                If (Not Me.mbolDisposing) Then
                    'convert to values allowed by overlay
                    sngMax = 9999.99!
                    sngMin = -9999.99!
                    ' Clamps to the range the overlay accepts, e.g. 12000 becomes 9999.99 and
                    ' -10000 becomes -9999.99.
                    If (value >= sngMax) Then
                        msngLocation = sngMax
                    ElseIf (value < sngMin) Then
                        msngLocation = sngMin
                    Else
                        msngLocation = value
                    End If

                    ' Units that do not report their own units count in metres, so an English
                    ' value is converted: 100 ft is stored and sent as 30.48.
                    If (Not mbolUnitFix) AndAlso (Units = IGOB.UnitTypes.English) Then msngLocation = (msngLocation * 0.3048)

                    strTempValue = ""
                    ' The sign comes from the unclamped input, and the format pads to four integer
                    ' digits and one decimal. For example 30.48 becomes "+0030.5", and -12.3 is
                    ' sent as its absolute value behind a literal minus sign, giving "-0012.3".
                    If (value >= 0) Then
                        strTempValue = msngLocation.ToString("+0000.0")
                    Else
                        strTempValue = Math.Abs(msngLocation).ToString("-0000.0")
                    End If

                    ' The five-byte SDS reply is waited for, but LocationChanged is raised
                    ' whatever SendCommand returns, and any exception is swallowed silently.
                    Me.SendCommand(STX & SetCounterSeq & strTempValue & ETX, 5, True)
                    RaiseEvent LocationChanged()
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Mode always reports Font, and the setter discards assignments.
    ''' </summary>
    Public Overrides Property Mode() As MiviTix.IGOB.OverlayMode
        Get
            Return (MiviTix.IGOB.OverlayMode.Font)
        End Get
        Set(ByVal value As MiviTix.IGOB.OverlayMode)

        End Set
    End Property

    ''' <summary>
    ''' Blackness, whiteness and reverse are fixed at 0, 0 and False; their setters do nothing, so
    ''' the assignment in OverlayTest has no effect.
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

    ''' <summary>
    ''' Prints asynchronously. It waits for any earlier print thread, then starts a fresh one with a
    ''' Collection keyed "TYPE" and "STARTROW", which Print reads back. When Syncronize is set, it
    ''' also blocks until printing and port output finish.
    ''' </summary>
    Public Overrides Sub Refresh(Optional ByVal TypeOnly As MiviTix.IDataRow.ValueType = MiviTix.IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Dim intLoopCount As Integer = 0
        Dim intStartRow As Integer
        Dim objParameters As Collection
        Dim strPage As String
        Try
            If (Not Me.HoldRefresh) And (Not Me.mbolDisposing) Then
                'set a print thread to print all the text 
                If (IsNothing(objPrintThread)) Then
                    objPrintThread = New Thread(AddressOf Print)
                End If

                ' If this thread already holds the lock on the instance, for example inside
                ' SendCommand, the running print thread would need that same lock, so waiting
                ' could never end and the call returns instead.
                Do While objPrintThread.IsAlive	'wait for thread to finish
                    If System.Threading.Monitor.IsEntered(Me) Then Exit Sub
                    Application.DoEvents()
                    Thread.Sleep(1)
                Loop

                ' A finished Thread cannot be restarted, so a new Thread object is created for
                ' each refresh.
                If (Not objPrintThread.IsAlive) Then
                    'thread completed, alternately allow it to be started again
                    objPrintThread = Nothing
                    objPrintThread = New Thread(AddressOf Print)
                    objParameters = New Collection
                    objParameters.Add(TypeOnly, "TYPE")
                    intStartRow = Row
                    strPage = Me.mobjData.PageData(intStartRow, Me.mobjPages.Page, Me.mobjPages.SetCount)
                    objParameters.Add(intStartRow, "STARTROW")
                    objPrintThread.Start(objParameters)
                End If

                ' Waits about 10000 polls of at least 1 ms each before aborting the print thread,
                ' then waits until the port's output buffer is empty.
                If (Syncronize) Then
                    'now wait for the thread to complete
                    intLoopCount = 0
                    Do While objPrintThread.IsAlive
                        Application.DoEvents()
                        Thread.Sleep(1)
                        intLoopCount = intLoopCount + 1
                        If (intLoopCount >= 10000) Then
                            objPrintThread.Abort()
                            intLoopCount = 0
                        End If
                    Loop

                    Do
                        Application.DoEvents()
                        Thread.Sleep(1)
                    Loop While mobjPort.BytesToWrite > 0
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs this class's Dispose override (final clear and print-thread wait) before the base
    ''' release.
    ''' </summary>
    Public Overrides Sub ReleaseObject()
        MyBase.Dispose()
        MyBase.ReleaseObject()
    End Sub

    ''' <summary>
    ''' Skipped while HoldRefresh is set or while disposing; the wait after CLS is the current
    ''' buffer time.
    ''' </summary>
    Public Overrides Sub Clear()
        Try
            If (Not Me.HoldRefresh) And (Not Me.mbolDisposing) Then SendCommand(STX & ClearSeq & ETX, 5, True, , mintBufferTime)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each cursor move shifts Row or Column by one, clears the screen, and then reprints
    ''' asynchronously through Refresh; Left, Right and Up follow the same pattern.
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

#End Region

#Region " * * * Public Properties * * * "

    ''' <summary>
    ''' Called from LocationQuery with a parsed device value; it stores only a differing value,
    ''' skips the store while disposing, and raises no event.
    ''' </summary>
    Protected Friend WriteOnly Property SetLocation() As Single
        Set(ByVal value As Single)
            'this determines, if not equal, the current location
            'called from locationquery to update this object - value comes from the overlay stream
            If (Not msngLocation = value) And (Not Me.mbolDisposing) Then msngLocation = value
        End Set
    End Property

#End Region

#Region " * * * Private Properties * * * "

    ''' <summary>
    ''' The background thread that runs Print; Refresh replaces it for every print, and Dispose
    ''' waits on it.
    ''' </summary>
    <ComVisible(False)> _
    Private objPrintThread As Thread = Nothing

#End Region

#Region " * * * Functions and Subs * * * "

    ''' <summary>
    ''' Handles the base OverlayTest event and reports through its ByRef arguments. It acts only on
    ''' a port that is already open; otherwise bolOK stays False and no error type is set.
    ''' </summary>
    Friend Sub VT150_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As MiviTix.ILocationChanged.ErrorType, ByRef ErrorText As String) Handles Me.OverlayTest
        Dim strTemp As String = ""
        Dim bytStatus As Byte()
        Dim objNewFont As Font
        Dim strRetVal As String
        Try
            bolOK = False
            If (Me.mobjPort.IsOpen) Then
                'first close any open port
                mobjPort.Close()

                Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(200)

                'preapre new port communication parameters
                mobjPort.BaudRate = 38400
                mobjPort.DataBits = 8
                mobjPort.DiscardNull = False
                mobjPort.DtrEnable = True
                mobjPort.Handshake = Handshake.None
                mobjPort.Parity = Parity.None
                mobjPort.ReadBufferSize = 1024
                mobjPort.ReadTimeout = 2000
                mobjPort.WriteTimeout = 2000
                mobjPort.ReceivedBytesThreshold = 1
                mobjPort.RtsEnable = True
                mobjPort.StopBits = StopBits.One
                mobjPort.Encoding = System.Text.Encoding.Default

                'open port with new parameters
                mobjPort.Open()
                Windows.Forms.Application.DoEvents()

                'ask for status word, if correct, the overlay is found
                If (mobjPort.IsOpen) Then
                    'get the buffer time between characters
                    'code hook used to determin buffer at customer sites
                    mintBufferTime = Val(GenFuncs.GetRegValue("BufferTime", 100))
                    If (mintBufferTime <= 0) Then
                        mintBufferTime = 100
                        GenFuncs.SetRegValue("BufferTime", mintBufferTime.ToString())
                    End If

                    Threading.Thread.Sleep(mintBufferTime)
                    mobjPort.BaseStream.Flush()

                    ' A valid reply has at least 9 characters: STX, "FSW", four hex digits and
                    ' ETX; the four digits are the two status bytes.
                    If (Me.SendCommand(STX & GetStatusSeq & ETX, 9, True, strTemp) = True) AndAlso (strTemp.Length >= 9) AndAlso (strTemp.Substring(0, 1) = STX) AndAlso (strTemp.Substring(1, 3) = "FSW") Then
                        'this is a hex number, resend as is and turn on location mode (20H vice 00H)
                        strTemp = strTemp.Substring(4, 4)

                        'check whether the unit reports its units of measure
                        Me.mstrVersion = "VT150 Pre-Imperial Units"
                        Me.mbolUnitFix = False
                        strRetVal = ""
                        ' The substring skips STX and the three-letter code and ends at the ETX,
                        ' e.g. "+0012.3F"; a final 'M' or 'F' marks a unit that reports its units,
                        ' and a malformed reply leaves the older settings in place.
                        If (Me.SendCommand(STX & GetCounterSeq & ETX, 13, True, strRetVal)) Then
                            Try
                                strRetVal = strRetVal.Substring(strRetVal.IndexOf(STX) + 4, strRetVal.IndexOf(ETX, strRetVal.IndexOf(STX)) - (strRetVal.IndexOf(STX) + 4))
                                'value for English is 'F' value for metric 'M'
                                If (strRetVal.Last() = "M") OrElse (strRetVal.Last() = "F") Then
                                    Me.mstrVersion = "VT150 Post Imperial Units"
                                    Me.mbolUnitFix = True
                                End If
                            Catch ex As Exception
                            End Try
                        End If

                        'define font used for this overlay type
                        objNewFont = New Font
                        With objNewFont
                            .SetActive = True
                            .SetIndex = 0
                            .SetIsFont = True
                            .SetIsGraphic = False
                            Me.mobjFonts.Add(objNewFont)	'create the entry in fonts collection
                            .SetColumns = 25	'can be whatever - does not represent anything in particular
                            .SetRows = 5		'can be whatever - does not represent anything in particular
                        End With

                        'defaults
                        Me.Reverse = False
                        'indicates use of English or Metric units
                        Me.Units = IGOB.UnitTypes.English	'can be English or Metric
                        Me.mobjLateral.SetEnabled = False
                        Me.mobjLateral.Value = False
                        Me.mobjInclination.SetEnabled = False
                        Me.mobjGrout.SetEnabled = False
                        'get current setting from the overlay 
                        bytStatus = Me.StringToByteArray(strTemp)

                        'read button emulation on (value 21H) and send back to the overlay
                        bytStatus(0) = bytStatus(0) Or Convert.ToInt32("00100001", 2)

                        'first try
                        Me.SendCommand(STX & SetStatusSeq & Me.ByteArrayToString(bytStatus) & ETX, 5, True)

                        'set new location range
                        strTemp = ""
                        ' Sends STN with the digit 5 and waits for a six-byte reply.
                        Me.SendCommand(STX & SetTextNumberSeq & "5" & ETX, 6, True, strTemp)

                        'Clears screen and set back to default
                        Me.Clear()

                        ' Clears the screen first, then writes the unit bit matching Units into
                        ' the status word.
                        UpdateStatusLine()
                        Me.mobjPort.BaseStream.Flush()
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
    ''' Turns bytes into contiguous uppercase hex, e.g. {&amp;H21, &amp;H00} gives "21-00", which
    ''' becomes "2100".
    ''' </summary>
    Private Function ByteArrayToString(ByVal ba As Byte()) As String
        Dim hex As String = BitConverter.ToString(ba)
        Return hex.Replace("-", "")
    End Function

    ''' <summary>
    ''' Parses hex two characters at a time, e.g. "2100" gives {&amp;H21, &amp;H00}; an even-length
    ''' string is expected.
    ''' </summary>
    Private Function StringToByteArray(ByVal hex As String) As Byte()
        Dim NumberChars As Integer
        Dim bytes As Byte()
        NumberChars = hex.Length
        ReDim bytes(NumberChars / 2 - 1)
        For i As Integer = 0 To NumberChars - 1 Step 2
            bytes(i / 2) = Convert.ToByte(hex.Substring(i, 2), 16)
        Next i
        Return bytes
    End Function

    ''' <summary>
    ''' CTS changes are ignored. Other changes wait 10 ms for the lines to settle, and only a
    ''' carrier-detect drop on an open, non-disposing port raises CarrierLost.
    ''' </summary>
    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        Try
            If (e.EventType <> SerialPinChange.CtsChanged) Then
                'in some cases deserves a little more stablization time before exiting
                Thread.Sleep(10)

                'this pin change event allows the detection of lost carrier 
                If (e.EventType = SerialPinChange.CDChanged) AndAlso Me.mobjPort.IsOpen AndAlso (Me.mobjPort.CDHolding = False) AndAlso (Not Me.mbolDisposing) Then
                    RaiseEvent CarrierLost()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Supplies raw values when mobjData builds display lines. A Location request reads the device
    ''' through the Location getter and formats the result, e.g. 12.34 becomes "0012.3 " with a
    ''' trailing space. RealTimeClock leaves strData untouched, and every other type gets an empty
    ''' string.
    ''' </summary>
    Private Sub DataRequest(ByRef strData As String, ByVal Type As MiviTix.IDataRow.ValueType) Handles mobjData.DataRequest
        Select Case Type
            'raw values required which will build the display line to be printed
            Case MiviTix.IDataRow.ValueType.Location
                strData = Me.Location.ToString("0000.0 ")
            Case MiviTix.IDataRow.ValueType.RealTimeClock
            Case Else
                'no data returned
                strData = ""
        End Select
    End Sub


    ''' <summary>
    ''' Location, Inclination and Pressure rows supplied from outside are removed as soon as they
    ''' change, because the device's own values take precedence; other data types are kept.
    ''' </summary>
    Private Sub RawDataChanged(ByVal Index As Integer) Handles mobjData.RawDataChanged
        Try
            If Not IsNothing(Me.mobjData.Item(Index)) Then
                'for the VT150, not needed but when something else comes along, onboard data will be data that the supplied values
                'are of no interest - the onboard is the master so clear the value and wait for it to be updated
                If (Me.mobjData.Item(Index).DataType = MiviTix.IDataRow.ValueType.Location) Then
                    Me.mobjData.Remove(Me.mobjData.Item(Index))
                ElseIf (Me.mobjData.Item(Index).DataType = MiviTix.IDataRow.ValueType.Inclination) Then
                    Me.mobjData.Remove(Me.mobjData.Item(Index))
                ElseIf (Me.mobjData.Item(Index).DataType = MiviTix.IDataRow.ValueType.Pressure) Then
                    Me.mobjData.Remove(Me.mobjData.Item(Index))
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Any compensation change switches compensation off again on this object immediately.
    ''' </summary>
    Private Sub CompensationChanged() Handles mobjCompensation.CompensationChanged
        Try
            'may require a status update for the overlay, right now there is no command support

            'not sure how to turn the function off but to set it off when
            'cancel override which is actually a toggle is pressed
            Me.mobjCompensation.Enabled = False     'turns off compensation for this unit, not cancel-override on the unit
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>Send the supplied command to the overlay.</summary>
    ''' <param name="Command">The string commmand to send</param>
    ''' <param name="intReceiveBytes">The number of expected reply bytes</param>
    ''' <param name="bolRetVal">True if a return value is expected else False</param>
    ''' <param name="strRetval">The expected return value</param>
    ''' <remarks>None.</remarks>
    Private Function SendCommand(ByVal Command As String, ByVal intReceiveBytes As Integer, ByVal bolRetVal As Boolean, Optional ByRef strRetval As String = "", Optional ByVal ForceMinWaitTime As Integer = 0) As Boolean
        ' Holding the lock on the instance for the whole exchange serializes callers from the UI
        ' and from the print thread. The lock is reentrant, so nested calls on one thread still
        ' proceed. ReceivedBytesThreshold is reused as the reply length to wait for.
        Dim bolTimeOut As Boolean = False
        Dim dtStart As Date = Nothing
        Dim intPass As Integer = 0

        Try
            If (Me.mobjPort.IsOpen) And (Not Me.mbolDisposing) Then
                SyncLock (Me)
                    mobjPort.ReceivedBytesThreshold = intReceiveBytes
                    mobjPort.BaseStream.Flush()
                    Windows.Forms.Application.DoEvents()
                    Threading.Thread.Sleep(10)
                    Me.mobjPort.Write(Command)

                    ' Blocks until the port reports no bytes left to write, so the reply timer
                    ' starts only after the whole frame has gone out.
                    Do
                        Me.mobjPort.BaseStream.Flush()
                        Windows.Forms.Application.DoEvents()
                        Threading.Thread.Sleep(10)
                    Loop While (mobjPort.BytesToWrite > 0)

                    dtStart = Now

                    ' Waits until at least the expected byte count has arrived or two seconds
                    ' pass. It then reads everything available, up to 101 bytes, with 10 ms
                    ' between bytes. The bytes are appended to strRetval, so callers pass an empty
                    ' string.
                    If (bolRetVal) Then
                        'wait for reply or dt > timeout
                        Do While mobjPort.BytesToRead < mobjPort.ReceivedBytesThreshold And ((Now - dtStart).TotalSeconds < 2)
                            Windows.Forms.Application.DoEvents()
                        Loop

                        intPass = 0
                        Do While mobjPort.BytesToRead > 0
                            strRetval = strRetval & Chr(mobjPort.ReadByte())
                            Windows.Forms.Application.DoEvents()
                            Threading.Thread.Sleep(10)

                            intPass = intPass + 1
                            If (intPass > 100) Then Exit Do
                        Loop
                    Else
                        ' When no reply is expected, pending input is discarded so stale bytes
                        ' cannot pollute the next reply.
                        mobjPort.DiscardInBuffer()    'ensure replies not expected are not buffered to cause a possible delay
                    End If
                    mobjPort.BaseStream.Flush()
                    Windows.Forms.Application.DoEvents()

                    'need to allow overlay time for internal processing
                    If (ForceMinWaitTime <= 0) Then
                        Threading.Thread.Sleep(mintBufferTime)
                    Else
                        Threading.Thread.Sleep(ForceMinWaitTime)
                    End If

                    Return (True)
                End SyncLock
            End If
            Return (False)
        Catch ex As Exception
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Reads the status word and rewrites only bit 6 (01000000) of its first byte: cleared for
    ''' English, set for Metric. For example, "6100" with English becomes 0x61 And 0xBF = 0x21,
    ''' which is sent as "2100". Nothing is written if the status reply is not valid.
    ''' </summary>
    Private Sub UpdateStatusLine()
        Dim bytStatus As Byte
        Dim bytUnitInUse As Byte
        Dim strData As String
        Dim bytStatusReply As Byte()

        bytStatus = Convert.ToInt32("01000000", 2)
        bytUnitInUse = Convert.ToInt32("01000000", 2)

        Try
            strData = ""
            ' get the current status setting if possible
            If Me.SendCommand(STX & GetStatusSeq & ETX, 9, True, strData) AndAlso (strData.Length >= 9) AndAlso (strData.Substring(0, 1) = STX) AndAlso (strData.Substring(1, 3) = "FSW") Then
                bytStatusReply = Me.StringToByteArray(strData.Substring(4, 4))
                If (Me.Units = IGOB.UnitTypes.English) Then
                    bytStatusReply(0) = bytStatusReply(0) And Convert.ToInt32("10111111", 2)
                Else
                    bytStatusReply(0) = bytStatusReply(0) Or Convert.ToInt32("01000000", 2)
                End If
                Me.SendCommand(STX & SetStatusSeq & Me.ByteArrayToString(bytStatusReply) & ETX, 5, True)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the print thread started by Refresh. It either writes the title, positioned by its
    ''' Position flags, or writes the current page of data lines, each sent as its own WTX command
    ''' at the current row and column.
    ''' </summary>
    Private Sub Print(ByVal objData As Object)
        Dim bolIsLocation As Boolean
        Dim intRow As Integer
        Dim strLine As String
        Dim objParameters As Collection
        Dim intRowToUse As Integer = 0
        Dim intLineToStartOn As Integer = 1
        Dim strDataToPrint As String = ""
        Dim intDataType As Integer = 0
        Dim bolInMTHREAD As Boolean = False

        Try
            ' This loop runs at most once and simply returns while disposing.
            While Me.mbolDisposing
                Exit Sub
            End While

            ' mbolPrinting lets only one Print run at a time. Waits while another print is running or
            ' refresh is held.
            Do While (mbolPrinting OrElse Me.HoldRefresh)
                Application.DoEvents()
            Loop

            mbolPrinting = True
            ' Marks that this call set mbolPrinting, so Finally clears mbolPrinting only when this call owns it.
            bolInMTHREAD = True

            ' Missing keys leave TYPE and STARTROW at 0; the request counts as location-only only
            ' when TYPE equals the Location value type.
            If (Not IsNothing(objData)) Then
                Try
                    objParameters = objData
                    Try
                        intDataType = objParameters.Item("TYPE")
                    Catch ex As Exception 'in case not entered
                    End Try

                    Try
                        intRowToUse = objParameters.Item("STARTROW")
                    Catch ex As Exception
                    End Try
                    objParameters = Nothing
                    bolIsLocation = (intDataType = IDataRow.ValueType.Location)
                Catch ex As Exception
                End Try
            End If

            ' Title mode. The title text goes through a temporary data row to get its displayable
            ' form. Refresh and Clear do nothing while HoldRefresh is set, so that temporary Add
            ' and Remove cannot start another print.
            If ((Style And IGOB.OverlayStyle.TitleOnly) = IGOB.OverlayStyle.TitleOnly) And (Not bolIsLocation) Then
                Dim miInternalLine As Integer
                Dim strPreText As String
                Dim strPostText As String
                Dim strTitleData As String
                Dim objTitle As DataRow
                Dim intStartLine As Integer
                Dim intMenuStartColumn As Integer
                Dim strColor As String

                strPreText = ""
                strPostText = ""
                strTitleData = ""
                intStartLine = 0
                intMenuStartColumn = 0
                Me.HoldRefresh = True
                objTitle = Me.mobjData.Add(Me.mobjTitle.Text)
                strTitleData = objTitle.DisplayableData()
                strColor = objTitle.ColorString
                Me.mobjData.Remove(objTitle)
                objTitle = Nothing
                Me.HoldRefresh = False

                ' This counts the CR separators, one less than the title's line count. Middle
                ' places it at Rows/2 minus that count: with 3 lines and 5 rows, 2.5 - 2 = 0.5,
                ' stored as 0. Bottom places it at Rows - 1 minus the count, giving 4 - 2 = 2. Any
                ' negative result is raised to 0.
                intStartLine = strTitleData.Split(ControlChars.Cr).GetUpperBound(0)

                If (Me.mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle Then intStartLine = (CType(Me.mobjFonts.ActiveFont, IFont).Rows / 2) - intStartLine

                If ((Me.mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom) Then intStartLine = (CType(Me.mobjFonts.ActiveFont, IFont).Rows - 1) - intStartLine
                If (Me.mobjTitle.Position And (ITitle.TextPosition.Middle Or ITitle.TextPosition.Bottom)) = 0 Then intStartLine = 0
                If intStartLine < 0 Then intStartLine = 0

                ' Center starts from column Columns/2 (25/2 = 12.5, stored as 12), and Right
                ' starts from Columns (25).
                If (Me.mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center Then intMenuStartColumn = CType(Me.mobjFonts.ActiveFont, IFont).Columns / 2
                If ((Me.mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right) Then intMenuStartColumn = (CType(Me.mobjFonts.ActiveFont, IFont).Columns)
                If intMenuStartColumn < 0 Then intMenuStartColumn = 0

                miInternalLine = 0
                ' Each title line is sent as STX "WTX", a two-digit row, ";", a two-digit column,
                ' ";", the text and ETX. For example, centring "ABCDEF" uses column 12 - 3 = 9,
                ' giving "WTX02;09;ABCDEF" on row 2.
                For Each strPreText In strTitleData.Split(ControlChars.Cr)
                    If (intMenuStartColumn > 0) Then
                        'Has a standard set position
                        If (Me.mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center Then
                            'Centers
                            Me.SendCommand(STX & WriteTextSeq & (intStartLine + miInternalLine).ToString("00") & ";" & (intMenuStartColumn - (strPreText.Length / 2)).ToString("00") & ";" & strPreText & ETX, 5, True)
                        ElseIf ((Me.mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right) Then
                            'Right-Justifies
                            Me.SendCommand(STX & WriteTextSeq & (intStartLine + miInternalLine).ToString("00") & ";" & (intMenuStartColumn - (strPreText.Length)).ToString("00") & ";" & strPreText & ETX, 5, True)
                        Else
                            'Left-Justifies
                            Me.SendCommand(STX & WriteTextSeq & (intStartLine + miInternalLine).ToString("00") & ";" & (intMenuStartColumn).ToString("00") & ";" & strPreText & ETX, 5, True)
                        End If
                    Else
                        'Takes default next line
                        Me.SendCommand(STX & WriteTextSeq & (intStartLine + miInternalLine).ToString("00") & ";" & (intMenuStartColumn).ToString("00") & ";" & strPreText & ETX, 5, True)
                    End If
                    Threading.Thread.Sleep(mintBufferTime)
                    miInternalLine = miInternalLine + 1
                Next
                ' The title path returns here; the Finally block still clears mbolPrinting.
                Exit Sub
            End If

            ' Page path: each CR-separated line of the page goes to row Row + n at the current
            ' Column, with line feeds removed. A location-only refresh prints nothing here.
            intRow = Row
            intLineToStartOn = 0
            If (Not bolIsLocation) Then
                strDataToPrint = Me.mobjData.PageData(intRow, mobjPages.Page, mobjPages.SetCount)
                For Each strLine In strDataToPrint.Split(ControlChars.Cr)
                    Me.SendCommand(STX & WriteTextSeq & (intRow + intLineToStartOn).ToString("00") & ";" & (Column).ToString("00") & ";" & strLine.Replace(Chr(10), "") & ETX, 5, True)
                    mobjPort.BaseStream.Flush()
                    Windows.Forms.Application.DoEvents()
                    Thread.Sleep(mintBufferTime)
                    intLineToStartOn = intLineToStartOn + 1
                Next
            End If
        Catch ex As Exception
            ' After any failure the port is flushed and then closed and reopened, unless
            ' disposing, so the next command starts on a fresh connection.
            Try
                mobjPort.BaseStream.Flush()
            Catch e As Exception
            End Try

            If (Not IsNothing(mobjPort)) AndAlso (Not Me.mbolDisposing) Then
                Try
                    mobjPort.Close()
                    mobjPort.Open()
                Catch e As Exception
                End Try
            End If
        Finally
            ' Only the call that set mbolPrinting clears it, so a call that exits early never
            ' releases another print's flag.
            If (bolInMTHREAD) Then mbolPrinting = False
        End Try

    End Sub


    ''' <summary>
    ''' The text after STX and the three-letter code, up to ETX, must be at least 8 characters long.
    ''' Val reads its leading number, e.g. "+0012.3F" gives 12.3. When the unit reports its units,
    ''' the trailing letter sets MyBase.Units and no conversion is made. Otherwise an English
    ''' setting converts metres to feet, e.g. 30.48 becomes 100.
    ''' </summary>
    Private Sub LocationQuery()
        'gets the location from the overlay
        Dim strReply As String
        Dim sngLocation As Single

        Try
            If (Not mobjPort Is Nothing) Then
                strReply = ""
                If (Me.SendCommand(STX & GetCounterSeq & ETX, 13, True, strReply)) Then
                    'need to parse the string to get just the location
                    If (strReply.IndexOf(STX) >= 0) AndAlso (strReply.IndexOf(ETX, strReply.IndexOf(STX)) > strReply.IndexOf(STX)) Then
                        strReply = strReply.Substring(strReply.IndexOf(STX) + 4, strReply.IndexOf(ETX, strReply.IndexOf(STX)) - (strReply.IndexOf(STX) + 4))
                        If (strReply.Length >= 8) Then
                            sngLocation = Val(strReply)
                            If (Me.mbolUnitFix) AndAlso (strReply.Last() = "M") Then
                                'value for English is 'F' value for metric 'M'
                                MyBase.Units = IGOB.UnitTypes.Metric
                            ElseIf (Me.mbolUnitFix) AndAlso (strReply.Last() = "F") Then
                                'value for English is 'F' value for metric 'M'
                                MyBase.Units = IGOB.UnitTypes.English
                            ElseIf Me.Units = IGOB.UnitTypes.English Then
                                'if units set for english, the overlay value is in metres
                                'so convert incoming to feet
                                sngLocation = (sngLocation / 0.3048)
                            End If
                            SetLocation = sngLocation
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " * * * Class Scope Variables and Events * * * "

    ''' <summary>
    ''' Set by Print while it is sending; any other Print call spins until it is cleared.
    ''' </summary>
    Private mbolPrinting As Boolean

#End Region

    ''' <summary>
    ''' Clears the screen, marks the object as disposing, and then waits for the print thread.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim iTimeOut As Long = 0

        Try
            ' Set after the final clear so that commands and property writers stop acting during disposal.
            Me.Clear()
            Me.mbolDisposing = True

            ' Waits about 2000 polls of at least 1 ms before aborting the print thread. The
            ' Finally block drops the thread reference and disposes the base object even if
            ' waiting fails.
            If Not IsNothing(Me.objPrintThread) Then
                Do While Me.objPrintThread.IsAlive
                    Windows.Forms.Application.DoEvents()
                    Threading.Thread.Sleep(1)

                    iTimeOut = iTimeOut + 1
                    If (iTimeOut >= 2000) Then
                        Me.objPrintThread.Abort()
                    End If
                Loop
            End If
        Catch ex As Exception
        Finally
            Me.objPrintThread = Nothing
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Colour changes on data rows are ignored.
    ''' </summary>
    Protected Overrides Sub DataColorChanged(ByVal Index As Integer)
    End Sub
End Class
