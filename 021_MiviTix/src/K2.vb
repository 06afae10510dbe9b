Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' LocationChanged can be raised on the polling thread, so COM and .NET handlers may run off
''' the UI thread. All device traffic goes through SendCommand, one request and one reply at a
''' time.
''' </summary>
<Runtime.InteropServices.ComSourceInterfaces(GetType(ILocationChanged)), Runtime.InteropServices.Guid("09740778-9A9D-4396-A6FF-5464079CC384"), Runtime.InteropServices.ComVisible(True)> _
Public Class K2
    Inherits GOB

    Public Event LocationChanged As LocationChangedDelegate
    Public Event PressureChanged As PressureChangedDelegate
    Public Event InclincationChanged As InclinationChangedDelegate
    Public Event CarrierLost As CarrierLostDelegate

    Private Enum State
        None
        Status
        Location
    End Enum
    ''' <summary>
    ''' msngLocation changes only through the Location setter after the device confirms, or
    ''' through SetLocation.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)> Private msngLocation As Single = 0.0F
    <Runtime.InteropServices.ComVisible(False)> Private mintWhite As Integer = 16
    <Runtime.InteropServices.ComVisible(False)> Private mbolReverse As Boolean = False
    <Runtime.InteropServices.ComVisible(False)> Private menuState As State = State.None
    <Runtime.InteropServices.ComVisible(False)> Private menuMode As IGOB.OverlayMode = IGOB.OverlayMode.Font
    <Runtime.InteropServices.ComVisible(False)> Private mbytSerialNumber As Byte = 1
    <Runtime.InteropServices.ComVisible(False)> Private Const NULL As Byte = 0     ' Null Character
    <Runtime.InteropServices.ComVisible(False)> Private Const SOH As Byte = 1      ' Start of Header
    <Runtime.InteropServices.ComVisible(False)> Private Const STX As Byte = 2      ' Start of Text
    <Runtime.InteropServices.ComVisible(False)> Private Const ETX As Byte = 3      ' End of Text
    <Runtime.InteropServices.ComVisible(False)> Private Const EOT As Byte = 4      ' End of Transmission
    <Runtime.InteropServices.ComVisible(False)> Private Const NAK As Byte = 21     ' Negative acknowledgement
    ''' <summary>
    ''' The host byte picks which destination handles a request; every request in this class
    ''' uses client 1.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)> Private Const TITLER_HOST As Byte = 1
    <Runtime.InteropServices.ComVisible(False)> Private Const MAIN_DIST_HOST As Byte = 2
    <Runtime.InteropServices.ComVisible(False)> Private Const LAT_DIST_HOST As Byte = 3
    <Runtime.InteropServices.ComVisible(False)> Private Const MAIN_GROUT_HOST As Byte = 4
    <Runtime.InteropServices.ComVisible(False)> Private Const MAIN_INCL_HOST As Byte = 5
    ''' <summary>
    ''' Bytes below ESCAPE_CHARACTER_LIMIT travel as ESCAPE_CHARACTER followed by the byte plus
    ''' the limit.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)> Private Const ESCAPE_CHARACTER As Byte = &H10
    <Runtime.InteropServices.ComVisible(False)> Private Const ESCAPE_CHARACTER_LIMIT As Byte = &H20
    <Runtime.InteropServices.ComVisible(False)> Private Const REQUEST_PACKET As Byte = &H20
    ''' <summary>
    ''' Urgent types are the normal types with bit 0x80 set; this class sends only
    ''' REQUEST_PACKET.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)> Private Const REQUEST_PACKET_URGENT As Byte = &HA0
    <Runtime.InteropServices.ComVisible(False)> Private Const RESPONSE_PACKET As Byte = &H21
    <Runtime.InteropServices.ComVisible(False)> Private Const RESPONSE_PACKET_URGENT As Byte = &HA1
    <Runtime.InteropServices.ComVisible(False)> Private Const STATUS_PACKET As Byte = &H22
    <Runtime.InteropServices.ComVisible(False)> Private Const STATUS_PACKET_URGENT As Byte = &HA2
    <Runtime.InteropServices.ComVisible(False)> Private Const ENCRYPTION_SEQUENCE As String = "ENCRYPTION_KEY_PLACEHOLDER"
    <Runtime.InteropServices.ComVisible(False)> Private Const INFO_COMMAND As String = "INFO"
    <Runtime.InteropServices.ComVisible(False)> Private Const EXTENT_COMMAND As String = "EXTENT"
    <Runtime.InteropServices.ComVisible(False)> Private Const DIST_COMMAND = "DIST"
    <Runtime.InteropServices.ComVisible(False)> Private Const UNITS_COMMAND = "UNITS"
    <Runtime.InteropServices.ComVisible(False)> Private Const ANGLE_COMMAND = "ANGLE"
    <Runtime.InteropServices.ComVisible(False)> Private Const RANGE_COMMAND = "RANGE"
    <Runtime.InteropServices.ComVisible(False)> Private Const PRESSURE_COMMAND = "PRESSURE"
    <Runtime.InteropServices.ComVisible(False)> Private Const SCREENCLEAR_COMMAND = "SCREEN=CLEAR"
    <Runtime.InteropServices.ComVisible(False)> Private Const POS_COMMAND = "POS"
    <Runtime.InteropServices.ComVisible(False)> Private Const TEXT_COMMAND = "TEXT"
    <Runtime.InteropServices.ComVisible(False)> Private Const OUTLINE_NONE_COMMAND = "OUTLINE=NONE"
    <Runtime.InteropServices.ComVisible(False)> Private Const OUTLINE_TRANS_COMMAND = "OUTLINE=TRANS"
    <Runtime.InteropServices.ComVisible(False)> Private Const OUTLINE_INVERT_COMMAND = "OUTLINE=INVERT"
    <Runtime.InteropServices.ComVisible(False)> Private Const OUTLINE_BLACK_COMMAND = "OUTLINE=BLACK"
    ' Return values and error codes
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_ACCEPTED As Byte = 32
    ''' <summary>
    ''' These codes arrive as the single byte SendCommand returns for a status reply; the
    ''' setters here wait for PACKET_COMPLETED before treating a change as done.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_INVALID_CRC As Byte = 33
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_INVALID_HOST As Byte = 34
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_INVALID_CLIENT As Byte = 35
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_INVALID_SERIAL As Byte = 36
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_INVALID_TYPE As Byte = 37
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_INVALID_LENGTH As Byte = 38
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_INVALID_SYNTAX As Byte = 39
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_INVALID_HARDWARE_FAILURE As Byte = 40
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_INVALID_PARAMETER_OOR As Byte = 41
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_INVALID_PARAMETER_FORMAT As Byte = 42
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_SERVICE_STATE_CHANGED As Byte = 43
    <Runtime.InteropServices.ComVisible(False)> Private Const PACKET_COMPLETED As Byte = 255
    <Runtime.InteropServices.ComVisible(False)> _
    Private objPrintThread As Thread = Nothing    ' Printing thread used to send strings to overlay
    <Runtime.InteropServices.ComVisible(False)> _
    Private objLocationQueryThread As Thread = Nothing    ' Thread used to query the values from the overlay
    Private menuOldStyle As IGOB.OverlayStyle = IGOB.OverlayStyle.None

    Private Sub GOBPressure() Handles mobjGrout.PressureChanged
        If mbolDisposing Then Exit Sub
        RaiseEvent PressureChanged()
    End Sub
    Private Sub InclinationChange() Handles mobjInclination.InclinationChanged
        If mbolDisposing Then Exit Sub
        RaiseEvent InclincationChanged()
    End Sub

    ''' <summary>
    ''' Sends PRESSURE=0000.000 to the grout host and, only when that comes back as
    ''' PACKET_COMPLETED, reads PRESSURE back and stores the device's value in mobjGrout. Any
    ''' failure is swallowed and the stored pressure keeps its old value.
    ''' </summary>
    Private Sub SendZeroPressure() Handles mobjGrout.ZeroPressureChanged
        Try
            Dim bytLength() As Byte         ' Placeholder for the length of the command
            Dim bytCommand() As Byte        ' Placeholder for the actual data
            Dim bytData() As Byte           ' Placeholder for all of the data to be sent
            Dim intIndex As Integer         ' Simple index used for looping

            ' Start out by setting the location of the display
            bytData = System.Text.Encoding.Unicode.GetBytes(PRESSURE_COMMAND & "=0000.000")
            bytLength = BitConverter.GetBytes(UInt16.Parse(bytData.Length))
            ReDim bytCommand(bytData.Length + 3)
            bytCommand(0) = STX                  ' Insert the start of the packet
            bytCommand(1) = bytLength(0)         ' Insert the length (ushort has two bytes)
            bytCommand(2) = bytLength(1)         ' " "
            bytCommand(bytCommand.Length - 1) = ETX       ' Insert the End of Text byte
            Array.Copy(bytData, 0, bytCommand, 3, bytData.Length)
            Dim bytZero() As Byte = {}
            SendCommand(MAIN_GROUT_HOST, 1, mbytSerialNumber, REQUEST_PACKET, bytCommand, bytZero)
            If bytZero IsNot Nothing AndAlso bytZero.Length > 0 AndAlso bytZero(0) = PACKET_COMPLETED Then
                'Set Pressure to zero
                bytData = System.Text.Encoding.Unicode.GetBytes(PRESSURE_COMMAND)
                bytLength = BitConverter.GetBytes(UInt16.Parse(bytData.Length))
                ReDim bytCommand(bytData.Length + 3)
                bytCommand(0) = STX                  ' Insert the start of the packet
                bytCommand(1) = bytLength(0)         ' Insert the length (ushort has two bytes)
                bytCommand(2) = bytLength(1)         ' " "
                bytCommand(bytCommand.Length - 1) = ETX       ' Insert the End of Text byte
                Array.Copy(bytData, 0, bytCommand, 3, bytData.Length)
                ReDim bytZero(-1)
                SendCommand(MAIN_GROUT_HOST, 1, mbytSerialNumber, REQUEST_PACKET, bytCommand, bytZero)
                If bytZero IsNot Nothing AndAlso bytZero.Length > 0 AndAlso bytZero(0) = STX AndAlso bytZero(bytZero.Length - 1) = ETX Then
                    Dim strValue As String = System.Text.Encoding.Unicode.GetString(bytZero.Skip(3).Take(bytZero.Length - 4).ToArray)
                    If strValue.Contains(PRESSURE_COMMAND & "=") Then
                        strValue = strValue.Substring(strValue.IndexOf(PRESSURE_COMMAND & "=") + (PRESSURE_COMMAND & "=").Length)
                        mobjGrout.SetValue = Convert.ToSingle(strValue, Globalization.CultureInfo.InvariantCulture)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        Return
    End Sub

    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        Try
            ' Only a carrier-detect drop while the port is open and not disposing raises
            ' CarrierLost. CTS changes return at once, and other pin events or a CD rise have
            ' no effect. CDHolding is read 10 ms after the event, so the line state at that
            ' moment decides.
            If e.EventType = SerialPinChange.CtsChanged Then Exit Sub
            Thread.Sleep(10)

            If e.EventType = SerialPinChange.CDChanged AndAlso mobjPort.IsOpen AndAlso Not mobjPort.CDHolding AndAlso Not mbolDisposing Then
                RaiseEvent CarrierLost()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Location uses "0000.0 ", so 12.34 becomes "0012.3 ". Pressure picks psi or bars by Units
    ''' and leaves strData unchanged for any other unit type. RealTimeClock also leaves it
    ''' unchanged, while unknown types get "".
    ''' </summary>
    Private Sub DataRequest(ByRef strData As String, ByVal Type As IDataRow.ValueType) Handles mobjData.DataRequest
        Select Case Type
            Case IDataRow.ValueType.Location : strData = Location.ToString("0000.0 ")
            Case IDataRow.ValueType.Inclination : strData = CameraInclination.Value.ToString("0.0 deg  ")
            Case IDataRow.ValueType.Pressure
                If Units = IGOB.UnitTypes.English Then
                    strData = GroutPressure.Value.ToString("0.0 psi  ")
                ElseIf Units = IGOB.UnitTypes.Metric Then
                    strData = GroutPressure.Value.ToString("0.0 bars  ")
                End If

            Case IDataRow.ValueType.RealTimeClock

            Case Else : strData = ""
        End Select
    End Sub
    Public Overrides Sub ReleaseObject()
        ' Make sure we dispose of all our events handlers
        Dispose()

        MyBase.ReleaseObject()
    End Sub
    ''' <summary>
    ''' Reports K2 only while the port is open; otherwise the base type, and None if reading the
    ''' port throws.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As IGOB.OverlayTypes
        Get
            Try
                If (mobjPort.IsOpen) Then
                    Return IGOB.OverlayTypes.K2
                Else
                    Return MyBase.Type
                End If
            Catch ex As Exception
                Return IGOB.OverlayTypes.None
            End Try
        End Get
    End Property
    '*****************************************************************************************
    ' Purpose   : This function will remove any escape characters from the data that is 
    '              passed in.
    ' Inputs    : Byte array containing the data to remove the escapr characters from.
    ' Retunrs   : Byte array containing the sanitized input.
    ' Modifies  : 
    ' Date      : 4/9/2011
    ' Notes     : 
    '*****************************************************************************************
    Private Function RemoveEscapeCharacters(ByVal input() As Byte) As Byte()
        Dim bytData As New List(Of Byte)

        ' The same array comes back when no 0x10 occurs. Each 0x10 is dropped and the byte
        ' after it is lowered by 0x20, so 10 24 becomes 04 and 10 30 becomes 10. A 0x10 in the
        ' last place reads past the end and throws, and the Catch in SendCommand then returns
        ' False.
        If input.Contains(ESCAPE_CHARACTER) Then
            For intIndex As Integer = 0 To input.Length - 1
                If input(intIndex) = ESCAPE_CHARACTER Then
                    intIndex += 1
                    bytData.Add(input(intIndex) - ESCAPE_CHARACTER_LIMIT)
                Else
                    bytData.Add(input(intIndex))
                End If
            Next intIndex
            Return bytData.ToArray
        End If
        Return input
    End Function
    '*****************************************************************************************
    ' Purpose   : This function will apply any necessary escape characters to the command
    'passed in.
    ' Inputs    : byte array containing the command the function is to apply tge escape
    '             characters to.
    ' Retunrs   : Byte array of the command to send.
    ' Modifies  : 
    ' Date      : 4/9/2011
    ' Notes     : Dont add start and end of transmission bytes
    '*****************************************************************************************
    Private Function ApplyEscapeCharacters(ByVal Command() As Byte) As Byte()
        Dim bytCommand(0 To Command.Length - 1) As Byte     ' Used to hold the modified data
        Dim intNew As Integer = 0             ' Holds the number of bytes added to data

        ' Every byte below 0x20 goes out as 0x10 followed by the byte plus 0x20, so SOH, STX,
        ' ETX, EOT, NAK, XON and XOFF never appear raw; 0x10 itself becomes 10 30. The output
        ' grows by one byte per escaped byte: {41 03} becomes {41 10 23}.
        For intIndex As Integer = 0 To Command.Length - 1
            ' See if the next byte of Command needs an escape character added to the data
            If Command(intIndex) < ESCAPE_CHARACTER_LIMIT Then
                ' The array grows one slot per escape, and intNew shifts every later write
                ' right by the number of escapes so far.
                Array.Resize(bytCommand, bytCommand.Length + 1)
                bytCommand(intIndex + intNew) = ESCAPE_CHARACTER
                intNew += 1
                bytCommand(intIndex + intNew) = Command(intIndex) + &H20
            Else
                bytCommand(intIndex + intNew) = Command(intIndex)
            End If
        Next intIndex
        Return bytCommand
    End Function
    '*****************************************************************************************
    ' Purpose   : This function will apply the encryption to the data that is being sent 
    '              to the overlay.
    ' Inputs    : Byte array holding the command to encrypt.
    ' Retunrs   : Byte array of the encrypted command.
    ' Modifies  : 
    ' Date      : 4/9/2011
    ' Notes     : 
    '*****************************************************************************************
    Private Function ApplyEncryption(ByVal Command() As Byte) As Byte()
        Dim bytCommand(0 To Command.Length - 1) As Byte     ' Used to hold the modified data
        Dim intIndex As Integer = 0           ' Index for thru the encryption sequence
        ' Add the encryption to the command
        For intSecondIndex As Integer = 0 To Command.Length - 1
            ' Each byte is XORed with the key character at the same position, cycling, so byte
            ' i uses character i mod key length, counted from the first byte of every call.
            ' Because of that, the same function both encrypts and decrypts.
            ' Convert.ToByte(Char) throws for a character above 0xFF, so every key character
            ' must stay in that range.
            bytCommand(intSecondIndex) = Command(intSecondIndex) Xor Convert.ToByte(ENCRYPTION_SEQUENCE.Chars(intIndex))
            intIndex += 1
            If intIndex >= ENCRYPTION_SEQUENCE.Length Then intIndex = 0
        Next intSecondIndex
        Return bytCommand
    End Function
    '*****************************************************************************************
    ' Purpose   : This function will determine the CRC for the command
    ' Inputs    : Byte array holding the command of which to calculate the crc for.
    ' Retunrs   : Byte array representing the CRC of the command (in little endian format).
    ' Modifies  : 
    ' Date      : 4/9/2011
    ' Notes     : 
    '*****************************************************************************************
    Private Function RetrieveCRC(ByVal Command() As Byte) As Byte()
        Dim shtCRC As UInt16
        shtCRC = calculate_crc(Command)
        ' On little-endian Windows BitConverter puts the low byte first, matching the "little
        ' endian" note above. The reply check compares bytes in this same order.
        Return BitConverter.GetBytes(shtCRC)
    End Function
    '*****************************************************************************************
    ' Purpose   : This function will send a command to and from the overlay, either requesting
    '             information from the overlay, or requesting data from the overlay. It will
    '             handle all necessary translations before sending the command, as well as any
    '             necessary responses that are receive before returning. The data returned 
    '             will be the byte array that is passed by reference.
    ' Inputs    : Byte for the host of the command
    '             Byte for the client of the command
    '             Byte storing the current serial number to be used.
    '             Type of command
    '             Command identifier
    '             Data
    ' Retunrs   : Boolean, True if the send was successful, false otherwise
    ' Modifies  : 
    ' Date      : 4/9/2011
    ' Notes     : 
    '*****************************************************************************************
    Private Function SendCommand(ByVal Host As Byte, ByVal Client As Byte, ByRef Serial As Byte, _
                                 ByVal Type As Byte, ByVal Command() As Byte, _
                                 Optional ByRef bytRetval() As Byte = Nothing) As Boolean
        Dim bytTempData() As Byte           ' Temporary Array that is used to store data inbetween processing steps
        Dim bytInput() As Byte = Nothing    ' Used to get the input off the serial port
        Dim bytNewCommand() As Byte         ' Used to hold a command
        Dim bytCRC() As Byte                ' Used to hold the CRC
        Dim dtComTime As DateTime = Nothing ' Used to determine how long it has been since a command was sent       

        ' Outgoing order: header and command, then the CRC over that plain data, then XOR
        ' encryption, then escaping, then the SOH/EOT frame. A reply is undone in exactly the
        ' reverse order, so moving any step breaks both the CRC check and the device's reading
        ' of the packet. The result is True whenever bytRetval is non-empty, and that includes
        ' a single status byte carrying an error code, so callers must test bytRetval and not
        ' the return value. With the port closed or while disposing, the result is False and
        ' bytRetval is left as passed in.
        Try
            If mobjPort.IsOpen And Not mbolDisposing Then
                ' Build the packet that is to be sent out for now
                ReDim bytTempData(0 To 3 + Command.Length)
                bytTempData(0) = Host
                bytTempData(1) = Client
                bytTempData(2) = Serial
                bytTempData(3) = Type
                Array.Copy(Command, 0, bytTempData, 4, Command.Length)

                ' Now create a variable to add the crc too
                bytCRC = RetrieveCRC(bytTempData)

                ' Add space for the CRC and the copy the CRC to bytTempData
                Array.Resize(bytTempData, bytTempData.Length + 2)
                Array.Copy(bytCRC, 0, bytTempData, bytTempData.Length - 2, bytCRC.Length)

                ' Encrypt bytTempData
                bytNewCommand = ApplyEncryption(bytTempData)

                ' Apply escape characters
                bytTempData = ApplyEscapeCharacters(bytNewCommand)

                ' Add in the Start Of Header and the End of Transmission characters
                ReDim bytNewCommand(0 To bytTempData.Length + 1)
                ' SOH and EOT are added after escaping so that they stay raw. Escaping turns
                ' every byte below 0x20 into a two-byte pair, so neither value can occur
                ' inside the frame, and a trailing EOT marks a whole reply.
                bytNewCommand(0) = SOH
                bytNewCommand(bytNewCommand.Length - 1) = EOT
                Array.Copy(bytTempData, 0, bytNewCommand, 1, bytTempData.Length)

                ' Reset the received data object to empty
                bytRetval = {}
                ReDim bytInput(-1)

                ' Get the lock so no one else can use the port at the same time
                SyncLock Me
                    ' Send out the command. If anything goes wrong in the send or receive of a packet than
                    ' the system will send the packet out again
                    ' Set the number of bytes to wait for to 1
                    mobjPort.ReceivedBytesThreshold = 1
                    ' The SyncLock taken above makes the print thread, the location polling
                    ' thread and UI callers take turns. A reply being read by one caller can't
                    ' be consumed by another while the lock is held.
                    Dim bolResend As Boolean = False
                    Do
                        ' Clear the port before sending another command to make sure no extra data is there
                        Try
                            ' Stale bytes, such as a reply that arrived late, are drained so
                            ' the first byte read after Write belongs to this request. There
                            ' are at most 10001 reads, and a read error simply ends the
                            ' draining.
                            For intLoop As Integer = 0 To 10000
                                If mobjPort.ReadExisting.Length <= 0 Then
                                    Exit For
                                End If
                            Next
                        Catch ex As Exception

                        End Try

                        dtComTime = Now()
                        mobjPort.Write(bytNewCommand, 0, bytNewCommand.Length)

                        ' Bytes are appended until the buffer starts with NAK, or starts with
                        ' SOH and ends with EOT, or 2 seconds have passed since Write. The
                        ' pause between polls comes from the BufferTime registry value
                        ' (default "20" ms); a non-numeric value throws and the outer Catch
                        ' returns False.
                        Do
                            Dim intNewBytes As Integer = mobjPort.BytesToRead    ' Get the number of bytes in the buffer
                            Dim intOldLength As Integer = bytInput.Length    ' Save the current length of bytInput
                            If intNewBytes > 0 Then
                                Array.Resize(bytInput, intOldLength + intNewBytes)
                                mobjPort.Read(bytInput, intOldLength, intNewBytes)
                            End If
                            If bytInput.Length > 0 Then
                                If bytInput(0) = NAK OrElse (bytInput(0) = SOH AndAlso bytInput(bytInput.Length - 1) = EOT) Then Exit Do
                            End If
                            ' DoEvents keeps the message loop running while a UI-thread caller
                            ' waits up to 2 seconds.
                            System.Windows.Forms.Application.DoEvents()
                            Threading.Thread.Sleep(Integer.Parse(GetRegValue("BufferTime", "20")))
                        Loop Until (Now() - dtComTime).TotalSeconds >= 2

                        ' Each failure toggles bolResend. The first failure sets it True and
                        ' the packet goes out again; the next sets it back to False and the
                        ' loop ends with what bytInput holds. After framing, NAK and CRC
                        ' failures that is empty. A failing request can therefore cost two
                        ' 2-second waits.
                        If bytInput.Length <= 0 Then                     ' Resend if no response
                            bolResend = Not bolResend
                        ElseIf bytInput(0) = NAK Then            ' Resend if nak
                            bolResend = Not bolResend
                            ReDim bytInput(-1)
                        ElseIf bytInput(0) <> SOH Then           ' Resend if unknown value
                            bolResend = Not bolResend
                            ReDim bytInput(-1)
                        ElseIf bytInput(bytInput.Length - 1) <> EOT Then ' Resend if data not complete
                            bolResend = Not bolResend
                            ReDim bytInput(-1)
                        Else
                            ' Remove the escape characters from the response
                            '-----------------------------------------------
                            Dim bytTemp(0 To bytInput.Length - 3) As Byte
                            Array.Copy(bytInput, 1, bytTemp, 0, bytTemp.Length)
                            ' Escapes come off before decryption because the sender escaped
                            ' the already encrypted bytes; the XOR routine then decrypts with
                            ' the key restarted at index 0.
                            Dim bytCommandResponse() As Byte = RemoveEscapeCharacters(bytTemp)

                            ' Now decrypt the response
                            '---------------------------
                            Dim bytDecrypt() As Byte = ApplyEncryption(bytCommandResponse)

                            ' Get the decrypted CRC value
                            '----------------------------
                            Dim bytDecryptCRC() As Byte = {bytDecrypt(bytDecrypt.Length - 2), bytDecrypt(bytDecrypt.Length - 1)}

                            ' Now create the decrypted data without the CRC
                            '--------------------------
                            Dim bytDecryptData() As Byte
                            ' The last two plain bytes are the CRC. They are compared byte by
                            ' byte with one recomputed over the bytes before them, in
                            ' RetrieveCRC order. A decrypted reply shorter than two bytes
                            ' throws here, and the method returns False.
                            ReDim bytDecryptData(0 To bytDecrypt.Length - 3)
                            Array.Copy(bytDecrypt, 0, bytDecryptData, 0, bytDecryptData.Length)

                            ' Now determine the CRC on the data and compare its CRC
                            ' to the one already in the command
                            '-----------------------------------------------
                            Dim bytCommandCrc() As Byte = RetrieveCRC(bytDecryptData)
                            If bytDecryptCRC(0) <> bytCommandCrc(0) OrElse bytDecryptCRC(1) <> bytCommandCrc(1) Then
                                ReDim bytInput(-1)     ' Resend command
                                bolResend = Not bolResend
                            Else
                                ' The reply header mirrors the request: host, client, serial,
                                ' type.
                                Dim bytResponse, bytHost, bytClient, bytType, bytCommandError As Byte
                                bytHost = bytDecryptData(0)
                                bytClient = bytDecryptData(1)
                                bytResponse = bytDecryptData(2)
                                bytType = bytDecryptData(3)

                                ' A status reply hands back a single byte, the code at offset
                                ' 4; for example {255} means PACKET_COMPLETED. Callers test
                                ' bytRetval(0) against these codes.
                                If bytType = STATUS_PACKET OrElse bytType = STATUS_PACKET_URGENT Then
                                    bytCommandError = bytDecryptData(4)

                                    bytInput = {bytCommandError}
                                    Select Case bytCommandError
                                        ' A CRC error, hardware failure or changed service
                                        ' state gets one resend. If the second reply carries
                                        ' such a code again, bytInput keeps that code and it
                                        ' is returned.
                                        Case PACKET_INVALID_CRC, PACKET_INVALID_HARDWARE_FAILURE, PACKET_SERVICE_STATE_CHANGED
                                            bolResend = Not bolResend
                                            If bolResend Then ReDim bytInput(-1)
                                        Case PACKET_INVALID_SERIAL
                                            ' The device's serial plus one is adopted, with 255
                                            ' wrapping to 1 so that 0 is never used. Every
                                            ' caller passes mbytSerialNumber ByRef, so the new
                                            ' value carries into later requests; this branch is
                                            ' the only place that field changes. The packet is
                                            ' rebuilt because the serial byte is covered by both
                                            ' the CRC and the encryption.
                                            If bytResponse = 255 Then
                                                Serial = 1
                                            Else
                                                Serial = bytResponse + 1
                                            End If

                                            ReDim bytTempData(0 To 3 + Command.Length)
                                            bytTempData(0) = Host
                                            bytTempData(1) = Client
                                            bytTempData(2) = Serial
                                            bytTempData(3) = Type
                                            Array.Copy(Command, 0, bytTempData, 4, Command.Length)

                                            ' Now create a variable to add the crc too
                                            bytCRC = RetrieveCRC(bytTempData)

                                            ' Add space for the CRC and the copy the CRC to bytTempData
                                            Array.Resize(bytTempData, bytTempData.Length + 2)
                                            Array.Copy(bytCRC, 0, bytTempData, bytTempData.Length - 2, bytCRC.Length)

                                            ' Encrypt bytTempData
                                            bytNewCommand = ApplyEncryption(bytTempData)

                                            ' Apply escape characters
                                            bytTempData = ApplyEscapeCharacters(bytNewCommand)

                                            ' Add in the Start Of Header and the End of Transmission characters
                                            ReDim bytNewCommand(0 To bytTempData.Length + 1)
                                            bytNewCommand(0) = SOH
                                            bytNewCommand(bytNewCommand.Length - 1) = EOT
                                            Array.Copy(bytTempData, 0, bytNewCommand, 1, bytTempData.Length)
                                            bolResend = Not bolResend
                                            If bolResend Then ReDim bytInput(-1)
                                        ' Addressing, type, length, syntax, format and range
                                        ' errors are not retried; the code goes back to the
                                        ' caller.
                                        Case PACKET_INVALID_CLIENT, PACKET_INVALID_HOST, PACKET_INVALID_LENGTH, _
                                            PACKET_INVALID_PARAMETER_FORMAT, PACKET_INVALID_PARAMETER_OOR, _
                                             PACKET_INVALID_SYNTAX, PACKET_INVALID_TYPE
                                            bolResend = False
                                        Case PACKET_ACCEPTED, PACKET_COMPLETED
                                            bolResend = False
                                    End Select
                                ElseIf bytType = RESPONSE_PACKET OrElse bytType = RESPONSE_PACKET_URGENT Then
                                    ReDim bytInput(bytDecryptData.Length - 5)
                                    Array.Copy(bytDecryptData, 4, bytInput, 0, bytInput.Length)
                                    bolResend = False
                                End If
                            End If
                        End If
                    Loop While bolResend
                    bytRetval = bytInput
                    GC.Collect()    ' Collect all of the garbase now
                    Return bytRetval.Length > 0
                End SyncLock
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reopens the port with fixed settings, identifies the device with INFO, then reads EXTENT
    ''' and RANGE, turns outlines off, pushes the units and starts location polling. bolOK
    ''' becomes True as soon as INFO holds "DEVICE=". A later exception resets it to False with
    ''' ErrorType.Other. If the port is closed on entry, nothing is sent, bolOK stays False, and
    ''' ErrorType and ErrorText are left untouched.
    ''' </summary>
    Friend Sub K2_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As ILocationChanged.ErrorType, ByRef ErrorText As String) Handles MyBase.OverlayTest
        Try
            bolOK = False

            If mobjPort.IsOpen Then
                ' The old polling thread is aborted and replaced by a new, unstarted one. A
                ' Thread can be started only once, and this one starts only at the end, after
                ' setup has succeeded.
                mobjPort.Close()
                System.Windows.Forms.Application.DoEvents()
                Thread.Sleep(200)
                If Not IsNothing(objLocationQueryThread) Then
                    objLocationQueryThread.Abort()
                End If
                objLocationQueryThread = Nothing
                objLocationQueryThread = New Thread(AddressOf LocationQuery)

                mobjPort.BaudRate = 19200
                mobjPort.DataBits = 8
                mobjPort.DiscardNull = False
                mobjPort.DtrEnable = True
                ' XOnXOff can coexist with this binary protocol because escaping keeps 0x11
                ' and 0x13 out of every frame this class sends.
                mobjPort.Handshake = Handshake.XOnXOff
                mobjPort.Parity = Parity.None
                mobjPort.ReadBufferSize = 1024
                mobjPort.ReadTimeout = 2000
                mobjPort.WriteTimeout = 2000
                mobjPort.ReceivedBytesThreshold = 3
                mobjPort.RtsEnable = True
                mobjPort.StopBits = StopBits.One
                mobjPort.Encoding = System.Text.Encoding.Default
                mobjPort.Open()
                System.Windows.Forms.Application.DoEvents()
                If mobjPort.IsOpen Then
                    menuState = State.Status
                    mobjPort.ReceivedBytesThreshold = 18
                    If GetRegValue("BufferTime", "20") = "20" Then SetRegValue("BufferTime", "20")
                    Thread.Sleep(CType(GetRegValue("BufferTime", "20"), Integer))
                    mobjPort.BaseStream.Flush()
                    'GetStatus
                    Dim bytCommand() As Byte ' Placeholder for the actual data
                    Dim bytData() As Byte           ' Placeholder for all of the data to be sent
                    ' Request text is UTF-16 little-endian (Encoding.Unicode) wrapped as STX,
                    ' a 2-byte byte count, the text, then ETX. "INFO" gives 8 text bytes and a
                    ' 12-byte frame whose count bytes are 8, 0.
                    Dim bytOption() = System.Text.Encoding.Unicode.GetBytes(INFO_COMMAND)
                    Dim bytLength() As Byte = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))

                    ReDim bytData(bytOption.Length + 3)
                    bytData(0) = STX
                    bytData(1) = bytLength(0)
                    bytData(2) = bytLength(1)
                    bytData(bytData.Length - 1) = ETX
                    Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)

                    ReDim bytCommand(-1)
                    SendCommand(TITLER_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData, bytCommand)

                    ' A reply must start with STX and end with ETX. Skip(3) drops STX and the
                    ' count, and Take(Length - 4) drops ETX, leaving only the text.
                    If Not bytCommand Is Nothing AndAlso bytCommand.Length > 0 AndAlso bytCommand(0) = STX AndAlso bytCommand(bytCommand.Length - 1) = ETX Then
                        Dim strValue As String = System.Text.Encoding.Unicode.GetString(bytCommand.Skip(3).Take(bytCommand.Length - 4).ToArray)
                        If strValue.Contains("DEVICE=") Then
                            mstrVersion = System.Text.Encoding.Unicode.GetString(bytCommand.Skip(3).Take(bytCommand.Length - 4).ToArray)
                            bolOK = True
                            bytOption = System.Text.Encoding.Unicode.GetBytes(EXTENT_COMMAND)
                            bytLength = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))

                            ReDim bytData(bytOption.Length + 3)
                            bytData(0) = STX
                            bytData(1) = bytLength(0)
                            bytData(2) = bytLength(1)
                            bytData(bytData.Length - 1) = ETX
                            Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)

                            ReDim bytCommand(-1)
                            SendCommand(TITLER_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData, bytCommand)

                            If Not bytCommand Is Nothing AndAlso bytCommand.Length > 0 AndAlso bytCommand(0) = STX AndAlso bytCommand(bytCommand.Length - 1) = ETX Then
                                strValue = System.Text.Encoding.Unicode.GetString(bytCommand.Skip(3).Take(bytCommand.Length - 4).ToArray)
                                Dim intWidth = 28
                                Dim intHeight = 9
                                ' ProDataRows from the registry replaces the 9-row default,
                                ' but HEIGHT from EXTENT overrides both.
                                If GetRegValue("ProDataRows", "9").Length >= 0 AndAlso IsNumeric(GetRegValue("ProDataRows", "9")) Then intHeight = GetRegValue("ProDataRows", "9")
                                If strValue.Contains("HEIGHT=") AndAlso strValue.Contains("WIDTH=") Then
                                    ' Exactly two characters are read after each key, so
                                    ' "HEIGHT=09" gives 9. A reply such as "HEIGHT=9;" fails
                                    ' Integer.Parse, and the whole test ends in the Catch with
                                    ' bolOK False.
                                    intHeight = Integer.Parse(strValue.Substring(strValue.IndexOf("HEIGHT=") + "HEIGHT=".Length, 2))
                                    intWidth = Integer.Parse(strValue.Substring(strValue.IndexOf("WIDTH=") + "WIDTH=".Length, 2))
                                End If
                                Dim objFont As New Font With {.SetActive = True, .SetIndex = 0, .SetIsFont = True, .SetIsGraphic = False}
                                mobjFonts.Add(objFont)
                                With objFont
                                    .SetColumns = intWidth
                                    .SetRows = intHeight
                                End With
                            Else
                                ' Without a usable EXTENT reply, the screen is taken as 28
                                ' columns by ProDataRows rows (default 9).
                                Dim objFont As New Font With {.SetActive = True, .SetIndex = 0, .SetIsFont = True, .SetIsGraphic = False}
                                mobjFonts.Add(objFont)
                                With objFont
                                    .SetColumns = 28
                                    If GetRegValue("ProDataRows", "9").Length >= 0 AndAlso IsNumeric(GetRegValue("ProDataRows", "9")) Then
                                        .SetRows = GetRegValue("ProDataRows", "9")
                                    Else
                                        .SetRows = 9
                                    End If
                                End With
                            End If

                            ' Now enable all the gobs and set the necessary variables
                            mobjInclination.SetEnabled = True
                            mobjGrout.SetEnabled = True
                            mobjLateral.SetEnabled = True

                            'Get the range setting
                            bytOption = System.Text.Encoding.Unicode.GetBytes(RANGE_COMMAND)
                            bytLength = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))

                            ReDim bytData(bytOption.Length + 3)
                            bytData(0) = STX
                            bytData(1) = bytLength(0)
                            bytData(2) = bytLength(1)
                            bytData(bytData.Length - 1) = ETX
                            Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)

                            ReDim bytCommand(-1)
                            SendCommand(MAIN_INCL_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData, bytCommand)

                            If Not bytCommand Is Nothing AndAlso bytCommand.Length > 0 AndAlso bytCommand(0) = STX AndAlso bytCommand(bytCommand.Length - 1) = ETX Then
                                strValue = System.Text.Encoding.Unicode.GetString(bytCommand.Skip(3).Take(bytCommand.Length - 4).ToArray)
                                If strValue.Contains(RANGE_COMMAND & "=") Then
                                    strValue = strValue.Substring(strValue.IndexOf(RANGE_COMMAND & "=") + (RANGE_COMMAND & "=").Length)
                                    ' The text after "RANGE=" must be an integer only. A value
                                    ' of 11 gives a ±11 inclination scale and any other number
                                    ' gives ±5. Non-numeric text throws and fails the test.
                                    If Integer.Parse(strValue) = 11 Then
                                        mobjInclination.MaxValue = 11.0F
                                        mobjInclination.MinValue = -11.0F
                                    Else
                                        mobjInclination.MaxValue = 5.0F
                                        mobjInclination.MinValue = -5.0F
                                    End If
                                End If
                            End If

                            'Set the outline text to off
                            bytOption = System.Text.Encoding.Unicode.GetBytes(OUTLINE_NONE_COMMAND)
                            bytLength = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))

                            ReDim bytData(bytOption.Length + 3)
                            bytData(0) = STX
                            bytData(1) = bytLength(0)
                            bytData(2) = bytLength(1)
                            bytData(bytData.Length - 1) = ETX
                            Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)

                            ReDim bytCommand(-1)
                            SendCommand(TITLER_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData, bytCommand)

                            If Not bytCommand Is Nothing AndAlso bytCommand.Length > 0 AndAlso bytCommand(0) = STX AndAlso bytCommand(bytCommand.Length - 1) = ETX Then
                            End If

                            ' Make sure all the values are set on the overlay
                            mobjGrout.MaxValue = 50.0!
                            ' Assigning the current value resends the unit commands only
                            ' because menuState is still Status here. The Units setter skips
                            ' unchanged values in any other state, so this line must stay
                            ' ahead of menuState = State.Location.
                            Units = Units
                            menuState = State.Location
                            SetLocation = Location
                            ' Polling starts last, after fonts, limits and units are set.
                            objLocationQueryThread.Start()
                        Else
                            ErrorType = ErrorType.Status
                            ErrorText = "Status not received."
                        End If
                    Else
                        ErrorType = ErrorType.Status
                        ErrorText = "Status not received."
                    End If
                Else
                    ErrorType = ErrorType.CommPortError
                    ErrorText = mobjPort.PortName & " is not open."
                End If
            End If
        Catch ex As Exception
            ErrorType = ErrorType.Other
            ErrorText = ex.Message
            bolOK = False
        End Try

        Return
    End Sub
    ''' <summary>
    ''' Polls on its own thread until mbolDisposing is set. Each pass reads distance from the
    ''' lateral or the main distance host according to Lateral.Value, then reads angle and
    ''' pressure only while their Record flags are set, then sleeps for BufferTime ms. Any error
    ''' other than an abort skips the rest of that pass and the loop continues; a
    ''' ThreadAbortException from Dispose or OverlayTest ends it.
    ''' </summary>
    Private Sub LocationQuery()
        Dim strValue As String = ""
        Dim bytCommand() As Byte
        Dim bytData() As Byte           ' Placeholder for all of the data to be sent
        Dim bytLength() As Byte         ' Placeholder for the length of the command
        Dim bytOption() As Byte         ' Placeholder for the actual data

        Do While Not mbolDisposing
            Try
                strValue = ""
                'Get the value of the current location
                bytOption = System.Text.Encoding.Unicode.GetBytes(DIST_COMMAND)
                bytLength = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))
                ReDim bytData(bytOption.Length + 3)
                bytData(0) = STX                  ' Insert the start of the packet
                bytData(1) = bytLength(0)         ' Insert the length (ushort has two bytes)
                bytData(2) = bytLength(1)         ' " "
                bytData(bytData.Length - 1) = ETX       ' Insert the End of Text byte
                Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)
                ReDim bytCommand(-1)
                If Lateral.Value Then
                    SendCommand(LAT_DIST_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData, bytCommand)
                Else
                    SendCommand(MAIN_DIST_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData, bytCommand)
                End If
                If Not bytCommand Is Nothing AndAlso bytCommand.Length > 0 AndAlso bytCommand(0) = STX AndAlso bytCommand(bytCommand.Length - 1) = ETX Then
                    strValue = System.Text.Encoding.Unicode.GetString(bytCommand.Skip(3).Take(bytCommand.Length - 4).ToArray)
                    If strValue.Contains("DIST=") Then
                        strValue = strValue.Substring(strValue.IndexOf("DIST=") + "DIST=".Length)
                        ' SetLocation raises LocationChanged only when the number differs, and
                        ' never writes back to the device. The device's number has a point
                        ' decimal, whatever the machine's culture.
                        SetLocation = Convert.ToSingle(strValue, Globalization.CultureInfo.InvariantCulture)
                    End If
                End If

                ' Check if we are watching the inclination
                If mobjInclination.Record Then
                    bytOption = System.Text.Encoding.Unicode.GetBytes(ANGLE_COMMAND)
                    bytLength = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))
                    ReDim bytData(bytOption.Length + 3)
                    bytData(0) = STX                  ' Insert the start of the packet
                    bytData(1) = bytLength(0)         ' Insert the length (ushort has two bytes)
                    bytData(2) = bytLength(1)         ' " "
                    bytData(bytData.Length - 1) = ETX       ' Insert the End of Text byte
                    Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)
                    ReDim bytCommand(-1)
                    SendCommand(MAIN_INCL_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData, bytCommand)
                    If Not bytCommand Is Nothing AndAlso bytCommand.Length > 0 AndAlso bytCommand(0) = STX AndAlso bytCommand(bytCommand.Length - 1) = ETX Then
                        strValue = System.Text.Encoding.Unicode.GetString(bytCommand.Skip(3).Take(bytCommand.Length - 4).ToArray)
                        If strValue.Contains(ANGLE_COMMAND & "=") Then
                            strValue = strValue.Substring(strValue.IndexOf(ANGLE_COMMAND & "=") + (ANGLE_COMMAND & "=").Length)
                            mobjInclination.SetValue = Convert.ToSingle(strValue, Globalization.CultureInfo.InvariantCulture)
                        End If
                    End If
                End If

                ' Check if we are recording the pressure
                If mobjGrout.Record Then
                    bytOption = System.Text.Encoding.Unicode.GetBytes(PRESSURE_COMMAND)
                    bytLength = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))
                    ReDim bytData(bytOption.Length + 3)
                    bytData(0) = STX                  ' Insert the start of the packet
                    bytData(1) = bytLength(0)         ' Insert the length (ushort has two bytes)
                    bytData(2) = bytLength(1)         ' " "
                    bytData(bytData.Length - 1) = ETX       ' Insert the End of Text byte
                    Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)
                    ReDim bytCommand(-1)
                    SendCommand(MAIN_GROUT_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData, bytCommand)
                    If Not bytCommand Is Nothing AndAlso bytCommand.Length > 0 AndAlso bytCommand(0) = STX AndAlso bytCommand(bytCommand.Length - 1) = ETX Then
                        strValue = System.Text.Encoding.Unicode.GetString(bytCommand.Skip(3).Take(bytCommand.Length - 4).ToArray)
                        If strValue.Contains(PRESSURE_COMMAND & "=") Then
                            strValue = strValue.Substring(strValue.IndexOf(PRESSURE_COMMAND & "=") + (PRESSURE_COMMAND & "=").Length)
                            mobjGrout.SetValue = Convert.ToSingle(strValue, Globalization.CultureInfo.InvariantCulture)
                        End If
                    End If
                End If

                System.Threading.Thread.Sleep(Integer.Parse(GenFuncs.GetRegValue("BufferTime", "20")))
            Catch ex As Threading.ThreadAbortException
                Exit Do
            Catch ex As Exception

            End Try
        Loop
    End Sub
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim lngWait As Long = 0 ' Used as a simple timeout counter
        Try
            ' Clear must run before mbolDisposing is set, since Clear sends nothing once the
            ' flag is True.
            Clear()
            mbolDisposing = True
            ' Both waits share lngWait, a budget of about 2000 sleeps of at least 1 ms each.
            ' Once it runs out, Abort is called on every further pass until the thread ends,
            ' and the second thread gets only what the first left of the budget.
            If Not IsNothing(objPrintThread) Then
                Do While objPrintThread.IsAlive
                    System.Windows.Forms.Application.DoEvents()
                    Thread.Sleep(1)
                    lngWait += 1
                    If lngWait >= 2000 Then objPrintThread.Abort()
                Loop
            End If
            If Not IsNothing(objLocationQueryThread) Then
                Do While objLocationQueryThread.IsAlive
                    System.Windows.Forms.Application.DoEvents()
                    Thread.Sleep(1)
                    lngWait += 1
                    If lngWait >= 2000 Then objLocationQueryThread.Abort()
                Loop
            End If
        Catch ex As Exception

        Finally
            ' Finally drops the thread references and runs the base Dispose even if waiting
            ' throws.
            objPrintThread = Nothing
            objLocationQueryThread = Nothing
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Public Overrides Sub Clear()
        Dim bolHoldRefresh As Boolean = False
        Try
            ' Nothing is sent while a refresh hold is already on or while disposing.
            ' HoldRefresh is True while SCREEN=CLEAR goes out, so Refresh calls do nothing and
            ' a pending Print waits; it is then set back to False, the only value it can have
            ' had here.
            If Not HoldRefresh And Not mbolDisposing Then
                bolHoldRefresh = HoldRefresh
                HoldRefresh = True

                Dim bytCommand() As Byte

                Dim bytLength() As Byte        ' Placeholder for the length of the command
                Dim bytData() As Byte                          ' Placeholder for all of the other commands and data
                bytData = System.Text.Encoding.Unicode.GetBytes(SCREENCLEAR_COMMAND)
                bytLength = BitConverter.GetBytes(UInt16.Parse(bytData.Length))
                ReDim bytCommand(bytData.Length + 3)
                bytCommand(0) = STX

                bytCommand(1) = bytLength(0)
                bytCommand(2) = bytLength(1)
                bytCommand(bytCommand.Length - 1) = ETX
                Array.Copy(bytData, 0, bytCommand, 3, bytData.Length)

                SendCommand(TITLER_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytCommand)
                HoldRefresh = bolHoldRefresh
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub Down()
        Try
            ' The screen is cleared before the redraw because Refresh only writes text at the
            ' new Row and Column and sends no clear of its own.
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
    Public Overrides Property Location() As Single
        Get
            Return msngLocation
        End Get
        Set(ByVal Value As Single)
            ' "000.000" sets only a minimum width: 12.5 goes out as "DIST=012.500" and 1234.5
            ' as "DIST=1234.500". The lateral or main distance host is chosen by
            ' Lateral.Value, the same as in polling.
            Try
                If mbolDisposing Then Exit Property

                Dim strData As String = ""

                ' Start out by setting the location of the display
                Dim bytOption() = System.Text.Encoding.Unicode.GetBytes(DIST_COMMAND & "=" & Value.ToString("000.000", Globalization.CultureInfo.InvariantCulture))
                Dim bytLength() As Byte = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))
                Dim bytData() As Byte
                ReDim bytData(bytOption.Length + 3)
                bytData(0) = STX                  ' Insert the start of the packet
                bytData(1) = bytLength(0)         ' Insert the length (ushort has two bytes)
                bytData(2) = bytLength(1)         ' " "
                bytData(bytData.Length - 1) = ETX       ' Insert the End of Text byte
                Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)
                Dim bytLocation() As Byte = {}
                If Lateral.Value Then
                    SendCommand(LAT_DIST_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData, bytLocation)
                Else
                    SendCommand(MAIN_DIST_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData, bytLocation)
                End If
                ' msngLocation and LocationChanged change only on a PACKET_COMPLETED status;
                ' PACKET_ACCEPTED, an error code or no reply keep the old value. Unlike
                ' SetLocation, an unchanged value still raises the event once it is confirmed.
                If bytLocation IsNot Nothing AndAlso bytLocation.Length > 0 AndAlso bytLocation(0) = PACKET_COMPLETED Then
                    msngLocation = Value
                    RaiseEvent LocationChanged()
                End If

            Catch ex As Exception

            End Try
        End Set
    End Property

    Private Sub LateralChanged() Handles mobjLateral.LateralChanged
        'Reload the distance on the screen
        Try
            ' Nothing happens while lateral is disabled or during disposal. Only the location
            ' row, found by its value type, is redrawn, so no other row's value is
            ' overwritten.
            If Not mobjLateral.Enabled Or mbolDisposing Then Exit Sub
            If Not IsNothing(mobjData) AndAlso Not IsNothing(mobjData.Row(IDataRow.ValueType.Location)) Then
                ' Make sure that the correct value is being updated
                ' so we dont set the distance of the inclincation or
                ' something else.
                DataChanged(mobjData.Row(IDataRow.ValueType.Location).Index)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Stores the location read from the overlay and raises the LocationChanged event
    ''' when the value differs, without sending it back to the overlay.
    ''' </summary>
    ''' <param name="Value">Value to be set.</param>
    ''' <remarks></remarks>
    Protected Friend WriteOnly Property SetLocation() As Single
        Set(ByVal Value As Single)
            If msngLocation = Value Or mbolDisposing Then Exit Property
            msngLocation = Value
            RaiseEvent LocationChanged()
        End Set
    End Property
    ''' <summary>
    ''' This procedure will print the data on the screen.  It holds the timing for the GOB.
    ''' </summary>
    ''' <param name="objData">Collection holding the type of data to refresh under the key "TYPE"
    ''' (IDataRow.ValueType) and the row to start the displayable data on under the key "STARTROW".
    ''' ALL KEYS ARE CASE SENSITIVE.</param>
    ''' <remarks>  This procedure must be running on its own thread.  It must be called
    ''' using ParameterizedThread.Start(object as generic object).</remarks>
    Private Sub Print(ByVal objData As Object)
        Dim bolLocation As Boolean                  ' Used to determine if the data is location data.
        Dim bolInclination As Boolean               ' Used to determine if the data is inclination data.
        Dim bolPressure As Boolean                  ' Used to determine if the data is pressure data
        Dim bolRTC As Boolean                       ' Used to determine if the data is an rtc data
        Dim intType As IDataRow.ValueType = IDataRow.ValueType.Normal     ' Type of Data to refresh
        Dim intStartRow As Integer = 0              ' Row to start the displayable data on
        Static bolInUse As Boolean                  ' Removes the chance of this thread being run more than once at a time.
        Dim datRow As DataRow = Nothing
        Dim bolLooping As Boolean = False           ' Used to determine if we are currently looping
        Dim intLine As Integer = 1                  ' Line offset of the data being printed
        Dim objPrint As String = ""

        ' bolInUse is a Static local, kept per instance across calls, and acts with
        ' HoldRefresh as a busy-wait gate. bolLooping is set only by the call that took the
        ' gate, so the Finally frees bolInUse only for that call, and an early exit on
        ' disposing leaves the gate alone.
        Try
            If mbolDisposing Then Exit Sub
            ' Wait until this function is no longer in use before starting to use it.
            Do While bolInUse Or HoldRefresh
                System.Windows.Forms.Application.DoEvents()
            Loop
            bolInUse = True : bolLooping = True

            If Not IsNothing(objData) Then
                Try
                    With CType(objData, Collection)
                        Try
                            intType = CType(.Item("TYPE"), IDataRow.ValueType)
                        Catch ex As Exception

                        End Try
                        Try
                            intStartRow = CType(.Item("STARTROW"), Integer)
                        Catch ex As Exception

                        End Try
                    End With
                    bolLocation = intType = IDataRow.ValueType.Location
                    bolInclination = intType = IDataRow.ValueType.Inclination
                    bolPressure = intType = IDataRow.ValueType.Pressure
                    bolRTC = intType = IDataRow.ValueType.RealTimeClock
                Catch ex As Exception
                End Try
            End If
            ' Titles are drawn only when Style includes TitleOnly and this refresh is not for
            ' one of the four value types. Otherwise either all rows or a single value row are
            ' drawn.
            If (Style And IGOB.OverlayStyle.TitleOnly) = IGOB.OverlayStyle.TitleOnly And Not bolLocation And Not bolRTC And
                  Not bolInclination And Not bolPressure Then
                'Only the titles are printed and this is no data refresh.
                Dim objString As String = "", objLine As String = ""
                Dim intRow As Integer = 0, intCol As Integer = 0
                Dim strOutline As String = OUTLINE_NONE_COMMAND
                ' The title is added as a temporary data row to obtain its display text and
                ' colours, then removed. HoldRefresh stays True for that span, so any Refresh
                ' call made meanwhile does nothing.
                HoldRefresh = True
                datRow = mobjData.Add(mobjTitle.Text)
                objPrint = datRow.DisplayableData(False)
                ' Colour to outline: black on white gives INVERT, black on anything else
                ' BLACK, white on black TRANS, white on anything else NONE. The trailing ";"
                ' lets the outline lead a packet of further commands.
                Select Case datRow.ForeColor
                    Case IDataRow.DataColor.Black
                        If datRow.BackColor = IDataRow.DataColor.White Then
                            strOutline = OUTLINE_INVERT_COMMAND & ";"
                        Else
                            strOutline = OUTLINE_BLACK_COMMAND & ";"
                        End If
                    Case IDataRow.DataColor.White
                        If datRow.BackColor = IDataRow.DataColor.Black Then
                            strOutline = OUTLINE_TRANS_COMMAND & ";"
                        Else
                            strOutline = OUTLINE_NONE_COMMAND & ";"
                        End If
                End Select
                mobjData.Remove(datRow)
                datRow = Nothing
                HoldRefresh = False

                ' intRow starts as the title's line count minus one. With 9 rows and a 3-line
                ' Bottom title it becomes 9 - 1 - 2 = 6, so the lines go to rows 6, 7 and 8. A
                ' title taller than the screen is pinned to row 0.
                intRow = objPrint.Split(vbCrLf).GetUpperBound(0)
                ' Determine the offset of the line based on the position of the text
                Select Case True
                    Case (mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle
                        intRow = CType(mobjFonts.ActiveFont, IFont).Rows / 2 - intRow
                    Case (mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom
                        intRow = CType(mobjFonts.ActiveFont, IFont).Rows - 1 - intRow
                    Case Else
                        intRow = 0
                End Select
                If intRow < 0 Then intRow = 0

                Select Case True
                    Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                        ' For Center, each line starts at the middle column minus half its
                        ' length: 28 columns and "ABCD" give 14 - 2 = 12. For Right it is the
                        ' column count minus the length, 28 - 4 = 24. Left keeps column 0.
                        intCol = CType(mobjFonts.ActiveFont, IFont).Columns / 2
                    Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                        intCol = CType(mobjFonts.ActiveFont, IFont).Columns
                End Select
                If intCol < 0 Then intCol = 0

                intLine = 0
                ' All title lines go in one packet as POS/TEXT pairs joined by ";", for
                ' example POS=06,24;TEXT="ABCD";POS=07,26;TEXT="XY".
                For Each objString In objPrint.Split(vbCrLf)
                    If Not String.IsNullOrEmpty(objLine) Then objLine &= ";"
                    If intCol > 0 Then
                        Select Case True
                            Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                                objLine &= POS_COMMAND & "=" & (intRow + intLine).ToString("00") & "," & CInt(intCol - (objString.Length / 2)).ToString("00") & ";"
                                objLine &= TEXT_COMMAND & "=" & ControlChars.Quote & objString & ControlChars.Quote
                            Case (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right
                                objLine &= POS_COMMAND & "=" & (intRow + intLine).ToString("00") & "," & (intCol - (objString.Length)).ToString("00") & ";"
                                objLine &= TEXT_COMMAND & "=" & ControlChars.Quote & objString & ControlChars.Quote
                            Case Else
                                objLine &= POS_COMMAND & "=" & (intRow + intLine).ToString("00") & "," & intCol.ToString("00") & ";"
                                objLine &= TEXT_COMMAND & "=" & ControlChars.Quote & objString & ControlChars.Quote
                        End Select
                    Else
                        objLine &= POS_COMMAND & "=" & (intRow + intLine).ToString("00") & ",00;"
                        objLine &= TEXT_COMMAND & "=" & ControlChars.Quote & objString & ControlChars.Quote
                    End If
                    intLine += 1
                Next

                If Not String.IsNullOrEmpty(objLine) Then
                    If Not String.IsNullOrEmpty(strOutline) Then
                        Dim bytOutlineData() As Byte           ' Placeholder for all of the data to be sented
                        Dim bytOutlineLength() As Byte         ' Placeholder for the length of the command
                        Dim bytOutlineCommand() As Byte          ' Placeholder for the actual data
                        bytOutlineData = System.Text.Encoding.Unicode.GetBytes(strOutline)
                        bytOutlineLength = BitConverter.GetBytes(UInt16.Parse(bytOutlineData.Length))
                        ReDim bytOutlineCommand(bytOutlineData.Length + 3)
                        bytOutlineCommand(0) = STX                  ' Insert the start of the packet
                        bytOutlineCommand(1) = bytOutlineLength(0)         ' Insert the length (ushort has two bytes)
                        bytOutlineCommand(2) = bytOutlineLength(1)         ' " "
                        bytOutlineCommand(bytOutlineCommand.Length - 1) = ETX       ' Insert the End of Text byte
                        Array.Copy(bytOutlineData, 0, bytOutlineCommand, 3, bytOutlineData.Length)

                        SendCommand(TITLER_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytOutlineCommand)
                    End If

                    Dim bytData() As Byte           ' Placeholder for all of the data to be sented
                    Dim bytLength() As Byte         ' Placeholder for the length of the command
                    Dim bytCommand() As Byte          ' Placeholder for the actual data
                    bytData = System.Text.Encoding.Unicode.GetBytes(objLine)
                    bytLength = BitConverter.GetBytes(UInt16.Parse(bytData.Length))
                    ReDim bytCommand(bytData.Length + 3)
                    bytCommand(0) = STX                  ' Insert the start of the packet
                    bytCommand(1) = bytLength(0)         ' Insert the length (ushort has two bytes)
                    bytCommand(2) = bytLength(1)         ' " "
                    bytCommand(bytCommand.Length - 1) = ETX       ' Insert the End of Text byte
                    Array.Copy(bytData, 0, bytCommand, 3, bytData.Length)

                    SendCommand(TITLER_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytCommand)
                End If
                Exit Sub
            ElseIf Not bolLocation AndAlso Not bolRTC AndAlso Not bolInclination AndAlso Not bolPressure Then
                'Refresh of all of the Rows
                Dim intNewRow As Integer = Row
                Dim strDisplay As String = mobjData.PageData(intNewRow, mobjPages.Page, mobjPages.SetCount)
                Dim strOutline As String = OUTLINE_NONE_COMMAND
                Dim objString As String = ""

                If mobjData.Count > 0 Then
                    Select Case mobjData(0).ForeColor
                        Case IDataRow.DataColor.Black
                            If mobjData(0).BackColor = IDataRow.DataColor.White Then
                                strOutline = OUTLINE_INVERT_COMMAND & ";"
                            Else
                                strOutline = OUTLINE_BLACK_COMMAND & ";"
                            End If
                        Case IDataRow.DataColor.White
                            If mobjData(0).BackColor = IDataRow.DataColor.Black Then
                                strOutline = OUTLINE_TRANS_COMMAND & ";"
                            Else
                                strOutline = OUTLINE_NONE_COMMAND & ";"
                            End If
                    End Select
                End If

                ' Each CRLF in the page text becomes a closing quote and a new POS/TEXT pair
                ' one row lower at the same column. "A" CRLF "B" at row 2, column 0 becomes
                ' POS=02,00;TEXT="A";POS=03,00;TEXT="B" after the outline prefix.
                objPrint = strOutline & POS_COMMAND & "=" & intNewRow.ToString("00") & "," & Column.ToString("00") & ";" & TEXT_COMMAND & "=" & ControlChars.Quote & strDisplay & ControlChars.Quote

                Do While objPrint.IndexOf(vbCrLf) >= 0
                    objPrint = objPrint.Substring(0, objPrint.IndexOf(vbCrLf)) & ControlChars.Quote & ";" & POS_COMMAND & "=" & (intNewRow + intLine).ToString("00") & "," & Column.ToString("00") & ";" & _
                            TEXT_COMMAND & "=" & ControlChars.Quote & objPrint.Substring(objPrint.IndexOf(vbCrLf) + vbCrLf.Length)
                    intLine += 1
                Loop
            ElseIf Not IsNothing(mobjData.Row(intType)) AndAlso mobjData.Row(intType).Page = mobjPages.Page Then
                ' A single value is redrawn only if its row exists and is on the current page.
                ' Lines are counted from STARTROW: a 2-line row moves the next row down 2 and
                ' an empty row takes no line, so with STARTROW 2 and a 2-line first row, the
                ' next row lands at 4. With no matching row objPrint stays empty and nothing
                ' is sent.
                intLine = intStartRow
                For Each datRow In mobjData
                    If datRow.DataType = intType Then
                        ' Found the data print it
                        objPrint = POS_COMMAND & "=" & intLine.ToString("00") & "," & Column.ToString("00") & ";" & _
                                TEXT_COMMAND & "=" & ControlChars.Quote & datRow.DisplayableData(False) & ControlChars.Quote
                        Exit For
                    Else
                        ' Aint the one just update the number of lines so we can print the next one.
                        If datRow.DisplayableData(False).IndexOf(vbCrLf) >= 0 Then
                            intLine += datRow.DisplayableData(False).Split(vbCrLf).GetLength(0) - 1
                        ElseIf String.IsNullOrEmpty(datRow.DisplayableData(False)) Then
                            intLine -= 1
                        End If
                        intLine += 1
                    End If
                Next datRow
            End If
            If objPrint.Length > 0 Then
                Dim bytData() As Byte           ' Placeholder for all of the data to be sented
                Dim bytLength() As Byte         ' Placeholder for the length of the command
                Dim bytCommand() As Byte          ' Placeholder for the actual data
                bytData = System.Text.Encoding.Unicode.GetBytes(objPrint)
                ' UInt16.Parse on the byte count means text over 32767 characters overflows
                ' and throws; that lands in the Catch below, which reopens the port.
                bytLength = BitConverter.GetBytes(UInt16.Parse(bytData.Length))
                ReDim bytCommand(bytData.Length + 3)
                bytCommand(0) = STX                  ' Insert the start of the packet
                bytCommand(1) = bytLength(0)         ' Insert the length (ushort has two bytes)
                bytCommand(2) = bytLength(1)         ' " "
                bytCommand(bytCommand.Length - 1) = ETX       ' Insert the End of Text byte
                Array.Copy(bytData, 0, bytCommand, 3, bytData.Length)

                SendCommand(TITLER_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytCommand)
            End If
        Catch ex As Exception
            'K2 sometime gets the serial port stuck.  Flush it and restart the serial port.
            Try
                ' After any exception in Print, the port is flushed, closed and opened again.
                mobjPort.BaseStream.Flush()
            Catch

            End Try
            Try
                SyncLock Me
                    mobjPort.Close()
                    mobjPort.Open()
                End SyncLock
            Catch

            End Try
        Finally
            If bolLooping Then
                bolInUse = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' This function will print the string that was set using the Print function.  This function
    ''' will add the object to the printing thread.  When the thread is able to run, it will print
    ''' the string.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Dim lngLoop As Long = 0
        Dim NewThread As Collection
        Dim strTemp As String

        Try
            If Not HoldRefresh And Not mbolDisposing Then

                ' A Thread can be started only once, so each print gets a new one. A print
                ' still running is waited for; every 2000 passes of at least 1 ms it is
                ' aborted again, and the wait continues until it ends. Nothing happens while
                ' HoldRefresh is set or while disposing.
                If IsNothing(objPrintThread) Then objPrintThread = New Thread(AddressOf Print)

                Do While objPrintThread.IsAlive
                    Windows.Forms.Application.DoEvents()
                    Thread.Sleep(1)
                    lngLoop += 1
                    If lngLoop >= 2000 Then
                        objPrintThread.Abort()
                        lngLoop = 0
                    End If
                Loop
                If Not objPrintThread.IsAlive Then
                    objPrintThread = Nothing
                    objPrintThread = New Thread(AddressOf Print)

                    ' The keys "TYPE" and "STARTROW" must match the ones Print reads.
                    NewThread = New Collection
                    NewThread.Add(TypeOnly, "TYPE")
                    Dim intTempRow As Integer = Row
                    strTemp = mobjData.PageData(intTempRow, mobjPages.Page, mobjPages.SetCount)
                    NewThread.Add(intTempRow, "STARTROW")
                    objPrintThread.Start(NewThread)
                End If
                ' With Syncronize, the caller waits for the print thread to end and then for
                ' the port's output buffer to empty, pumping messages meanwhile.
                If Syncronize Then
                    While objPrintThread.IsAlive
                        System.Windows.Forms.Application.DoEvents()
                        Thread.Sleep(1)
                    End While
                    Do
                        System.Windows.Forms.Application.DoEvents()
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
    Public Overrides Property Mode() As IGOB.OverlayMode
        Get
            Return menuMode
        End Get
        Set(ByVal Value As IGOB.OverlayMode)
            ' Only stored; nothing is sent to the device.
            If menuMode <> Value Then
                menuMode = Value
            End If
        End Set
    End Property
    Public Overrides Property Units() As IGOB.UnitTypes
        Get
            Return MyBase.Units
        End Get
        Set(ByVal Value As IGOB.UnitTypes)
            ' Unchanged values are skipped except while menuState is Status, which lets
            ' OverlayTest resend them. MyBase.Units changes before any command goes out and
            ' replies are not checked, so the stored unit holds even if the device rejects it.
            If MyBase.Units = Value And menuState <> State.Status Then Exit Property
            If mbolDisposing Then Exit Property
            MyBase.Units = Value

            Dim bytLength() As Byte        ' Placeholder for the length of the command
            ' The inclination host gets UNITS=DEG in either unit system.
            Dim bytOption() = System.Text.Encoding.Unicode.GetBytes("UNITS=DEG")
            Dim bytData() As Byte                          ' Placeholder for all of the other commands and data
            bytLength = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))
            ReDim bytData(bytOption.Length + 3)
            bytData(0) = STX

            bytData(1) = bytLength(0)
            bytData(2) = bytLength(1)
            bytData(bytData.Length - 1) = ETX
            Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)
            SendCommand(MAIN_INCL_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData)
            ' English sends PSI and FT; every other value, Metric or not, sends BARS and M.
            ' The same distance packet goes to both the main and the lateral distance host.
            If Value = IGOB.UnitTypes.English Then
                mobjGrout.Units = IPressure.PressureUnits.PSI
                bytOption = System.Text.Encoding.Unicode.GetBytes(UNITS_COMMAND & "=PSI")

                bytLength = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))
                ReDim bytData(bytOption.Length + 3)
                bytData(0) = STX

                bytData(1) = bytLength(0)
                bytData(2) = bytLength(1)
                bytData(bytData.Length - 1) = ETX
                Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)
                SendCommand(MAIN_GROUT_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData)
                bytOption = System.Text.Encoding.Unicode.GetBytes(UNITS_COMMAND & "=FT")

                bytLength = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))
                ReDim bytData(bytOption.Length + 3)
                bytData(0) = STX

                bytData(1) = bytLength(0)
                bytData(2) = bytLength(1)
                bytData(bytData.Length - 1) = ETX
                Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)
                SendCommand(MAIN_DIST_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData)
                SendCommand(LAT_DIST_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData)
            Else
                mobjGrout.Units = IPressure.PressureUnits.Bars
                bytOption = System.Text.Encoding.Unicode.GetBytes(UNITS_COMMAND & "=BARS")

                bytLength = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))
                ReDim bytData(bytOption.Length + 3)
                bytData(0) = STX

                bytData(1) = bytLength(0)
                bytData(2) = bytLength(1)
                bytData(bytData.Length - 1) = ETX
                Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)
                SendCommand(MAIN_GROUT_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData)
                bytOption = System.Text.Encoding.Unicode.GetBytes(UNITS_COMMAND & "=M")

                bytLength = BitConverter.GetBytes(UInt16.Parse(bytOption.Length))
                ReDim bytData(bytOption.Length + 3)
                bytData(0) = STX

                bytData(1) = bytLength(0)
                bytData(2) = bytLength(1)
                bytData(bytData.Length - 1) = ETX
                Array.Copy(bytOption, 0, bytData, 3, bytOption.Length)
                SendCommand(MAIN_DIST_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData)
                SendCommand(LAT_DIST_HOST, &H1, mbytSerialNumber, REQUEST_PACKET, bytData)
            End If

            If mobjData.Row(IDataRow.ValueType.Location) IsNot Nothing Then mobjData.Row(IDataRow.ValueType.Location).RawData = ""
        End Set
    End Property
    ''' <summary>
    ''' Bitwise CRC with polynomial 0x1021 and a register starting at 0xFFFF. Each data byte is
    ''' shifted in most significant bit first, and no zero bytes are appended after the data.
    ''' Outgoing packets and reply checks both use it, so a replacement must return the same
    ''' value for every input. Empty input returns 0xFFFF (65535).
    ''' </summary>
    Public Function calculate_crc(ByVal data() As Byte) As UInt16
        '-----------------------------------------------------------------------------
        ' Code based for CRC-CCITT with starting value of 0xFF
        ' Use x16 + x12 + x5 + 1 polynomial seed (value of 1021)
        ' Per ANSI X25 and ISO 3309 and CCITT X.25
        '-----------------------------------------------------------------------------
        Dim bitidx As Byte          ' Loop variable
        Dim byteidx As Integer      ' Loop variable
        Dim constant() As Byte      ' 2 byte seed
        Dim work() As Byte          ' 3 byte working space

        ReDim constant(1)           ' Seed is a 16 bit value
        ' work(0) catches the bit pushed out of the register, work(1) and work(2) are the
        ' 16-bit register (high byte, low byte), and work(3) holds the data byte being shifted
        ' in.
        ReDim work(3)               ' Working space is 17 bits but round up to 24

        ' Seed the constant and working variables with correct values
        constant(0) = &H10
        constant(1) = &H21
        work(1) = &HFF
        work(2) = &HFF

        ' For the length of the data (passed by reference), check the bit in the data
        ' and if the bit is set, apply the constant to the 17 bits of the calculation
        For byteidx = 0 To (data.Length - 1)
            ' Pick the next data byte up in the lowest byte of the working space
            work(3) = data(byteidx)
            For bitidx = 0 To 7
                ' Shift the calculation left by one bit
                work(0) = work(0) << 1
                ' VB shifts on Byte drop bits pushed past bit 7, so the top bit of each
                ' lower-order byte is carried by hand into bit 0 of the byte at the next lower
                ' index.
                For i2 As Byte = 0 To 2
                    ' If the leftmost bit is set in the lower byte,
                    ' set the rightmost bit of the upper byte
                    If ((work(i2 + 1) And &H80) <> 0) Then work(i2) = work(i2) Or &H1
                    ' Shift the calculation left by one bit
                    work(i2 + 1) = work(i2 + 1) << 1
                Next
                ' If the leftmost bit of the upper byte is set, XOR with the CRC value
                If ((work(0) And &H1) <> 0) Then
                    ' Bit 0 of work(0) is the bit just shifted out of the register's top; when
                    ' it is set, 0x1021 is XORed into the register. Only bit 0 is tested, so
                    ' the older bits piling up in work(0) have no effect.
                    work(1) = work(1) Xor constant(0)
                    work(2) = work(2) Xor constant(1)
                End If
            Next
        Next
        ' Register high byte times 256 plus the low byte.
        Return (work(1) * 256 + work(2))
    End Function
End Class
