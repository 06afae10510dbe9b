Imports System.IO.Ports
Imports TORVOTEC.PTDBInterface

<System.Runtime.InteropServices.Guid("78921647-903D-42b6-98FD-6D9AA562BBED"), System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.ComSourceInterfaces(GetType(COMInterop.ILocationChanged))> _
Public Class Rausch
    Inherits GOB

    Public Event LocationChanged As LocationChangedDelegate
    Public Event CarrierLost As CarrierLostDelegate

    ''' <summary>
    ''' Values are powers of two so they can be combined as flags.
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

    '#################################################################################################################################
    ' My private class variables...
    '#################################################################################################################################

    Private mintBufferTime As Int32 = 50
    ''' <summary>
    ''' Start value for the location, so the first parsed reading raises LocationChanged unless
    ''' that reading is exactly -999999.
    ''' </summary>
    Private msngLocation As Single = -999999
    Private msngCurrentResetInclination As Single = 0.0
    Private msngResetInclinationValue As Single = 2048.0
    Private mintWhite As Int32 = 93
    Private mintBlack As Int32 = 132
    Private mbolReverse As Boolean = False
    Private menuMode As IGOB.OverlayMode = IGOB.OverlayMode.Font

    '#################################################################################################################################
    ' Constants that are used with the intelligent font display
    '#################################################################################################################################

    Private Const RC_STX As String = Chr(2)
    Private Const RC_ETX As Char = Chr(3)
    Private Const RC_EOT As Char = Chr(4)
    Private Const RC_ACK As Char = Chr(6)
    Private Const RC_NAK As Char = Chr(21)
    Private Const RC_PCID As String = " "
    Private Const RC_ID As Char = "!"
    Private Const RC_INIT As Char = "0"
    Private Const RC_RST As Char = "1"
    Private Const RC_DISP_HELP As Char = "2"
    Private Const RC_SET_FONT As Char = "3"
    Private Const RC_WRITE_TXT As Char = "4"
    Private Const RC_TGL_CURSOR As Char = "5"
    Private Const RC_CLR_EDIT As Char = "6"
    Private Const RC_TGL_DISP As Char = "7"
    Private Const RC_TGL_BG As Char = "8"
    Private Const RC_MASK As Char = "9"
    Private Const RC_SET_TIME As Char = "@"
    Private Const RC_READ_TIME As Char = "A"
    Private Const RC_SET_DATE As Char = "B"
    Private Const RC_READ_DATE As Char = "C"
    Private Const RC_SET_FTG_A As Char = "R"
    Private Const RC_SET_FTG_B As Char = "S"
    Private Const RC_READ_FTG_A As Char = "T"
    Private Const RC_READ_FTG_B As Char = "U"
    Private Const RC_READ_A_IN_1 As Char = "`"
    Private Const RC_READ_A_IN_2 As Char = "a"
    Private Const RC_READ_A_IN_3 As Char = "b"
    Private Const RC_READ_A_IN_4 As Char = "c"
    Private Const RC_TGL_A_IN_1 As Char = "d"
    Private Const RC_TGL_A_IN_2 As Char = "e"
    Private Const RC_TGL_A_IN_3 As Char = "f"
    Private Const RC_TGL_A_IN_4 As Char = "g"
    Private Const RC_CHANGE_VIDEO_SOURCE As Char = "x"

    Private objPrintThread As Threading.Thread = Nothing


