Imports System.IO.Ports
Imports System.Windows.Forms

<System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.Guid("7BF6DB98-6195-4d40-8B3C-14928BC2A70E")>
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(ILocationChanged))>
Public Class PassivePOD
    Inherits GOB

    ''' <summary>
    ''' Event for location changed
    ''' </summary>
    Public Event LocationChanged As LocationChangedDelegate

    ''' <summary>
    '''  Event for lost RS-422 signal (GOB)
    ''' </summary>
    Public Event CarrierLost As CarrierLostDelegate

    ''' <summary>
    ''' local variable to hold the current location
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private msngLocation As Single = -999999
    ''' <summary>
    ''' the global white level of the font
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private mintWhite As Integer = 93
    ''' <summary>
    ''' the global blackness level of the font
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private mintBlack As Integer = 132
    ''' <summary>
    ''' do we display the font in reverse mode
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private mbolReverse As Boolean = False

    ''' <summary>
    ''' the state of data being queried from the device
    ''' </summary>
    Private Enum State
        ''' <summary>
        ''' Only one of these is in effect at a time, even though the values are bit flags.
        ''' </summary>
        None = 0
        Status = 1
        Total = 2
        CurrentFont = 4
        Fonts = 8
        Graphics = 16
        Columns = 32
        Rows = 64
        Location = 128
    End Enum

    ''' <summary>
    ''' current state of the overlay text configuration
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private menuState As State = State.None ' keep track of which response to expect
    ''' <summary>
    ''' mode that overlaid text rendered (font or graphic, graphics not used)
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private menuMode As IGOB.OverlayMode = IGOB.OverlayMode.Font

    ''' <summary>
    ''' thread to stream overlay data
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Private objPrintThread As System.Threading.Thread = Nothing
    ''' <summary>
    ''' thread to query the overlay for location data
    ''' </summary>
    Private objLocationQueryThread As System.Threading.Thread = Nothing

    ''' <summary>
    ''' raises the carrier lost event when the carrier detect signal drops
    ''' </summary>
    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        Try
            ' CTS changes are ignored. After a 10 ms pause CD is read again, so CarrierLost fires
            ' only if the carrier is still absent on an open port and no shutdown is under way.
            If e.EventType <> SerialPinChange.CtsChanged Then
                Threading.Thread.Sleep(10)
                If e.EventType = SerialPinChange.CDChanged AndAlso mobjPort.IsOpen AndAlso Not mobjPort.CDHolding AndAlso Not mbolDisposing Then
                    RaiseEvent CarrierLost()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' handles data requests for location and time (turns a column name into specific data)
    ''' </summary>
    Private Sub DataRequest(ByRef strData As String, ByVal Type As IDataRow.ValueType) Handles mobjData.DataRequest
        Select Case Type
            ' Example: 12.3 becomes "0012.3 ", which includes a trailing space.
            Case IDataRow.ValueType.Location : strData = Location.ToString("0000.0 ")
            Case IDataRow.ValueType.RealTimeClock : strData = Now.ToString("T")
            Case Else : strData = ""
        End Select
    End Sub

    ''' <summary>
    '''  Releases the current instance of the object from COM access (DCom use)
    ''' </summary>
    Public Overrides Sub ReleaseObject()
        ' Dispose runs before the base release so the threads are stopped first.
        Me.Dispose()
        MyBase.ReleaseObject()
    End Sub

    ''' <summary>
    ''' type of overlay (PODPassive if the port is open, otherwise whatever is set as the original type)
    ''' </summary>
    Public Overrides ReadOnly Property Type() As IGOB.OverlayTypes
        Get
            Try
                If mobjPort.IsOpen Then Return IGOB.OverlayTypes.PODPassive
                Return MyBase.Type
            Catch ex As Exception
                ' Any failure reading the port reports None.
                Return IGOB.OverlayTypes.None
            End Try
        End Get
    End Property

    ''' <summary>
    ''' For the active  test handler enables projects to look at, or fix issues without needing to setup a complete system.
    ''' </summary>
    ''' <param name="bolOK">Should be True if the interface tested good, False if not</param>
    ''' <param name="ErrorType">Enumeration of the type of error that the test encountered</param>
    ''' <param name="ErrorText">The ErrorText should be some type of expanded description of what the problem was. The developer is able to use either the ErrorType or ErrorText field to determine an appropriate course of action.</param>
    Friend Sub PassivePOD_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As ILocationChanged.ErrorType, ByRef ErrorText As String) Handles MyBase.OverlayTest
        Try
            ' # Force a test to fail
            bolOK = False

            ' # the port must be open to communicate 
            If mobjPort.IsOpen Then

                ' Now that the port is open, close it so that everything is initalized and ready.
                mobjPort.Close()
                Application.DoEvents()
                System.Threading.Thread.Sleep(200)

                ' The old query thread is stopped before the port is reconfigured, so no {Q goes
                ' out while the device is being set up.
                If Not IsNothing(objLocationQueryThread) Then objLocationQueryThread.Abort()
                objLocationQueryThread = Nothing
                mobjPort.BaudRate = 57600
                mobjPort.DataBits = 8
                mobjPort.DiscardNull = False
                mobjPort.DtrEnable = True
                mobjPort.Handshake = Handshake.XOnXOff
                mobjPort.Parity = Parity.None
                mobjPort.ReadBufferSize = 1024
                mobjPort.ReadTimeout = 2000
                mobjPort.WriteTimeout = 500
                mobjPort.ReceivedBytesThreshold = 3
                mobjPort.RtsEnable = True
                mobjPort.StopBits = StopBits.One
                mobjPort.Encoding = System.Text.Encoding.Default

                ' # open the port for communication
                mobjPort.Open()
                ' # at this point with the port opened and ready, we want to process all pending events and data coming into the port.
                Application.DoEvents()

                ' # Check if the port actually opened.
                If mobjPort.IsOpen Then
                    ' Each query sets menuState to the reply it expects, and DataReceived sets it
                    ' back to None once a reply is handled. If the state is still not None after
                    ' the wait, that step counts as failed and the chain stops with its error.
                    menuState = State.Status
                    ' Each threshold is matched to the size of the reply expected next, so
                    ' DataReceived fires once enough of that reply has arrived.
                    mobjPort.ReceivedBytesThreshold = 6
                    ' we have to increase the buffer time as most overlays tend to have slow responses
                    If GetRegValue("BufferTime", 100) = "100" Then SetRegValue("BufferTime", "100")
                    ' Every wait uses the BufferTime registry value in ms, with a default of 100.
                    Threading.Thread.Sleep(CInt(GetRegValue("BufferTime", 100)))
                    mobjPort.BaseStream.Flush()
                    mobjPort.Write("{S")
                    Threading.Thread.Sleep(CInt(GetRegValue("BufferTime", 100)))
                    ' The status step also needs a version that passed the letter check, not just
                    ' any reply.
                    If menuState = State.None And mstrVersion.Length > 0 Then
                        Threading.Thread.Sleep(CInt(GetRegValue("BufferTime", 100)))
                        mobjPort.ReceivedBytesThreshold = 1
                        mobjPort.BaseStream.Flush()
                        menuState = State.Total
                        mobjPort.ReceivedBytesThreshold = 3
                        ' The total count ({M) creates the font entries, so it must run before {J,
                        ' {K and {N, which look entries up by index.
                        mobjPort.Write("{M")
                        Threading.Thread.Sleep(CInt(GetRegValue("BufferTime", 100)))
                        If menuState = State.None Then
                            Threading.Thread.Sleep(CInt(GetRegValue("BufferTime", 100)))
                            mobjPort.ReceivedBytesThreshold = 1
                            mobjPort.BaseStream.Flush()
                            menuState = State.Fonts
                            mobjPort.ReceivedBytesThreshold = 5
                            mobjPort.Write("{J")
                            Threading.Thread.Sleep(CInt(GetRegValue("BufferTime", 100)))
                            If menuState = State.None Then
                                Threading.Thread.Sleep(CInt(GetRegValue("BufferTime", 100)))
                                mobjPort.ReceivedBytesThreshold = 1
                                mobjPort.BaseStream.Flush()
                                menuState = State.Graphics
                                mobjPort.ReceivedBytesThreshold = 2
                                mobjPort.Write("{K")
                                Threading.Thread.Sleep(CInt(GetRegValue("BufferTime", 100)))
                                If menuState = State.None Then
                                    menuState = State.CurrentFont
                                    mobjPort.BaseStream.Flush()
                                    mobjPort.ReceivedBytesThreshold = 3
                                    mobjPort.Write("{N")
                                    Threading.Thread.Sleep(500)
                                    If menuState = State.None Then
                                        menuState = State.Columns
                                        mobjPort.BaseStream.Flush()
                                        mobjPort.Write("{R")
                                        Threading.Thread.Sleep(500)
                                        If menuState = State.None Then
                                            menuState = State.Rows
                                            mobjPort.BaseStream.Flush()
                                            mobjPort.Write("{T")
                                            Threading.Thread.Sleep(500)
                                            If menuState = State.None Then
                                                ' From here on menuState stays Location, so every
                                                ' later reply is parsed as a location frame.
                                                menuState = State.Location
                                                mobjPort.BaseStream.Flush()
                                                If NegativeLocation Then
                                                    mobjPort.ReceivedBytesThreshold = 6
                                                Else
                                                    mobjPort.ReceivedBytesThreshold = 5
                                                End If
                                                ' The query thread starts only after every
                                                ' configuration step has succeeded.
                                                objLocationQueryThread = New System.Threading.Thread(AddressOf LocationQuery)
                                                objLocationQueryThread.Start()
                                                bolOK = True
                                            Else
                                                ErrorType = ILocationChanged.ErrorType.TotalRows
                                                ErrorText = "Unable to retrieve the number of rows in the current font."
                                            End If
                                        Else
                                            ErrorType = ILocationChanged.ErrorType.TotalColumns
                                            ErrorText = "Unable to retrieve the number of columns in the current font."
                                        End If
                                    Else
                                        ErrorType = ILocationChanged.ErrorType.CurrentFont
                                        ErrorText = "Unable to retrieve current font installed in the overlay device."
                                    End If
                                Else
                                    ErrorType = ILocationChanged.ErrorType.NumberofGraphics
                                    ErrorText = "Unable to retrieve number of graphics installed in the overlay device."
                                End If
                            Else
                                ErrorType = ILocationChanged.ErrorType.NumberofFonts
                                ErrorText = "Unable to retrieve number of fonts installed in the overlay device."
                            End If
                        Else
                            ErrorType = ILocationChanged.ErrorType.TotalNumberFontsGraphics
                            ErrorText = "Unable to retrieve total number of fonts installed in the overlay device."
                        End If
                    Else
                        ErrorType = ILocationChanged.ErrorType.Status
                        ErrorText = "Status not received."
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
        End Try
    End Sub

    ''' <summary>
    ''' Thread function that queries the overlay about its current location
    ''' </summary>
    Private Sub LocationQuery()
        Try
            Do Until mbolDisposing
                If Not IsNothing(mobjPort) Then
                    ' The thread object is the lock shared by every port writer, so a query never
                    ' interleaves with another command.
                    SyncLock objLocationQueryThread
                        Try
                            ' # Write the location request command to the comm port.
                            mobjPort.Write("{Q")
                        Catch ex As Exception
                            ' # In the case of exception we should attempt to flush the port and then close it and reopen to establish communication.
                            Try
                                mobjPort.BaseStream.Flush()
                            Catch innerEx As Exception

                            End Try
                            Try
                                mobjPort.Close()
                                ' # let the application process pending events before the port is reopened
                                Application.DoEvents()
                                ' # Wait 200 ms for all classes to cleanup
                                Threading.Thread.Sleep(200)
                                ' # now that every thing is cleaned up we can open the port again.
                                mobjPort.Open()
                            Catch reopenEx As Exception

                            End Try
                        End Try
                        ' This waits up to 2000 ms. A location reply pulses the monitor, so the
                        ' next {Q goes out as soon as the last answer is in.
                        Threading.Monitor.Wait(objLocationQueryThread, 2000)
                    End SyncLock
                End If
            Loop
        Catch ex As Exception
            ' # continue
        End Try
    End Sub

    ''' <summary>
    ''' handles and interprets data received on comm port
    ''' </summary>
    Private Sub DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles mobjPort.DataReceived
        Static strDataIn As String = "" ' holds incoming data in raw binary form
        Static strData As String = "" ' holds translated data into ASCII
        Dim anyBuffer(1024) As Char

        Try
            ' if the user is trying to shutdown then don't allow buffer to grow
            If mbolDisposing = True Then
                mobjPort.ReadExisting() ' strips the data off the buffer
                ' A threshold this high stops further DataReceived events during shutdown; the
                ' data already buffered was discarded just above.
                mobjPort.ReceivedBytesThreshold = 9999999

                Exit Sub
            End If

            anyBuffer.Initialize()

            Do
                Array.Clear(anyBuffer, 0, anyBuffer.GetUpperBound(0))
                mobjPort.Read(anyBuffer, 0, 1023)
                ' strDataIn drops the null padding from the fixed 1024-char buffer; strData keeps
                ' it.
                strDataIn = (strDataIn & New String(anyBuffer)).Replace(ControlChars.NullChar, "").Trim
                strData = (strData & New String(anyBuffer)).Trim
            Loop While mobjPort.BytesToRead > 0

            Select Case menuState
                Case State.Location ' # {Q
                    If NegativeLocation = True Then
                        If strDataIn.Length >= 6 Then
                            ' Signed replies are 6-char frames made of a sign and five digits in
                            ' tenths. The later of the last "+" and last "-" marks the newest
                            ' frame, so "+01234" gives 123.4 and "-00050" gives -5.0.
                            Dim PIndex As Integer = strDataIn.LastIndexOf("+") ' last index of the + char
                            Dim MIndex As Integer = strDataIn.LastIndexOf("-") ' last index of the - char

                            ' if the + index is greater than the complete length then the complete data was not received  
                            ' however, if the + greater than the - we know that the negative data is actually the complete data
                            If (PIndex + 6 <= strDataIn.Length And PIndex > MIndex) Then ' if the last received data is a +  & + is greater than the - then set current location as the + value
                                SetLocation = Convert.ToSingle(Val(strDataIn.Substring(PIndex, 6))) / 10 ' divided by 10 to factor out decimal place
                                strDataIn = strDataIn.Substring(PIndex + 6)
                                strData = strData.Substring(strData.LastIndexOf("+") + 6)

                            ElseIf (MIndex + 6 <= strDataIn.Length And MIndex > PIndex) Then ' if the last received data is a - & - is greater than the + then set current location as the - value
                                SetLocation = Convert.ToSingle(Val(strDataIn.Substring(MIndex, 6))) / 10 ' divided by 10 to factor out decimal place
                                strDataIn = strDataIn.Substring(MIndex + 6)
                                strData = strData.Substring(strData.LastIndexOf("-") + 6)

                            ElseIf (PIndex + 6 <= strDataIn.Length) Then ' if none of the conditions are met, but it contains a + value set as current location
                                SetLocation = Convert.ToSingle(Val(strDataIn.Substring(PIndex, 6))) / 10 ' divided by 10 to factor out decimal place
                                strDataIn = strDataIn.Substring(PIndex + 6)
                                strData = strData.Substring(strData.LastIndexOf("+") + 6)

                            ElseIf (MIndex + 6 <= strDataIn.Length) Then ' if none of the conditions are met, but it contains a - value set as current location
                                SetLocation = Convert.ToSingle(Val(strDataIn.Substring(MIndex, 6))) / 10 ' divided by 10 to factor out decimal place
                                strDataIn = strDataIn.Substring(MIndex + 6)
                                strData = strData.Substring(strData.LastIndexOf("-") + 6)

                            End If
                        End If
                    Else
                        If strDataIn.Length >= 5 Then
                            ' # below units reflects 1/10 of a mm per. As found in Serial documentation.
                            SetLocation = CDbl(Val(strDataIn.Substring(strDataIn.Length - (strDataIn.Length Mod 5) - 5, 5))) / 10
                            ' Keeps only the trailing partial frame (the 2 chars in the example)
                            ' so the next read can complete it.
                            strDataIn = strDataIn.Substring(strDataIn.Length - (strDataIn.Length Mod 5))
                            strData = strData.Substring(strData.Length - (strData.Length Mod 5))
                        End If
                    End If
                    ' notify and wake up thread / queries for location 
                    SyncLock objLocationQueryThread
                        Threading.Monitor.Pulse(objLocationQueryThread)
                    End SyncLock

                Case State.Status
                    Try
                        mstrVersion = strDataIn.Trim
                        ' The version is the 6 chars starting at "GOB". A final letter outside "F"
                        ' to "Z" clears it, and the empty version then fails the status step of
                        ' the overlay test.
                        mstrVersion = mstrVersion.Substring(mstrVersion.IndexOf("GOB"), 6) ' grab the latest version from the out
                        If mstrVersion.Substring(mstrVersion.Length - 1).ToString < "F" Or mstrVersion.Substring(mstrVersion.Length - 1).ToString > "Z" Then
                            mstrVersion = "" ' Not supported - wrong overlay
                        End If
                    Catch ex As Exception
                        mstrVersion = "" ' Not supported - wrong overlay
                    End Try
                    strDataIn = ""
                    strData = ""
                    menuState = State.None

                Case State.Columns ' # {R
                    If IsNumeric(strDataIn) Then
                        ' The reply's character order is reversed before conversion, so "42"
                        ' becomes 24.
                        strDataIn = StrReverse(strDataIn)
                        Try
                            DirectCast(mobjFonts.ActiveFont, Font).SetColumns = CInt(Val(strDataIn))
                        Catch ex As Exception

                        End Try
                    End If
                    strDataIn = ""
                    strData = ""
                    menuState = State.None

                Case State.Rows ' # {T
                    If IsNumeric(strDataIn) Then
                        strDataIn = StrReverse(strDataIn)
                        Try
                            DirectCast(mobjFonts.ActiveFont, Font).SetRows = CInt(Val(strDataIn))
                        Catch ex As Exception

                        End Try
                    End If
                    strDataIn = ""
                    strData = ""
                    menuState = State.None

                Case State.CurrentFont ' # {N
                    If IsNumeric(strDataIn) Then
                        mobjFonts.Item(CInt(Val(strDataIn))).SetActive = True
                    End If
                    strDataIn = ""
                    strData = ""
                    menuState = State.None

                Case State.Total ' # {M
                    If IsNumeric(strDataIn) Then
                        ' A total of n creates font entries 0 to n-1; a total of 0 creates none.
                        For anyIndex As Integer = 0 To CInt(Val(strDataIn) - 1)
                            Dim anyFont As Font = New Font
                            mobjFonts.Add(anyFont, anyIndex)
                            anyFont = Nothing
                        Next
                    End If
                    strDataIn = ""
                    strData = ""
                    menuState = State.None

                Case State.Fonts ' # {J
                    ' The reply is a list of indices separated by semicolons; pieces that are not
                    ' numbers are skipped.
                    For Each anyFont As String In Split(strDataIn, ";")
                        If IsNumeric(anyFont) Then
                            mobjFonts.Item(CInt(Val(anyFont))).SetIsFont = True
                            mobjFonts.Item(CInt(Val(anyFont))).SetIsGraphic = False
                        End If
                    Next
                    strDataIn = ""
                    strData = ""
                    menuState = State.None

                Case State.Graphics ' # {K
                    For Each anyFont As String In Split(strDataIn, ";")
                        If IsNumeric(anyFont) Then
                            mobjFonts.Item(CInt(Val(anyFont))).SetIsFont = False
                            mobjFonts.Item(CInt(Val(anyFont))).SetIsGraphic = True
                        End If
                    Next
                    strDataIn = ""
                    strData = ""
                    menuState = State.None
                Case Else
                    strDataIn = ""
                    strData = ""
            End Select
        Catch ex As System.IO.IOException
            ' After a read I/O error the buffers are dropped and the port is reopened.
            strDataIn = ""
            strData = ""
            Try
                mobjPort.Close()
                mobjPort.Open()
            Catch exReopen As Exception
            End Try
        Catch ex As Exception
            strDataIn = ""
            strData = ""
        Finally
            ' Once the buffer passes 50 chars with no frame consumed, everything is dropped, so a
            ' stream with no matching frame cannot grow without limit.
            If strDataIn.Length > 50 Then
                strDataIn = ""
                strData = ""
            End If
        End Try
    End Sub

    ''' <summary>
    ''' closes all threads and cleans up 
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' One counter covers both waits: after 2000 iterations of at least 1 ms each, the thread
        ' still running is aborted, and the second wait gets no fresh allowance.
        Dim lngCount As Long = 0

        Try
            ' The display is cleared, then the flag is set so the loops, handlers and setters stop starting new work.
            Me.Clear()
            mbolDisposing = True
            If Not IsNothing(objPrintThread) Then
                Do Until objPrintThread.IsAlive = False
                    Application.DoEvents()
                    Threading.Thread.Sleep(1)
                    lngCount += 1
                    If lngCount >= 2000 Then objPrintThread.Abort()
                Loop
            End If
            If Not IsNothing(objLocationQueryThread) Then
                Do Until objLocationQueryThread.IsAlive = False
                    Application.DoEvents()
                    Threading.Thread.Sleep(1)
                    lngCount += 1
                    If lngCount >= 2000 Then objLocationQueryThread.Abort()
                Loop
            End If
        Catch ex As Exception

        Finally
            objPrintThread = Nothing
            objLocationQueryThread = Nothing
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Handles changing the current overlay font in use by the overlay device
    ''' </summary>
    Private Sub ActiveFontChanged(ByVal Index As Integer) Handles mobjFonts.ActiveChanged
        Try
            If Not mbolDisposing Then
                SyncLock objLocationQueryThread
                    ' A new font can change the grid, so columns and rows are queried again. The
                    ' lock is held across both waits, which keeps {Q out of the way.
                    mobjPort.Write("{F" & Index)
                    menuState = State.Columns
                    mobjPort.Write("{R")
                    Threading.Thread.Sleep(500)
                    If menuState = State.None Then
                        menuState = State.Rows
                        mobjPort.Write("{T")
                        Threading.Thread.Sleep(500)
                        menuState = State.Location
                    End If
                End SyncLock
            End If
        Catch ex As Exception

        Finally
            ' Location is restored even on failure, so later replies are still parsed as location
            ' frames.
            menuState = State.Location
        End Try
    End Sub

    ''' <summary>
    ''' clear the display attached to the overlay
    ''' </summary>
    Public Overrides Sub Clear()
        Try
            If Not HoldRefresh And Not mbolDisposing Then
                ' # we have to hold the refresh so it gives the system a chance to breath and actually 
                ' clear the hardware for us without glitching and making us wait on the thread here
                ' waiting for empty serial buffers would be not the correct approach for this type of hardware
                HoldRefresh = True
                ' A write requires the query thread object to exist: SyncLock on Nothing raises an
                ' exception, which the Catch below absorbs, so nothing is sent.
                SyncLock objLocationQueryThread
                    mobjPort.Write("{AE")
                End SyncLock
                HoldRefresh = False ' # free our hold now
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Moves the display down one based on screen data still, it does not change the data at all, just shows data one row down based on screen size
    ''' </summary>
    Public Overrides Sub Down()
        Try
            ' Clearing before redrawing removes the text at the old offset.
            Row += 1
            Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' moves the display left one based on screen data still, it does not change the data at all, just shows data one column left based on screen size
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
    ''' CM8 models and newer overlay cards the values need to be handled differently.
    ''' Detects differences the passive overlay difference as needed.
    ''' </summary>
    Friend ReadOnly Property NegativeLocation() As Boolean
        Get
            Try
                ' A final version letter from "K" to "Z" selects signed 6-char location frames;
                ' "F" to "J", or no version, selects unsigned 5-char frames.
                Return (mstrVersion.Substring(mstrVersion.Length - 1) >= "K" And mstrVersion.Substring(mstrVersion.Length - 1) <= "Z")
            Catch ex As Exception
                Return False
            End Try

        End Get
    End Property

    ''' <summary>
    ''' updates overlay with a new value due to factoring in the compensation change. should raise a location changed event.
    ''' </summary>
    Public Overrides Property Location() As Single
        Get
            Return msngLocation
        End Get
        Set(ByVal value As Single)
            ' # holds the location that will be sent to the overlay
            Dim sngCalculatedLocation As Single


            Try

                ' An unchanged value, or a call during shutdown, sends nothing and raises no
                ' event.
                If msngLocation <> value And Not mbolDisposing Then
                    If Compensation.Enabled Then
                        ' Compensation divides before sending, and the result is rounded to one
                        ' decimal. Example: 100 with a compensation of 1.25 gives 80.0.
                        sngCalculatedLocation = value / Compensation.Value
                        sngCalculatedLocation = CSng(sngCalculatedLocation.ToString("0.0"))
                    Else
                        sngCalculatedLocation = value

                    End If

                    SyncLock objLocationQueryThread
                        If Not NegativeLocation Then
                            ' Unsigned devices store and send the absolute value, so -5.0 becomes
                            ' 5.0.
                            sngCalculatedLocation = System.Math.Abs(sngCalculatedLocation)
                            ' The value goes out as tenths in five digits: 80.0 becomes "{P00800".
                            mobjPort.Write("{P" & (sngCalculatedLocation * 10).ToString("00000")) ' multiplied by 10 to factor out decimal place
                            msngLocation = System.Math.Abs(value)
                        Else
                            If sngCalculatedLocation >= 0 Then
                                ' Signed devices need an explicit "+"; a negative value gets its
                                ' "-" from the format, so -5.0 becomes "{P-00050".
                                mobjPort.Write("{P+" & (sngCalculatedLocation * 10).ToString("00000")) ' multiplied by 10 to factor out decimal place
                            Else
                                mobjPort.Write("{P" & (sngCalculatedLocation * 10).ToString("00000")) ' multiplied by 10 to factor out decimal place
                            End If
                            msngLocation = value
                        End If
                    End SyncLock

                    RaiseEvent LocationChanged()
                End If
            Catch ex As Exception

            End Try

        End Set
    End Property

    ''' <summary>
    ''' Updates the overlay with a new value due to location change. Raises a LocationChanged event
    ''' </summary>
    ''' <remarks>Only used internally as a private set location, used only from the query location</remarks>
    Protected Friend WriteOnly Property SetLocation() As Single
        Set(ByVal value As Single)

            If Compensation.Enabled Then
                ' Compensation multiplies here, which undoes the division in Location. Example: a
                ' raw 80.0 with 1.25 gives 100.0.
                value = Convert.ToSingle((Compensation.Value * value).ToString("0.0"))
            End If

            ' The event is raised only for a changed value, so repeated identical frames stay
            ' silent.
            If msngLocation <> value And Not mbolDisposing Then
                msngLocation = value
                RaiseEvent LocationChanged()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Controls when the data is actually sent to the com port for display
    ''' </summary>
    Private Sub Print(ByVal objData As Object)
        Static bolPrint As Boolean
        Dim objCurrentRow As DataRow = Nothing
        Dim i As Integer = 1
        Dim strData As String = ""
        Dim numType As IDataRow.ValueType = IDataRow.ValueType.Normal
        Dim intRow As Integer = 0
        Dim bolLocation As Boolean = False
        Dim bolRTC As Boolean = False
        Dim bolBusy As Boolean = False

        Try
            If mbolDisposing Then
                Exit Sub
            End If

            ' bolPrint is Static, so it is shared by every print thread. This waits until no other
            ' print is running and no refresh hold is in place.
            Do Until Not (bolPrint Or HoldRefresh)
                Application.DoEvents()
            Loop

            ' bolBusy records that this call took bolPrint, so only this call clears it in
            ' Finally; the early exit above leaves it untouched.
            bolPrint = True
            bolBusy = True

            If Not IsNothing(objData) Then
                Try
                    With DirectCast(objData, Collection)
                        Try
                            numType = CType(.Item("TYPE"), IDataRow.ValueType)
                        Catch ex As Exception
                            ' catch only
                        End Try
                        Try
                            intRow = CInt(.Item("STARTROW"))
                        Catch ex As Exception
                            ' catch only
                        End Try
                    End With
                    bolLocation = (numType = IDataRow.ValueType.Location)
                    bolRTC = (numType = IDataRow.ValueType.RealTimeClock)
                Catch ex As Exception
                    ' catch only
                End Try
            End If

            ' # does the .style have title only
            If (Style And IGOB.OverlayStyle.TitleOnly) = IGOB.OverlayStyle.TitleOnly And Not bolLocation And Not bolRTC Then
                Dim strString As String = ""
                Dim strMessage As String = ""
                Dim intRowOffset As Integer = 0
                Dim intColOffset As Integer = 0

                ' # hold the data from being sent while we generate it so if it refreshes it isn't sent again as a new message and accidently cleared in the process
                HoldRefresh = True

                objCurrentRow = mobjData.Add(mobjTitle.Text)
                strData = objCurrentRow.DisplayableData(False)
                mobjData.Remove(objCurrentRow)
                objCurrentRow = Nothing

                HoldRefresh = False

                intRowOffset = strData.Split(ControlChars.Cr).GetUpperBound(0)
                Select Case True
                    Case (mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle
                        ' Middle: half the rows minus the extra title lines. Example: 16 rows and
                        ' a 3-line title (upper bound 2) give 8 - 2 = 6.
                        intRowOffset = CInt(mobjFonts.ActiveFont.Rows / 2 - intRowOffset)
                    Case (mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom
                        ' Bottom: last row index minus the extra lines. Example: 16 rows and 3
                        ' lines give 15 - 2 = 13.
                        intRowOffset = (mobjFonts.ActiveFont.Rows - 1) - intRowOffset
                    Case Else
                        intRowOffset = 0
                End Select

                If intRowOffset < 0 Then
                    intRowOffset = 0
                End If

                Select Case True
                    Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                        intColOffset = CInt(mobjFonts.ActiveFont.Columns / 2)
                    Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                        intColOffset = mobjFonts.ActiveFont.Columns
                End Select

                If intColOffset < 0 Then
                    intColOffset = 0
                End If

                i = 0

                For Each strMessage In strData.Split(ControlChars.Cr)
                    If intColOffset > 0 Then
                        Select Case True
                            Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                                ' Cursor commands are "{C" followed by a 2-digit column and a
                                ' 2-digit row. Centering puts the line's midpoint at half the
                                ' width, so 40 columns and a 10-char line give column 20 - 5 = 15.
                                strString &= "{C" & CInt(intColOffset - strMessage.Length / 2).ToString("00") & (intRowOffset + i).ToString("00") & strMessage
                            Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                                strString &= "{C" & (intColOffset - strMessage.Length).ToString("00") & (intRowOffset + i).ToString("00") & strMessage
                            Case Else
                                ' left align
                                strString &= "{C" & intColOffset.ToString("00") & (intRowOffset + i).ToString("00") & strMessage
                        End Select
                    Else
                        strString &= "{C00" & (intRowOffset + i).ToString("00") & strMessage
                    End If

                    i += 1
                Next

                ' Right now we are just sending it every time since it does not need a refresh
                SyncLock objLocationQueryThread
                    mobjPort.Write(strString)
                    ' The title is written in one piece, without the 10-char pacing. Exit Sub
                    ' still releases the lock and still runs Finally.
                    Exit Sub
                End SyncLock
            End If

            If Not bolLocation And Not bolRTC Then
                Dim intStartRow As Integer = Row
                ' Grab the pagedata
                strData = mobjData.PageData(intStartRow, mobjPages.Page, mobjPages.SetCount)
                ' Determine the start of the flush data
                strData = "{C" & Column.ToString("00") & intStartRow.ToString("00") & strData
                ' Replace each line break with a cursor position for the next row
                Do While strData.IndexOf(ControlChars.CrLf) >= 0
                    ' Each CrLf becomes a cursor move to the same column on the next row; i starts
                    ' at 1, so the second line lands on intStartRow + 1.
                    strData = strData.Substring(0, strData.IndexOf(ControlChars.CrLf)) & "{C" & Column.ToString("00") & (intStartRow + i).ToString("00") & strData.Substring(strData.IndexOf(ControlChars.CrLf) + ControlChars.CrLf.Length)
                    i += 1
                Loop

            Else
                If Not IsNothing(mobjData.Row(numType)) Then ' # this type of data is defined in the display data rows
                    ' Location and clock rows are drawn only when their row is on the visible
                    ' page.
                    If mobjData.Row(numType).Page = mobjPages.Page Then ' only draw the data when it is on the visible page
                        i = intRow
                        For Each objCurrentRow In mobjData
                            If objCurrentRow.DataType = numType Then ' location, free type or time
                                strData = (objCurrentRow.ColorString & "{C" & Column.ToString("00") & i.ToString("00")) & objCurrentRow.DisplayableData(False)
                                Exit For
                            Else
                                If objCurrentRow.DisplayableData(False).IndexOf(ControlChars.CrLf) >= 0 Then
                                    ' Rows before the matching one advance i by their line count:
                                    ' a 3-line row adds 2 here plus 1 below. An empty row adds
                                    ' nothing, because the -1 cancels the +1.
                                    i += (objCurrentRow.DisplayableData(False).Split(ControlChars.Cr).GetLength(0) - 1)
                                Else
                                    If String.IsNullOrEmpty(objCurrentRow.DisplayableData(False)) Then
                                        i -= 1
                                    End If
                                End If
                                i += 1
                            End If
                        Next objCurrentRow
                    Else
                        ' no data as it is not on the visible page, do not draw.
                    End If
                End If
            End If
            SyncLock objLocationQueryThread
                Do While strData.Length > 0

                    ' Output goes in chunks of at most 10 chars, and each chunk waits until the
                    ' port's output buffer is empty before the next is sent.
                    If strData.Length < 10 Then
                        mobjPort.Write(strData)
                        Do
                            Threading.Thread.Sleep(10)
                        Loop While (mobjPort.BytesToWrite > 0)      ' keeps the time in the proper order (serial buffer time)
                        strData = ""
                    Else
                        mobjPort.Write(strData.Substring(0, 10))
                        Do
                            Threading.Thread.Sleep(10)
                        Loop While (mobjPort.BytesToWrite > 0)      ' keeps the time in the proper order (serial buffer time)
                        strData = strData.Substring(10)
                    End If
                Loop
            End SyncLock

        Catch ex As Exception
            Try
                mobjPort.BaseStream.Flush()
            Catch exIn As Exception
                ' catch only
            End Try
            ' After any print failure the port is flushed, closed and reopened.
            Try
                mobjPort.Close()
                mobjPort.Open()
            Catch exReopen As Exception
            End Try
        Finally
            If bolBusy Then bolPrint = False

        End Try
    End Sub

    ''' <summary>
    ''' flushes accumulated data to overlay
    ''' </summary>
    ''' <param name="TypeOnly">which type only should be rerendered</param>
    ''' <param name="Syncronize">if called from outside the form</param>
    Public Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Dim intRow As Integer
        Dim anyCollection As Collection
        Dim strBuffered As String
        Dim ex As Exception
        Try
            ' Refreshes are ignored while HoldRefresh is set or during shutdown.
            If Not HoldRefresh And Not mbolDisposing Then
                '1. Grab the Row to start on from the Location Data row
                '2. Grab the PageData into a string 
                '3. Assign Starting row
                '4. Send message to bufferer function
                If IsNothing(objPrintThread) Then objPrintThread = New System.Threading.Thread(AddressOf Print)

                ' # wait for the thread to stop all activity and make that it is disconnected from its main function
                ' # before creating a new thread to handle the new request.
                Do While objPrintThread.IsAlive
                    Application.DoEvents()
                    Threading.Thread.Sleep(1)
                Loop

                If Not objPrintThread.IsAlive Then
                    ' Thread objects cannot be restarted once finished, so each refresh needs a
                    ' new one.
                    objPrintThread = Nothing ' # The threads are one time use only, after they end they can not be restarted they need recreated
                    objPrintThread = New System.Threading.Thread(AddressOf Print)

                    ' ## Build the data package
                    ' Collection is the data package being sent, Page stores the page to write, starting row will be set by the thread before getting the data
                    anyCollection = New Collection
                    ' The print thread reads "TYPE" and "STARTROW" from this collection; a missing
                    ' key leaves Normal and row 0.
                    anyCollection.Add(TypeOnly, "TYPE")
                    intRow = Row
                    strBuffered = mobjData.PageData(intRow, mobjPages.Page, mobjPages.SetCount)
                    anyCollection.Add(intRow, "STARTROW")

                    ' ## send the print request to the updated COM port thread
                    objPrintThread.Start(anyCollection)
                End If

                ' A synchronized call returns only after the print thread has ended and the output
                ' buffer has drained.
                If Syncronize Then
                    Do While objPrintThread.IsAlive
                        Application.DoEvents()
                        Threading.Thread.Sleep(1)
                    Loop

                    Do
                        Application.DoEvents()
                        Threading.Thread.Sleep(1)
                    Loop While (mobjPort.BytesToWrite > 0)
                End If
            End If
        Catch ex

        End Try

    End Sub

    ''' <summary>
    ''' moves the display right one based on screen data still, it does not change the data at all, just shows data one column right based on screen size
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
    ''' Moves the display up one based on screen data still, it does not change the data at all, just shows data one row up based on screen size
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
    ''' mode that overlaid text rendered (font or graphic, graphics not used)
    ''' </summary>
    Public Overrides Property Mode() As IGOB.OverlayMode
        Get
            Return menuMode
        End Get
        Set(ByVal value As IGOB.OverlayMode)
            If menuMode <> value Then
                ' The mode is only stored; no command is sent to the device.
                menuMode = value
            End If

        End Set
    End Property

    ''' <summary>
    ''' Controls the global font blacknessLevel
    ''' </summary>
    Public Overrides Property BlacknessLevel() As Integer
        Get
            Return mintBlack
        End Get
        Set(ByVal value As Integer)
            Dim bolDisposing As Boolean = False
            Try

                If mintBlack <> value And Not mbolDisposing Then
                    SyncLock objLocationQueryThread
                        ' The cached value is updated before the write, so a failed write still
                        ' leaves the new level stored.
                        mintBlack = value
                        ' The level goes out as one character whose code is the value, for example
                        ' 132.
                        mobjPort.Write("{X" & Chr(mintBlack))
                    End SyncLock
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Controls the global font whitenessLevel
    ''' </summary>
    Public Overrides Property WhitenessLevel() As Integer
        Get
            Return mintWhite
        End Get
        Set(ByVal value As Integer)
            Try
                If mintWhite <> value And Not mbolDisposing Then
                    SyncLock objLocationQueryThread
                        mintWhite = value
                        mobjPort.Write("{W" & Chr(mintWhite))
                    End SyncLock
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Controls the displayed state of the text being rendered as to whether its reversed or not
    ''' </summary>
    Public Overrides Property Reverse() As Boolean
        Get
            Return mbolReverse
        End Get
        Set(ByVal value As Boolean)

            Try
                If Not mbolDisposing Then
                    ' Unlike the levels, reverse mode is sent even when the value is unchanged.
                    mbolReverse = value
                    SyncLock objLocationQueryThread
                        If mbolReverse Then
                            mobjPort.Write("{EE")
                        Else
                            mobjPort.Write("{ED")
                        End If
                    End SyncLock

                End If
            Catch ex As Exception

            End Try

        End Set

    End Property

End Class