#Region "Port Utilities"

    ''' <summary>
    ''' Reads until the port's input is empty. When bolDelay is set, it sleeps mintBufferTime
    ''' before the first read and before each later read, so slow senders can finish a string.
    ''' Returns "" when the port is Nothing, closed, disposing, or when a read throws; RawData
    ''' is left unchanged in the first three cases.
    ''' </summary>
    Private Function GetCommData(Optional ByRef RawData As String = "", Optional ByVal bolDelay As Boolean = True) As String
        '#################################################################################################################################
        ' Purpose: The purpose of this procedure is to read all available data from the comm port.
        ' Inputs:  RawData is a return parameter for the data found on the port.
        '          bolDelay - A flag on whether or not you want to delay while receiving a string on the com port.
        '                     This is used in a situation where a clock on the car might be returning a string but not
        '                     all the data is coming in as fast as the comm process is trying to read it leaving the last
        '                     part of the string data in the comm port as garbage.  A simliar situation has been noted when
        '                     the camera overlay box is sending strings faster than 100 characters a second.  I will default
        '                     van flag to true.  A sending algorithm will have to disable this flag since it could wreak
        '                     havoc with the viewing of a ESC.
        '
        ' Modifications:
        ' When      What
        ' 02/14/02  Initial creation.
        ' 10/23/02  Add delay included a simple Application.Doevents.
        '#################################################################################################################################

        Dim strTempComData As String = ""  ' holds temporary returned string
        Dim intCounter As Integer = 0     ' Main counter for wait loops.


        Try
            If Not IsNothing(mobjPort) And Not mbolDisposing Then
                If mobjPort.IsOpen Then
                    If bolDelay Then
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(mintBufferTime)
                    End If
                    Dim bolFirstPass As Boolean = True
                    Dim bolDataAdded As Boolean = False
                    Dim strTempSerialPortData As String = ""
                    intCounter = 0

                    Do While mobjPort.BytesToRead > 0
                        If bolDelay Then
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(mintBufferTime)
                        End If
                        strTempSerialPortData &= mobjPort.ReadExisting()
                    Loop

                    strTempComData = strTempSerialPortData
                    ' RawData gets the text before null characters are removed, so SendData
                    ' callers receive replies with any nulls still in them. Only the return
                    ' value is stripped.
                    RawData = strTempSerialPortData

                    ' This doesn't always clean the data up enough and some looping is required to complete the job...
                    strTempComData = strTempComData.Replace(ControlChars.NullChar, "")

                End If
            End If
            Return strTempComData
        Catch Ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Input is drained before writing so that stale bytes are not taken as the reply to this
    ''' command. True means only that the port was open; a write that failed with anything other
    ''' than a timeout is swallowed and still reports True.
    ''' </summary>
    Private Function SendCommData(ByVal Data As String, Optional ByVal bolReturnValue As Boolean = False, Optional ByRef strReturnValue As String = "") As Boolean
        '#################################################################################################################################
        ' Purpose: The purpose of this procedure is to read in all available data and then send this comdata to the port.
        '          It sends the data and optionally clears out the comm port's buffer.
        ' Modifications:
        ' When      What
        ' 02/14/02  Initial creation.
        '#################################################################################################################################
        Dim bolSuccess As Boolean = False
        Try
            If Not IsNothing(mobjPort) And Not mbolDisposing Then
                If mobjPort.IsOpen Then
                    ' Clear out any garbage in the comm port's input buffer.
                    While mobjPort.BytesToRead > 0
                        mobjPort.BaseStream.Flush() ' Push anything out on the com port.
                        mobjPort.ReadExisting()
                    End While

                    Try
                        mobjPort.Write(Data)
                    Catch Ex As System.TimeoutException
                        ' On a write timeout, both buffers are discarded and the frame is
                        ' written once more. An exception from this second Write is not caught
                        ' by the sibling clauses, so it reaches the outer Catch and False is
                        ' returned.
                        mobjPort.BaseStream.Flush()

                        While mobjPort.BytesToRead > 0
                            Dim test As String = mobjPort.ReadExisting()

                            mobjPort.DiscardInBuffer()
                            mobjPort.DiscardOutBuffer()
                        End While

                        ' Try again...

                        mobjPort.Write(Data)
                    Catch ex1 As Threading.ThreadAbortException
                        ' ResetAbort cancels an Abort requested by Refresh or Dispose, so a
                        ' print thread blocked in a write keeps running instead of ending
                        ' here.
                        Threading.Thread.ResetAbort()
                    Catch Ex As Exception
                        ' Ignore, this error will gen most if the GOB
                        ' is not plugged in.
                    End Try

                    If bolReturnValue Then
                        GetCommData(strReturnValue) ' Bolean parameter set to default (True) wait for the return data
                    End If

                    bolSuccess = True
                End If
            End If
            Return bolSuccess
        Catch ex1 As Threading.ThreadAbortException
            ' After a reset abort the function falls through and returns False.
            Threading.Thread.ResetAbort()
        Catch Ex As Exception
            SendCommData = False
        End Try
    End Function

    ''' <summary>
    ''' Repeatedly removes brace-delimited parts. Example: "abc}def{ghi" becomes "def{ghi" and
    ''' then "def", and "}abc{def" becomes "abc". Replace removes every copy of the bracketed
    ''' text, not only the first one.
    ''' </summary>
    Private Overloads Function RemoveBracketedData(ByVal Data As String) As String
        'Cases handled:
        '1) Data = "}abc{def"
        '2) Data = "abc}def{ghi"
        '3) Data = "abc}def"
        '4) Data = "abc{def"
        Try
            While Not (Data.IndexOf("{") < 0 And Data.IndexOf("}") < 0)
                If (Data.IndexOf("}") < Data.IndexOf("{") And Data.IndexOf("}") >= 0) Then
                    'Pre { }post
                    Data = Data.Substring(Data.IndexOf("}") + 1)
                ElseIf (Data.IndexOf("{") >= 0 And Data.IndexOf("}") < 0) Then
                    'xxx { yyy
                    Data = Data.Substring(0, Data.IndexOf("{"))
                ElseIf (Data.IndexOf("{") < Data.IndexOf("}")) Then
                    'xxx { } yyy
                    Data = Data.Replace(Data.Substring(Data.IndexOf("{"), Data.IndexOf("}") - Data.IndexOf("{") + 1), "")
                End If
            End While
            Return Data
        Catch Ex As Exception
            Return Data
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Closes and reopens the port so the new line settings take effect: 9600 baud, 8 data
    ''' bits, no parity, two stop bits, XOn/XOff. When the port was not open on entry, nothing
    ''' is changed, bolOK stays False and ErrorType is left as passed in.
    ''' </summary>
    Friend Sub Rausch_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As ILocationChanged.ErrorType, ByRef ErrorText As String) Handles MyBase.OverlayTest
        '#################################################################################################################################
        ' Purpose: Determine if the GOB responed to a command
        ' Input:   Parameter 1 - Boolean settings to true if test was successful.
        '          Parameter 2 - Type of the failure
        '          Parameter 3 - String contains the nature of the failure
        '#################################################################################################################################
        Try 'v1.00.04
            Dim strData As String
            Dim objFont As Font
            Dim intCounter As Int32
            Try 'v1.00.04
                bolOK = False

                If mobjPort.IsOpen Then
                    mobjPort.Close()
                    Application.DoEvents()
                    Threading.Thread.Sleep(200)
                    ' Overrides the field default of 50 ms with the registry value, or 100
                    ' when the value is absent. Val of non-numeric text gives 0, which removes
                    ' the read delay.
                    mintBufferTime = CInt(Val(GenFuncs.GetRegValue("BufferTime", "100")))
                    If mobjPort.IsOpen Then mobjPort.BaseStream.Flush() ' The port was just closed: a closed port has no stream to flush.
                    mobjPort.BaudRate = 9600
                    mobjPort.DataBits = 8
                    mobjPort.DiscardNull = False
                    mobjPort.DtrEnable = True
                    mobjPort.Handshake = Handshake.XOnXOff
                    mobjPort.Parity = Parity.None
                    mobjPort.ReadBufferSize = 1024
                    mobjPort.ReadTimeout = 250
                    mobjPort.WriteTimeout = 250
                    mobjPort.ReceivedBytesThreshold = 1
                    mobjPort.RtsEnable = True
                    mobjPort.StopBits = StopBits.Two
                    mobjPort.Encoding = System.Text.Encoding.Default
                    mobjPort.Open()
                    Application.DoEvents()

                    If mobjPort.IsOpen Then
                        strData = ""


                        ' The threshold only controls when DataReceived would be raised;
                        ' GetCommData polls BytesToRead and does not depend on it.
                        mobjPort.ReceivedBytesThreshold = 7
                        mobjPort.BaseStream.Flush()

                        'Does it have an overlay generator?
                        mstrVersion = ""
                        ' Tries the ID request up to three times. Any non-empty reply counts
                        ' as a device being present.
                        For intCounter = 0 To 2
                            SendData(RC_ID, , , , mstrVersion)
                            If mstrVersion.Length > 0 Then Exit For
                        Next


                        If mstrVersion.Length > 0 Then
                            objFont = New Font
                            objFont.SetActive = True
                            objFont.SetIndex = 0
                            objFont.SetIsFont = True
                            objFont.SetIsGraphic = False
                            mobjFonts.Add(objFont)
                            ' The single registered font is set to 34 columns by 20 rows.
                            ' Title placement and centering are computed from these numbers.
                            objFont.SetColumns = 34
                            objFont.SetRows = 20
                            objFont = Nothing
                            mobjLateral.SetEnabled = True
                            ' Flush the receive buffer automatically...
                            SendData(RC_INIT)

                            ' Wait a second to let the INIT command go through the CamSync or an error will result
                            System.Threading.Thread.Sleep(1000)
                            SendData(RC_RST)

                            ' Give the Reset command a second to go all the way through before turning the screen back on
                            System.Threading.Thread.Sleep(1000)

                            ' Flush out the status huge string sent by the GOB.
                            mobjPort.BaseStream.Flush()

                            bolOK = True ' Everything's OK.
                        Else
                            ErrorType = ILocationChanged.ErrorType.Status
                            ErrorText = "Status not received."
                        End If
                    Else
                        ErrorType = ILocationChanged.ErrorType.CommPortError
                        ErrorText = "Comm port not open."
                    End If
                End If
            Catch Ex As Exception
                ErrorType = ILocationChanged.ErrorType.Other
                ErrorText = Ex.Message
                bolOK = False
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' mbolDisposing is set before anything else so SendCommData and GetCommData stop touching
    ''' the port. The print thread gets about 2000 one-millisecond sleeps to finish before it is
    ''' aborted.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        '##################################################################################################################################
        ' Purpose: Free memory and destroy objects when disposed.
        ' Inputs:  disposing - Whether we want to force a dispose (if false and that object is still referenced nothing will happen).
        '
        ' Modifications:
        ' When      What
        ' 09/10/02  Attach.
        '##################################################################################################################################

        Dim intSleepCount As Long = 0

        Try
            mbolDisposing = True ' Tell all the parts that we're tearing things down...

            Clear() ' Clear out the display on the screen.
            If Not IsNothing(objPrintThread) Then
                While objPrintThread.IsAlive()
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                    intSleepCount = intSleepCount + 1
                    If intSleepCount >= 2000 Then
                        objPrintThread.Abort()
                    End If
                End While
            End If
        Catch Ex As Exception
        Finally
            objPrintThread = Nothing
            MyBase.Dispose(disposing)
        End Try

    End Sub

    ''' <summary>
    ''' Frame layout is STX, command, optional row and column each offset by 128, data, ETX,
    ''' four hex checksum digits, EOT. A row or column below zero is left out of the frame
    ''' entirely.
    ''' </summary>
    Private Function SendData(ByVal strCommand As String, Optional ByVal intRow As Integer = -1, Optional ByVal intCol As Integer = -1, Optional ByVal strData As String = "", Optional ByRef strReturnValue As String = "") As Boolean
        '#################################################################################################################################
        ' Purpose: To frame a command with its checksum, send it and receive the reply.
        ' Arguments: See below.
        '#################################################################################################################################
        Dim intCounter As Integer
        Dim strTempData As String
        Dim bolSuccess As Boolean
        Dim strFrame As String

        Dim strROW As String = ""
        Dim strCOL As String = ""

        If intRow >= 0 Then
            ' Row and column travel as one character each, value plus 128. Row 2 is sent as
            ' Chr(130), and the 99 used by the footage setters is sent as Chr(227).
            strROW = Chr(intRow + 128)
        End If
        If intCol >= 0 Then
            strCOL = Chr(intCol + 128)
        End If

        ' Set up the frame to transmit or send in order to receive data
        strFrame = RC_STX & strCommand & strROW & strCOL & strData & RC_ETX

        If (strCommand = RC_WRITE_TXT) Then
        End If

        ' Calculate check sum
        Dim intCheckSum As Integer
        intCheckSum = 0
        ' The checksum is the plain sum of the character codes from STX through ETX. Example:
        ' STX + "!" + ETX gives 2 + 33 + 3 = 38 = hex 26, sent as "0026". PadLeft only adds
        ' zeros, so a sum above FFFF gives more than four digits.
        For Each strTempData In strFrame
            intCheckSum = intCheckSum + Asc(strTempData)
        Next

        ' Convert check sum
        Dim strCheckSum As String
        strCheckSum = Hex(intCheckSum)
        'Make it 4 characters long
        strCheckSum = strCheckSum.PadLeft(4, "0")
        ' Add to the end of the frame with EOT
        strFrame = strFrame & strCheckSum & RC_EOT
        ' Send the frame
        bolSuccess = False
        Dim strTempReturnData As String = ""


        'Combine Send & Receive function in one method
        '******** Work around for a bug in GOB. ********
        'The GOB is sending more than one ACK in response to a needed ACK. This wrecks havoc on
        'synchronization of control commands to the device. The loop allows replays of command if NACK or timeout.
        'When multiple ACKs are received, it maintains synchronization and allows proper input.

        SyncLock Me 'v1.04.01
            bolSuccess = ReceiveRauschData(strFrame, strTempReturnData)
            'v1.04.01
            'Implemented an interlocking wait loop to retry receiving data if ACK frame is
            'is not received.  NACK may be returned when high degree of frequency send attempts
            'is underway.
            If bolSuccess Then
                ' A reply containing STX carries a data frame that must be checksummed,
                ' answered with ACK, and stripped down to its payload. A plain ACK without STX
                ' is accepted as-is and strReturnValue is left unchanged.
                If strTempReturnData.Contains(RC_STX) Then 'ACK is or was found
                    Dim intRetry As Int32 = 10

                    While True
                        If ValidFrame(strTempReturnData) Then
                            strReturnValue = GetData(strTempReturnData) ' Parse the data out of the frame
                            SendCommData(RC_ACK) ' Semaphore delimiting position where any unwanted ACKs should show
                            Exit While
                        Else
                            ' A bad checksum is answered with NAK and the whole command frame
                            ' is sent again. The ACK sent after a good frame marks the point
                            ' after which any surplus ACKs from the device arrive.
                            SendCommData(RC_NAK)
                            bolSuccess = ReceiveRauschData(strFrame, strTempReturnData)
                            intRetry = intRetry - 1
                            If intRetry < 1 Or Not bolSuccess Then Exit While
                        End If
                    End While
                End If
            End If
        End SyncLock

        If bolSuccess Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Success means only that the first character read back is ACK. The reply is read with the
    ''' default delay so that the full frame can arrive first.
    ''' </summary>
    Private Function ReceiveRauschData(ByRef strSendFrame As String, ByRef strReturnData As String) As Boolean
        '#################################################################################################################################
        ' Purpose: Receive data on the com port and determine its validity.
        '#################################################################################################################################
        Dim bolSuccess As Boolean = False
        Dim intRetry As Int32 = 5

        strReturnData = ""
        SendCommData(strSendFrame, True, strReturnData)
        If strReturnData.Length > 0 Then
            If strReturnData.Substring(0, 1) = RC_ACK Then
                bolSuccess = True
            End If
        End If

        Return bolSuccess
    End Function

    ''' <summary>
    ''' ACK and NAK characters are skipped so that a leading ACK does not enter the sum.
    ''' Characters are summed up to and including the first ETX, matching the way SendData
    ''' builds its checksum. The four characters after the first ETX are taken as the sent
    ''' checksum. Substring throws if fewer than four characters follow the ETX.
    ''' </summary>
    Private Function ValidFrame(ByVal strFrame As String) As Boolean
        '#################################################################################################################################
        ' Purpose: To ensure a reveived data is valid before it is interpreted.
        ' Arguments: See below.
        '#################################################################################################################################
        Dim intCounter As Integer
        Dim strTempData As String
        Dim strCheckSum1 As String
        Dim strCheckSum2 As String

        ' Recalculate checksum
        Dim intCheckSum As Integer
        intCheckSum = 0
        For Each strTempData In strFrame
            If (strTempData <> RC_ACK And strTempData <> RC_NAK) Then
                intCheckSum = intCheckSum + Asc(strTempData)
                If strTempData = RC_ETX Then Exit For
            End If
        Next

        ' Convert check sum
        strCheckSum1 = Hex(intCheckSum)
        strCheckSum1 = strCheckSum1.PadLeft(4, "0")

        ' Get transmitted checksum
        strCheckSum2 = strFrame.Substring(strFrame.IndexOf(RC_ETX) + 1, 4)
        If strCheckSum1 = strCheckSum2 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the text between the first STX and the first ETX, for example STX "12.3" ETX
    ''' "0133" gives "12.3". Without an ETX the length goes negative and "" is returned. Without
    ''' an STX the start becomes 0, so everything before the ETX is returned.
    ''' </summary>
    Private Function GetData(ByRef strFrame As String) As String
        '#################################################################################################################################
        ' Purpose: To extract the imbedded data from the strFrame
        '#################################################################################################################################
        Try
            Return strFrame.Substring(strFrame.IndexOf(RC_STX) + 1, strFrame.IndexOf(RC_ETX) - strFrame.IndexOf(RC_STX) - 1)
        Catch Ex As Exception
            Return ""
        End Try
    End Function

    Private Sub LocationQuery()
        '##################################################################################################################################
        ' Purpose: To query location from CamSync module.  
        ' Inputs:  communication port object e.g., Syncronization (EIA Standard RS-232-C port)
        '##################################################################################################################################
        Dim strSerialPortData As String = ""
        Dim sngLocation As Single = 0.0

        Try
            If Not IsNothing(mobjPort) AndAlso mobjPort.IsOpen Then
                strSerialPortData = "" '2/26/13 added to pass by ref in methods were param does not accept nothing.
                Try
                    ' The lateral camera's counter is read with the B command and the main
                    ' camera's with the A command. The command letter is removed from the
                    ' reply before parsing.
                    If mobjLateral.Value = True Then
                        SendData(RC_READ_FTG_B, , , , strSerialPortData)
                    Else
                        SendData(RC_READ_FTG_A, , , , strSerialPortData)
                    End If
                Catch Ex As Exception
                End Try

                If mobjLateral.Value = True Then
                    strSerialPortData = strSerialPortData.Replace(RC_READ_FTG_B, "")
                Else
                    strSerialPortData = strSerialPortData.Replace(RC_READ_FTG_A, "")
                End If


                sngLocation = 0.0

                ' When the reply does not parse as a number, the last known location stays as
                ' it was and no event fires.
                If Single.TryParse(strSerialPortData, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, sngLocation) Then
                    ' If the location is different (but not the same) as the system time
                    ' then update so that if you go over a crosswalk repeatedly you have
                    ' some sort of indication.
                    ' Don't fire off on the timer since it's in sync with the location request loop
                    ' that is fired from a timer in DefaultLocationRequestor...
                    SetLocation = sngLocation
                End If
            End If
        Catch Ex As Exception
        End Try
    End Sub

    Public Overrides Sub Clear()
        '##################################################################################################################################
        ' Purpose: To clear the display from the position the operator is at until the end of the lines.
        '##################################################################################################################################
        Dim Ex As Exception

        Try
            If Not IsNothing(mobjPort) Then
                SendData(RC_WRITE_TXT, 1, 0, "")
                SendData(RC_WRITE_TXT, 2, 0, "")
                SendData(RC_CLR_EDIT)
            End If
        Catch Ex
        End Try
    End Sub

    Public Overrides Sub Down()
        Try
            Row = Row + 1
            Clear()
            Refresh()
        Catch Ex As Exception
        End Try
    End Sub

    Public Overrides Sub Left()
        Try
            Column = Column - 1
            Clear()
            Refresh()
        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reading Location sends a footage query to the device every time, so each DataRequest for
    ''' a location costs a serial round trip.
    ''' </summary>
    Public Overrides Property Location() As Single
        ' Location will force a retrieve of the current location
        Get
            LocationQuery()
            Return msngLocation
        End Get
        Set(ByVal Value As Single)
            Dim sngWork As Single
            msngLocation = Value
            If Not mbolDisposing Then
                ' If compensation is eabled then fine tune the setting to the car's setting.
                If Compensation.Enabled Then
                    ' The device counter holds the value divided by compensation, rounded to
                    ' one decimal; SetLocation multiplies by compensation on the way back.
                    ' Example: 123.4 with compensation 2 gives 61.7. A compensation of zero
                    ' makes the quotient infinite, and converting that text back to Single
                    ' throws.
                    sngWork = CType((msngLocation / Compensation.Value).ToString("0.0"), Single) 'v1.04.01: Return the same Value as in Location
                Else
                    sngWork = msngLocation
                End If
                If mobjLateral.Value = True Then
                    ' The counter is sent in tenths, five digits. Example: 61.7 gives 617,
                    ' sent as "00617". Row and column 99 travel as Chr(227).
                    SendData(RC_SET_FTG_B, 99, 99, (sngWork * 10).ToString("00000"))
                Else
                    SendData(RC_SET_FTG_A, 99, 99, (sngWork * 10).ToString("00000"))
                End If
                Refresh(IDataRow.ValueType.Location)
            End If
        End Set
    End Property

    Protected Friend WriteOnly Property SetLocation() As Single
        '##################################################################################################################################
        ' This property sets the location and fires off a notification if the location is different than what was last set.  The
        ' process beginning with the RefreshOverlay() and proceedure will request the location from the VC and if it is different
        ' than the last known poistion fire off this function.  The other objects that register for this event will then perform
        ' and update operation.
        '
        ' Modifications:
        ' When      What
        ' 10/23/02  Attach to TORVOTEC Product.
        ' 08/11/03  Add configure compensation option to ensure location jives with vision accuracy.
        '##################################################################################################################################
        Set(ByVal Value As Single)
            ' Compensation is applied before the comparison, so LocationChanged fires only
            ' when the compensated value differs. Example: device 61.7 times compensation 2
            ' gives 123.4.
            If Compensation.Enabled Then
                Value = Convert.ToSingle((Compensation.Value * Value).ToString("0.0")) 'v1.04.01:  Return the same Value as in Location
            End If
            If msngLocation <> Value And Not mbolDisposing Then
                ' IF IT IS DIFFERENT, IT MUST GO!  Different as in not the same.
                msngLocation = Value

                ' Force the listing objects to get a new and correct location
                ' so that they can perform the updates.
                RaiseEvent LocationChanged()
            End If

        End Set
    End Property

    Private Sub DataRequest(ByRef strData As String, ByVal Type As IDataRow.ValueType) Handles mobjData.DataRequest
        '##################################################################################################################################
        ' Purpose: Handles when the OverlayGeneratorData object (mobjData) requests data from the mobjData object.
        '##################################################################################################################################

        Select Case Type
            Case IDataRow.ValueType.Location
                ' The format gives four integer digits, one decimal and a trailing space. For
                ' example, 12.3 becomes "0012.3 ".
                strData = Location.ToString("0000.0 ")
                Exit Sub
            Case IDataRow.ValueType.RealTimeClock
                ' "T" is the long time pattern of the current culture.
                strData = Now.ToString("T")
                Exit Sub
            Case Else
                strData = ""
        End Select

        Exit Sub

    End Sub

    ''' <summary>
    ''' Builds "0" + foreground flag + "10". Black foreground gives "0010" and any other colour
    ''' gives "0110". The background colour is read but not used.
    ''' </summary>
    Private Function ColorString() As String
        '##################################################################################################################################
        ' Purpose: To set the color of the lines before they are outputted.
        '##################################################################################################################################

        Dim strTemp As String = ""
        Dim intCounter As Integer = 0

        Try
            Dim FG As IDataRow.DataColor = IDataRow.DataColor.Black
            Dim BG As IDataRow.DataColor = IDataRow.DataColor.Transparent
            ColorGet(FG, BG)

            strTemp = "0"
            Select Case FG
                Case IDataRow.DataColor.Black
                    strTemp = strTemp & "0"
                Case Else
                    strTemp = strTemp & "1"
            End Select
            strTemp = strTemp & "10"
            Return strTemp
        Catch z1 As Threading.ThreadAbortException
            Threading.Thread.ResetAbort()
            Return ""
        Catch Ex As Exception
            Return ""
        End Try
    End Function

    Public Overrides Property Row() As Integer
        ' The normal Get constructed by the programmer does not change or
        ' need to be changed...

        Get
            Return MyBase.Row
        End Get

        Set(ByVal Value As Integer)

            ' Check to see that the operator is not trying to write above cell 0.
            If Value <= mobjData.AvailableRows Then
                MyBase.Row = Value
            Else
                MyBase.Row = mobjData.AvailableRows
            End If

        End Set

    End Property

#Region "Printing"

    ''' <summary>
    ''' Runs on its own thread, started by Refresh with a Collection holding TYPE and STARTROW.
    ''' Location and clock refreshes skip both the title and the page text and only re-place the
    ''' counter.
    ''' </summary>
    Private Sub Print(ByVal objData As Object)

        Dim objDataRow As DataRow = Nothing
        Dim intRow As Integer = 1
        Dim strPaddedValue As String = ""
        Dim intCounter As Integer
        Dim strSavedTemp As String
        Dim strTemp As String
        Dim ValType As IDataRow.ValueType
        Dim bolIsLocation As Boolean
        Dim bolIsClock As Boolean
        Dim intPrintRow As Integer
        ' Static locals in an instance method are kept per instance, so only one Print call
        ' per overlay draws at a time. The flag is released in Finally only by the call that
        ' set it.
        Static mbolHolding As Boolean

        ValType = IDataRow.ValueType.Normal
        intPrintRow = 0
        bolIsLocation = False
        bolIsClock = False

        ' Print Thread requires reentry protection, here it is.
        Static setLastStyle As IGOB.OverlayStyle = IGOB.OverlayStyle.None

        Dim bolHoldingClosed As Boolean = False
        ' Wait until done with the double buffer so information does not become
        ' interleaved or destroyed.
        Try
            ' If the display is disabled then don't try to updated it!
            If mbolDisposing Then Exit Sub
            Do While mbolHolding Or HoldRefresh
                Application.DoEvents()
            Loop
            mbolHolding = True
            bolHoldingClosed = True
            ' Set object into a persistant run loop mode.

            Dim objCollection As Collection
            Dim intStartRow As Integer

            If Not IsNothing(objData) Then
                ' If calling for this thread has been established, close the
                ' call and get the data ready for the print.
                Try
                    objCollection = objData
                    Try
                        ValType = objCollection.Item("TYPE")
                    Catch ex As Exception
                    End Try
                    Try
                        intStartRow = objCollection.Item("STARTROW")
                    Catch ex As Exception
                    End Try
                    ' Make sure this engine was started with a collection of data.
                    objCollection = Nothing
                    bolIsLocation = ValType = IDataRow.ValueType.Location
                    bolIsClock = ValType = IDataRow.ValueType.RealTimeClock
                Catch ex As Exception
                End Try
            End If

            ' An empty colour string means ColorString failed, and no font command is sent in
            ' that case.
            strSavedTemp = ColorString() ' Get the first mode of the display

            If strSavedTemp.Length > 0 Then
                SendData(RC_SET_FONT, 0, 1, strSavedTemp)
            End If

            ' #################################################################################################################################
            ' Append title as requested by the operator and DB
            ' #################################################################################################################################
            If (Style And IGOB.OverlayStyle.TitleOnly) = IGOB.OverlayStyle.TitleOnly _
               And Not bolIsLocation And Not bolIsClock Then ' 2-26-13

                Dim strWord As String = ""
                Dim strLine As String = ""

                Dim intLine As Integer = 0
                Dim intCol As Integer = 0

                HoldRefresh = True

                objDataRow = mobjData.Add(mobjTitle.Text)
                strPaddedValue = objDataRow.DisplayableData()

                mobjData.Remove(objDataRow)
                objDataRow = Nothing

                HoldRefresh = False

                ' Determine where start of text is by Vertical property
                intLine = strPaddedValue.Split(vbCrLf).GetUpperBound(0)
                Select Case (mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle
                    Case True
                        intLine = ((mobjFonts.ActiveFont.Rows) / 2) - intLine
                    Case False
                        If (mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom Then
                            intLine = mobjFonts.ActiveFont.Rows - 1 - intLine
                        Else
                            intLine = 0
                        End If
                End Select

                If intLine < 0 Then intLine = 0

                ' This is the method required to have lines appear centered or whatever direction has been set in class using
                ' the position flag.
                Select Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                    Case True
                        ' With 34 columns, Center starts at 17 and Right at 34. Each word is
                        ' then shifted left by half its length or by its full length.
                        intCol = (mobjFonts.ActiveFont.Columns) / 2
                    Case False
                        If (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right Then
                            intCol = mobjFonts.ActiveFont.Columns
                        End If
                End Select

                If intCol < 0 Then intCol = 0
                Dim intStartCol As Integer = intCol, intStartLine As Integer = intLine

                intPrintRow = 0
                For Each strWord In strPaddedValue.Split(vbCrLf)
                    If intStartCol > 0 Then
                        Select Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                            Case True
                                intCol = intStartCol - strWord.Length / 2
                                ' Each line goes intPrintRow + 2 rows below the start line.
                                ' Starting from 9, the first line goes to row 11 and the second
                                ' to row 12.
                                intLine = (intStartLine + intPrintRow) + 2
                            Case False
                                If (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right Then
                                    intCol = intStartCol - strWord.Length
                                    intLine = (intStartLine + intPrintRow) + 2
                                Else
                                    intLine = (intStartLine + intPrintRow) + 2
                                End If
                        End Select
                    Else
                        intCol = 0
                        intLine = (intStartLine + intPrintRow) + 2
                    End If
                    SendData(RC_WRITE_TXT, intLine, intCol + 1, strWord)
                    ' Re-sends the colour codes at the cell just after the word.
                    SendData(RC_SET_FONT, intLine, intCol + strWord.Length + 1, strSavedTemp)
                    intPrintRow = (intPrintRow + 1)
                Next

            Else

                If Not bolIsLocation And Not bolIsClock Then

                    SendData(RC_SET_FTG_A, 0, 0)

                    ' Page text starts two rows below Row, at Column + 3, because the counter
                    ' is incremented before each write. With Row 0, the first line lands on
                    ' row 2.
                    intPrintRow = Row
                    strPaddedValue = mobjData.PageData(intPrintRow, mobjPages.Page, mobjPages.SetCount)

                    intPrintRow = intPrintRow + 1

                    Do Until strPaddedValue.IndexOf(vbCrLf) < 0
                        intPrintRow = intPrintRow + 1
                        strTemp = strPaddedValue.Substring(0, strPaddedValue.IndexOf(vbCrLf))
                        strPaddedValue = strPaddedValue.Substring(strPaddedValue.IndexOf(vbCrLf) + vbCrLf.Length)
                        SendData(RC_WRITE_TXT, intPrintRow, Column + 3, strTemp)
                    Loop

                    If strPaddedValue.Length > 0 AndAlso strPaddedValue.Trim() <> vbCrLf Then
                        intPrintRow = intPrintRow + 1

                        SendData(RC_WRITE_TXT, intPrintRow, Column + 3, strPaddedValue)
                    Else

                        ' 03/20/08 On refresh of total avail rows resets.
                        If mobjData.AvailableRows < intPrintRow Then
                            intPrintRow = mobjData.AvailableRows
                        End If

                    End If

                    ' Waits until the page text has left the output buffer before the footage
                    ' label is written.
                    Do Until mobjPort.BytesToWrite <= 0
                        Application.DoEvents()
                    Loop

                    If (Style And IGOB.OverlayStyle.FootageOnly) = IGOB.OverlayStyle.FootageOnly Then
                        intCounter = 0

                        If (Style And IGOB.OverlayStyle.Labels) = IGOB.OverlayStyle.Labels Then
                            intPrintRow = (intPrintRow + 1)
                            Select Case Units
                                Case IGOB.UnitTypes.Metric
                                    If mobjLateral.Value = True Then
                                        ' intCounter is the label length plus 2. "Meters: "
                                        ' has 8 characters, sits at Column + 3 through Column
                                        ' + 10, and the counter goes at Column + 10 + 1 =
                                        ' Column + 11. With no labels, the counter goes at
                                        ' Column + 1.
                                        intCounter = 14
                                        SendData(RC_WRITE_TXT, intPrintRow, Column + 3, "Lat Meters: ")
                                    Else
                                        intCounter = 10
                                        SendData(RC_WRITE_TXT, intPrintRow, Column + 3, "Meters: ")
                                    End If
                                Case Else
                                    If mobjLateral.Value = True Then
                                        intCounter = 12
                                        SendData(RC_WRITE_TXT, intPrintRow, Column + 3, "Lat Feet: ")
                                    Else
                                        intCounter = 8
                                        SendData(RC_WRITE_TXT, intPrintRow, Column + 3, "Feet: ")
                                    End If
                            End Select
                        End If

                        SendData(RC_SET_FTG_A, intPrintRow, Column + intCounter + 1)
                    End If

                    If (setLastStyle And IGOB.OverlayStyle.FootageOnly) <> (Style And IGOB.OverlayStyle.FootageOnly) Then
                        If (Style And IGOB.OverlayStyle.FootageOnly) = IGOB.OverlayStyle.FootageOnly Then
                        End If
                    End If
                    setLastStyle = Style
                Else
                    ' For location and clock refreshes, the counter is moved to Row + 1,
                    ' Column + 1 only when the FootageOnly flag has just been switched on.
                    If (setLastStyle And IGOB.OverlayStyle.FootageOnly) <> (Style And IGOB.OverlayStyle.FootageOnly) Then
                        If (Style And IGOB.OverlayStyle.FootageOnly) = IGOB.OverlayStyle.FootageOnly Then
                            SendData(RC_SET_FTG_A, Row + 1, Column + 1)
                        End If
                    End If
                    setLastStyle = Style
                End If

            End If


        Catch Ex As Exception
            ' Any failure while printing flushes the port and closes and reopens it before the
            ' holding flag is released.
            Try
                mobjPort.BaseStream.Flush()
            Catch x As Exception
            End Try
            Try
                SyncLock Me
                    If Not IsNothing(mobjPort) Then mobjPort.Close() : mobjPort.Open()
                End SyncLock
            Catch x As Exception
            End Try
        Finally
            If bolHoldingClosed Then
                mbolHolding = False
            End If
        End Try


    End Sub

    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        If e.EventType = SerialPinChange.CDChanged AndAlso mobjPort.IsOpen AndAlso Not mobjPort.CDHolding AndAlso Not mbolDisposing Then RaiseEvent CarrierLost()
    End Sub

    Private Sub LateralChanged() Handles mobjLateral.LateralChanged
        If mobjLateral.Value Then
            ' The data byte selects the video source: 1 while the lateral camera is active, 0
            ' otherwise.
            SendData(RC_CHANGE_VIDEO_SOURCE, , , "" & Chr(1))
        Else
            SendData(RC_CHANGE_VIDEO_SOURCE, , , "" & Chr(0))
        End If
    End Sub

    Private Sub RawDataChanged(ByVal Index As Integer) Handles mobjData.RawDataChanged
        '#################################################################################################################################
        ' Purpose: Delete location rows as they are fired off.
        '          When it is time to display Location the new location
        '          data will then be created.
        ' Modifications:
        ' When      What
        ' 12/14/12  Checked for mobjData nothing.
        '#################################################################################################################################

        Try
            If mobjData Is Nothing Then
                Exit Sub
            End If

            If mobjData.Count < Index Then Exit Sub

            ' Location rows are dropped as soon as they change, so the device's own footage
            ' counter remains the only place the location is shown.
            If mobjData.Item(Index).DataType = IDataRow.ValueType.Location Then
                mobjData.Remove(Index)
            End If
        Catch Etc As Exception
            ' OK to ignore, offending value removed already...
        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Returns without printing while HoldRefresh or disposing is set. A previous print thread
    ''' gets about 2000 ms before it is aborted. A started Thread cannot be started again, so a
    ''' new one is built for each refresh.
    ''' </summary>
    Public Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        '##################################################################################################################################
        ' Purpose: To output to the area.
        '
        ' Input: TypeOnly (IDataRow.ValueType.Normal, Location, RealTimeClock) limits to request print.
        '##################################################################################################################################
        Dim intIndex As Integer
        Dim intSleepCount As Long
        Dim objDataRows As Collection
        Dim strTemp As String

        Try
            If HoldRefresh Then Exit Sub
            If mbolDisposing Then Exit Sub
            Static mobjSyncRoot As Object = New Object

            SyncLock mobjSyncRoot
                Try
                    If IsNothing(objPrintThread) Then
                        objPrintThread = New Threading.Thread(AddressOf Print)
                    End If

                    ' Thread kill code....
                    ' The application thread is set to loop until all the data is printed.

                    intSleepCount = 0
                    While objPrintThread.IsAlive()
                        Application.DoEvents()
                        Threading.Thread.Sleep(1)
                        intSleepCount = intSleepCount + 1
                        If intSleepCount >= 2000 Then
                            objPrintThread.Abort()
                            intSleepCount = 0
                        End If
                    End While

                    objPrintThread = Nothing ' Release the old shell.
                    objPrintThread = New Threading.Thread(AddressOf Print)

                    objDataRows = New Collection
                    objDataRows.Add(TypeOnly, "TYPE")
                    intIndex = Row
                    strTemp = mobjData.PageData(intIndex, mobjPages.Page, mobjPages.SetCount)
                    objDataRows.Add(intIndex, "STARTROW")

                    objPrintThread.Start(objDataRows)

                    ' Allow the thread a little while to load up the UI.  A race will happen if more
                    ' than one thread attempts to update the UI at the same time.
                    If Syncronize Then

                        intSleepCount = 0
                        While objPrintThread.IsAlive()
                            Application.DoEvents()
                            Threading.Thread.Sleep(1)
                            intSleepCount = intSleepCount + 1
                            If intSleepCount >= 2000 Then
                                objPrintThread.Abort()
                                intSleepCount = 0
                            End If
                        End While


                        ' Wait for the buffer to clean out.
                        Do
                            Application.DoEvents()
                            Threading.Thread.Sleep(1)
                        Loop While mobjPort.BytesToWrite > 0

                    End If
                Catch Ex As Exception
                Finally
                End Try
            End SyncLock
        Catch Ex As Exception
        End Try
    End Sub

    Public Overrides Sub Right()
        Try
            Column = Column + 1
            Clear()
            Refresh()
        Catch Ex As Exception
        End Try
    End Sub

    Public Overrides Sub Up()
        Try
            Row = Row - 1
            Clear()
            Refresh()
        Catch Ex As Exception
        End Try
    End Sub
#End Region

    Public Overrides Property Mode() As IGOB.OverlayMode
        '###############################################################################################################################
        ' Purpose: To set how information is displayed on the screen.
        '###############################################################################################################################
        Get
            Return menuMode
        End Get
        Set(ByVal Value As IGOB.OverlayMode)
            If Not menuMode = Value Then
                menuMode = Value
            End If

        End Set
    End Property

    Public Overrides Property WhitenessLevel() As Integer
        '###############################################################################################################################
        ' Purpose: To get level of whiteness in the display mostly dealing with cycic displays.
        '###############################################################################################################################
        Get
            Return mintWhite
        End Get

        Set(ByVal Value As Integer)

            ' Levels above 100 select white on black; 100 and below, including the default 93,
            ' select black on white.
            mintWhite = Value

            ' Colors only come out in the 'C' mode of the display 4x5 character
            ' which is an ASCII character that contains the color and font type.
            ' To support this each chr within the 4x5 needs to be updated.
            ' Control Chr(8)

            ' COLOR  = CRT color character code, 0-7
            ' 0    = Black background, white-on-black syntax
            ' 1..7   = Other background, black-on-color syntax
            ' Setting does not affect cursor.

            If Value > 100 Then
                ColorSet(IDataRow.DataColor.White, IDataRow.DataColor.Black)
            Else
                ColorSet(IDataRow.DataColor.Black, IDataRow.DataColor.White)
            End If

        End Set
    End Property


    Public Overrides ReadOnly Property Type() As IGOB.OverlayTypes
        Get
            Try
                ' Reports Rausch only while the port is open. An exception here, such as a
                ' missing port object, reports None.
                If mobjPort.IsOpen = True Then
                    Return IGOB.OverlayTypes.Rausch
                End If
                Return MyBase.Type

            Catch ex As Exception
                Return IGOB.OverlayTypes.None
            End Try
        End Get
    End Property

    Public Overloads Overrides Property Style() As IGOB.OverlayStyle
        Get
            Return MyBase.Style
        End Get

        Set(ByVal Value As IGOB.OverlayStyle)
            Dim objData As IDataRow = Nothing

            MyBase.Style = Value
            If Not mbolDisposing Then
                ' Remove a stale loc row if needed.
                If (MyBase.Style And IGOB.OverlayStyle.FootageOnly) = IGOB.OverlayStyle.FootageOnly Then
                    If Not IsNothing(mobjData.Row(IDataRow.ValueType.Location)) Then
                        mobjData.Remove(mobjData.Row(IDataRow.ValueType.Location))
                    End If
                End If
            End If
        End Set
    End Property

#End Region

End Class
