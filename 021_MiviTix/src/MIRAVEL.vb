Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' COM-visible overlay driver. It raises location, inclination and carrier-lost events through
''' ILocationChanged.
''' </summary>
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(ILocationChanged))> _
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.Guid("e8e56f40-9858-4719-8bdb-dd43fe0d4b78")> _
Public Class MIRAVEL
    Inherits GOB

#Region "Enums"

    ''' <summary>
    ''' These values are written straight into the frame by Chr(CommandType), so they must stay
    ''' equal to CMD_EXECUTE, CMD_READ and CMD_WRITE (0, 1, 2).
    ''' </summary>
    Private Enum CommandTypes
        [Execute] = 0
        Read
        Write
    End Enum

    ''' <summary>
    ''' These values line up with the codes ColorString sends: White 10 and Black 15, the same
    ''' as CW_FONT_WHITE and CW_FONT_BLACK.
    ''' </summary>
    Private Enum DataColor
        None = -1
        Transparent
        Yellow
        LightBlue
        Aqua
        Olive
        LightNavy
        DarkAqua
        Shadow
        Grey
        Navy
        White
        Orange
        Green
        Blue
        Vanilla
        Black
        Fuchsia
    End Enum

    Enum FieldDisplay
        LengthCounter1Window
        LengthCounter2Window
        DateWindow
        TimeWindow
        InclinometerWindow
        ViewingDirection
        AllOverlay
        SystemTextWindow
        EExLogoAuto
        EExLogoTemp
        PhotoCounter
        VideoCounter
        EExMessageConfirm
    End Enum

#End Region


#Region "Enums And Constants"

#Region "Constants"

    Public Event LocationChanged As LocationChangedDelegate
    Public Event CarrierLost As CarrierLostDelegate
    Public Event InclincationChanged As InclinationChangedDelegate

    ' Communication characters
    Private STX As Char = Chr(2)
    ''' <summary>
    ''' ETX holds a carriage return, so every frame SendCommand builds ends with CR.
    ''' </summary>
    Private ETX As Char = ControlChars.Cr
    Private ACK As Char = Chr(6)
    Private NACK As Char = Chr(15)

    ' Type of communication
    Private CMD_EXECUTE As Char = ControlChars.NullChar
    Private CMD_READ As Char = Chr(1)
    Private CMD_WRITE As Char = Chr(2)

    ' Execute Commands
    Private CE_TIME_ON As Char = Chr(32)
    Private CE_TIME_OFF As Char = Chr(33)
    Private CE_DATE_ON As Char = Chr(34)
    Private CE_DATE_OFF As Char = Chr(35)
    Private CE_TILT_ON As Char = Chr(42)
    Private CE_TILT_OFF As Char = Chr(43)
    Private CE_LENGTH1_ON As Char = Chr(38)
    Private CE_LENGTH1_OFF As Char = Chr(39)
    Private CE_LENGTH2_ON As Char = Chr(40)
    Private CE_LENGTH2_OFF As Char = Chr(41)
    Private CE_VIEWINGDIRECTION_ON As Char = Chr(60)
    Private CE_VIEWINGDIRECTION_OFF As Char = Chr(61)
    Private CE_PHOTOCOUNTER_ON As Char = Chr(50)
    Private CE_PHOTOCOUNTER_OFF As Char = Chr(51)
    Private CE_VIDEOCOUNTER_ON As Char = Chr(52)
    Private CE_VIDEOCOUNTER_OFF As Char = Chr(53)
    Private CE_SYSTEMTEXT_ON As Char = Chr(58)
    Private CE_SYSTEMTEXT_OFF As Char = Chr(59)
    Private CE_OVERLAY_ON As Char = Chr(80)
    Private CE_OVERLAY_OFF As Char = Chr(81)
    Private CE_SHADING_ON As Char = Chr(86)
    Private CE_SHADING_OFF As Char = Chr(87)
    Private CE_CLEAR_SCREEN As Char = Chr(91)
    Private CE_RESET_LENGTH1 As Char = Chr(112)
    Private CE_RESET_LENGTH2 As Char = Chr(113)
    Private CE_EEXAUTO_LOGO_ON As Char = Chr(122)
    Private CE_EEXAUTO_LOGO_OFF As Char = Chr(123)
    Private CE_EEXTEMP_LOGO_ON As Char = Chr(125)
    Private CE_EEXTEMP_LOGO_OFF As Char = Chr(126)
    Private CE_EEX_CONFIRM_MESSAGE As Char = Chr(127)
    Private CE_REVERSE_LENGTH_ON As Char = Chr(142)
    Private CE_REVERSE_LENGTH_OFF As Char = Chr(143)

    ' Write Commands
    Private CW_SET_LC1 As Char = Chr(35)
    Private CW_SET_LC1_UNIT As Char = Chr(37)
    Private CW_SET_LC2_UNIT As Char = Chr(38)
    Private CW_SET_LC2 As Char = Chr(39)
    Private CW_UNIT_FEET As Char = Chr(3)
    Private CW_UNIT_METERS As Char = Chr(4)
    Private CW_SET_FONT_COLOR As Char = Chr(63)
    Private CW_FONT_WHITE As Char = Chr(10)
    Private CW_FONT_BLACK As Char = Chr(15)
    Private CW_SET_TEXT_FIELD As Char = Chr(160)
    Private CW_WRITE_TEXT As Char = Chr(161)
    Private CW_SET_CLOCK_POS As Char = Chr(96)
    Private CW_SET_DATE_POS As Char = Chr(97)
    Private CW_SET_TILT_POS As Char = Chr(98)
    Private CW_SET_LC1_POS As Char = Chr(102)
    Private CW_SET_LC2_POS As Char = Chr(103)
    Private CW_SET_VIEWINGDIRECTION_POS As Char = Chr(134)

    ' Read commands
    Private CR_GET_LINES As Char = Chr(33)
    Private CR_FONT_COLOR As Char = Chr(34)
    Private CR_LC1_COUNT As Char = Chr(43)
    Private CR_LC2_COUNT As Char = Chr(44)
    Private CR_TILT As Char = Chr(45)
    Private CR_SOFTWARE_REVISION As Char = Chr(50)
    Private CR_STATUS As Char = Chr(51)

#End Region

#End Region

    ''' <summary>
    ''' Starts far outside the ±9999.9 display range, so the first value read from the device
    ''' always differs and raises LocationChanged.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private msngLocation As Single = -999999
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private mintWhite As Integer = 93
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private mintBlack As Integer = 132
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private mbolReverse As Boolean = False
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private menuMode As IGOB.OverlayMode = IGOB.OverlayMode.Font

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private bolReverse As Boolean = False

    ''' <summary>
    ''' True whenever no Print body is running. Refresh reads it to decide whether aborting at
    ''' once is allowed.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private mbolOKToKillThread As Boolean = True

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private mobjSync As New Object
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private objPrintThread As Thread = Nothing

#Region " Private Functions "


    ''' <summary>Enable or turn off a screen field</summary>
    ''' <param name="Field">Screen field object</param>
    ''' <param name="bolEnable">Turn on=true; Turn off=false</param>
    ''' <returns>Command successful</returns>
    Private Function EnableDisplay(ByVal Field As FieldDisplay, ByVal bolEnable As Boolean) As Boolean

        ' Create a variable to contain the return value
        Dim strReturnValue As String

        ' Evaluate the field which is to be turned on/off
        Select Case Field
            ' The confirm message ignores bolEnable and is sent as a single execute command.
            Case FieldDisplay.EExMessageConfirm
                ' Send the EEx message confirm command
                Return SendCommand(CommandTypes.Execute, CE_EEX_CONFIRM_MESSAGE, "", False, strReturnValue)
            Case FieldDisplay.PhotoCounter
                If bolEnable Then
                    ' Turn on the photo counter
                    Return SendCommand(CommandTypes.Execute, CE_PHOTOCOUNTER_ON, "", False, strReturnValue)
                Else
                    ' Turn off the photo counter
                    Return SendCommand(CommandTypes.Execute, CE_PHOTOCOUNTER_OFF, "", False, strReturnValue)
                End If
            Case FieldDisplay.VideoCounter
                If bolEnable Then
                    ' Turn on the video counter
                    Return SendCommand(CommandTypes.Execute, CE_VIDEOCOUNTER_ON, "", False, strReturnValue)
                Else
                    ' Turn off the video counter
                    Return SendCommand(CommandTypes.Execute, CE_VIDEOCOUNTER_OFF, "", False, strReturnValue)
                End If
            Case FieldDisplay.EExLogoAuto
                If bolEnable Then
                    ' Turn on the Auto Eex logo
                    Return SendCommand(CommandTypes.Execute, CE_EEXAUTO_LOGO_ON, "", False, strReturnValue)
                Else
                    ' Turn off the Auto Eex logo
                    Return SendCommand(CommandTypes.Execute, CE_EEXAUTO_LOGO_OFF, "", False, strReturnValue)
                End If
            Case FieldDisplay.EExLogoTemp
                If bolEnable Then
                    ' Turn on the temporary Eex logo
                    Return SendCommand(CommandTypes.Execute, CE_EEXTEMP_LOGO_ON, "", False, strReturnValue)
                Else
                    ' Turn off the temporary Eex logo
                    Return SendCommand(CommandTypes.Execute, CE_EEXTEMP_LOGO_OFF, "", False, strReturnValue)
                End If
            Case FieldDisplay.AllOverlay
                If bolEnable Then
                    ' Turn on the Overlay

                    Return SendCommand(CommandTypes.Execute, CE_OVERLAY_ON, "", False, strReturnValue)
                Else
                    ' Turn off the Overlay
                    Return SendCommand(CommandTypes.Execute, CE_OVERLAY_OFF, "", False, strReturnValue)
                End If
            Case FieldDisplay.TimeWindow
                If bolEnable Then
                    ' Turn on the timer
                    Return SendCommand(CommandTypes.Execute, CE_TIME_ON, "", False, strReturnValue)
                Else
                    ' Turn off the timer
                    Return SendCommand(CommandTypes.Execute, CE_TIME_OFF, "", False, strReturnValue)
                End If
            Case FieldDisplay.DateWindow
                If bolEnable Then
                    ' Turn on the date
                    Return SendCommand(CommandTypes.Execute, CE_DATE_ON, "", False, strReturnValue)
                Else
                    ' Turn off the date
                    Return SendCommand(CommandTypes.Execute, CE_DATE_OFF, "", False, strReturnValue)
                End If
            Case FieldDisplay.InclinometerWindow
                If bolEnable Then
                    ' Turn on the inclinometer
                    Return SendCommand(CommandTypes.Execute, CE_TILT_ON, "", False, strReturnValue)
                Else
                    ' Turn off the inclinometer
                    Return SendCommand(CommandTypes.Execute, CE_TILT_OFF, "", False, strReturnValue)
                End If
            Case FieldDisplay.LengthCounter1Window
                If bolEnable Then
                    ' Turn on the No.1 chain length
                    Return SendCommand(CommandTypes.Execute, CE_LENGTH1_ON, "", False, strReturnValue)
                Else
                    ' Turn off the No.1 chain length
                    Return SendCommand(CommandTypes.Execute, CE_LENGTH1_OFF, "", False, strReturnValue)
                End If
            Case FieldDisplay.LengthCounter2Window
                If bolEnable Then
                    ' Turn on the No.2 chain length
                    Return SendCommand(CommandTypes.Execute, CE_LENGTH2_ON, "", False, strReturnValue)
                Else
                    ' Turn off the No.2 chain length
                    Return SendCommand(CommandTypes.Execute, CE_LENGTH2_OFF, "", False, strReturnValue)
                End If
            Case FieldDisplay.ViewingDirection
                If bolEnable Then
                    ' Turn on the Viewing direction marker
                    Return SendCommand(CommandTypes.Execute, CE_VIEWINGDIRECTION_ON, "", False, strReturnValue)
                Else
                    ' Turn off the Viewing direction marker
                    Return SendCommand(CommandTypes.Execute, CE_VIEWINGDIRECTION_OFF, "", False, strReturnValue)
                End If

            Case FieldDisplay.SystemTextWindow
                If bolEnable Then
                    ' Turn on the System Text
                    Return SendCommand(CommandTypes.Execute, CE_SYSTEMTEXT_ON, "", False, strReturnValue)
                Else
                    ' Turn off the System Text
                    Return SendCommand(CommandTypes.Execute, CE_SYSTEMTEXT_OFF, "", False, strReturnValue)
                End If
            ' Reached only for values outside FieldDisplay.
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>Send a command to the MIRAVEL</summary>
    ''' <param name="CommandType">Execute, Read, or Write command</param>
    ''' <param name="CommandCode">Command specific code or length of data</param>
    ''' <param name="CommandText">Data to send</param>
    ''' <param name="IsSendText">Flat to send the length of text data and the text at the end of the string.  It knows what the first two bytes are.</param>
    ''' <param name="ReturnValue">Data if command was a read command</param>
    ''' <returns>Command was successful or not</returns>
    Private Function SendCommand(ByVal CommandType As CommandTypes, ByVal CommandCode As String, Optional ByVal CommandText As String = "", Optional ByVal IsSendText As Boolean = False, Optional ByRef ReturnValue As String = "") As Boolean
        Dim bytLength() As Byte
        Dim intTemp As Integer
        Dim strSend As String
        Dim strTemp As String
        Dim c As Char
        Dim bolOK As Boolean

        ' Size of the array
        Array.Resize(bytLength, 0)

        intTemp = 0
        strSend = ""
        strTemp = ""
        bolOK = False

        Dim dateStart As Date = Now

        Try

            ' Initialize ReturnValue
            ReturnValue = ""

            ' Make sure we have a port;  is it open;  or we are disposing
            If Not IsNothing(mobjPort) AndAlso mobjPort.IsOpen And Not mbolDisposing Then
                ' Make sure there is data
                If CommandCode.Length > 0 Then
                    ' Lock the port
                    SyncLock Me

                        ' The 2-second retry window starts only after the lock is held, so
                        ' time spent waiting behind another sender is not counted against it.
                        dateStart = Now

                        Do Until bolOK

                            ' Anything already waiting on the port is thrown away before each
                            ' attempt, so only bytes that arrive after this write are read as
                            ' the reply. The drain stops after 1000 passes even if data keeps
                            ' arriving.
                            intTemp = 0

                            ' Clear the read buffer
                            Do Until mobjPort.BytesToRead <= 0

                                mobjPort.BaseStream.Flush()
                                Dim strDiscard As String = mobjPort.ReadExisting

                                intTemp += 1
                                If (intTemp > 1000) Then Exit Do
                            Loop

                            ' Frame layout: STX, a two-byte little-endian length, the command
                            ' type as one character, the command code, any data, then ETX. For
                            ' plain data the length is the character count. "AB" gives length
                            ' bytes 2,0 and the frame STX 2 0 Type Code A B CR.
                            If IsSendText = True Then
                                ' Get the size of the data that is sent to the MIRAVEL
                                bytLength = System.BitConverter.GetBytes(CommandText.Length * 2)
                            Else
                                ' Get the size of the data that is sent to the MIRAVEL
                                If CommandText.Length > 0 Then
                                    bytLength = System.BitConverter.GetBytes(System.Int16.Parse(CommandText.Length))
                                Else : bytLength = System.BitConverter.GetBytes(System.Int16.Parse(0))
                                End If
                            End If

                            ' Format the command that is to be sent to the MIRAVEL
                            strSend = CStr(STX) & Chr(bytLength(0)) & Chr(bytLength(1)) & Chr(CommandType) & CommandCode

                            If CommandText.Length > 0 Then
                                ' In text mode each character is followed by Chr(0), so the
                                ' length field is twice the character count. "HI" is sent as H
                                ' 0 I 0 with length bytes 4,0.
                                If IsSendText = True Then
                                    ' Add the command to the send buffer
                                    For Each c In CommandText
                                        strSend = strSend & CStr(c) & Chr(0)
                                    Next c

                                Else
                                    ' Add the command to the send buffer
                                    strSend = strSend & CommandText
                                End If

                            End If

                            strSend = strSend & CStr(ETX)

                            Try
                                ' Send the command to the MIRAVEL
                                mobjPort.Write(strSend)
                            Catch timeoutEx As System.TimeoutException
                                'if the code falls into here, then the most likely reason for the time-out was that the serial port
                                'had a problem with transmitting.

                                'flush the serial port toss out the garbage data from the buffer
                                mobjPort.BaseStream.Flush()
                                mobjPort.DiscardOutBuffer()

                                'empty out the read buffer,
                                'then try to send those things one last time 
                                intTemp = 0
                                ' On a write timeout both buffers are discarded and the frame
                                ' is written once more. A second TimeoutException is not
                                ' caught here and falls to the outer handler, which returns
                                ' False.
                                Do Until mobjPort.BytesToRead <= 0
                                    Dim str As String = mobjPort.ReadExisting
                                    mobjPort.DiscardInBuffer()
                                    mobjPort.DiscardOutBuffer()


                                    intTemp += 1
                                    If (intTemp >= 1000) Then Exit Do
                                Loop

                                mobjPort.Write(strSend)
                            Catch abortEx As System.Threading.ThreadAbortException
                                'We were attempting a timeout on the serial port write process, something in that process killed the thread
                                'safely exit out of here

                                Return False
                            End Try


                            ' Give the MIRAVEL some time before the receiving device responds
                            Thread.Sleep(50)

                            ' Initialize the data buffer
                            strTemp = ""

                            ' At most one byte is read per 10 ms pass. Reading stops once
                            ' nothing is pending, or after 11 passes, so a single attempt
                            ' never collects more than 11 bytes.
                            intTemp = 0
                            Do
                                If mobjPort.BytesToRead > 0 Then

                                    ' Add all available to the buffer
                                    strTemp = strTemp & CStr(Chr(mobjPort.ReadByte))

                                End If


                                Application.DoEvents()
                                Thread.Sleep(10)
                                intTemp += 1
                            Loop Until intTemp > 10 OrElse mobjPort.BytesToRead <= 0


                            ' Is the return value a NACK
                            If strTemp.IndexOf(NACK) = 0 And CommandType <> CommandTypes.Read Then
                                ' Yes, then requeue the command
                                bolOK = False

                                ' Is the return value a ACK
                            ElseIf strTemp.IndexOf(ACK) = 0 And CommandType <> CommandTypes.Read Then
                                ' Yes, then the command was successful
                                bolOK = True

                            ElseIf strTemp.Length <= 0 Then
                                bolOK = False

                            Else

                                ' Set the return value to the return buffer
                                ReturnValue = strTemp

                                ' Yes, then the command was successful
                                bolOK = True

                            End If

                            ' A reply starting with NACK is retried. A reply starting with ACK
                            ' counts as success. For Read commands ACK/NACK are not checked:
                            ' any non-empty reply becomes ReturnValue. An empty reply is
                            ' retried. Retries end when the port is gone or closed, when
                            ' disposing starts, or when more than 2 seconds have passed.
                            If Not bolOK Then
                                If mobjPort Is Nothing Then Exit Do

                                If mobjPort.IsOpen = False Or mbolDisposing = True Then Exit Do

                                If Math.Abs(Now.Subtract(dateStart).TotalSeconds) > 2 Then Exit Do
                            End If

                        Loop
                    End SyncLock

                    ' A missing or closed port, disposing, or an empty CommandCode skips this
                    ' Return, and the function ends with the default False.
                    Return bolOK
                End If
            End If
        Catch ex As System.Threading.ThreadAbortException
            ' Any failure, including a thrown write retry, leaves ReturnValue empty and
            ' reports False.
            ReturnValue = ""
            Return False
        Catch ex As Exception
            ReturnValue = ""
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Maps the font colour to the device colour code (0 to 16). 100 is added when the outline
    ''' is not Transparent, and Print reads that as "shading on". White with a Black outline
    ''' gives 110. Any exception falls back to plain 10.
    ''' </summary>
    Private Function ColorString() As Integer
        Dim intColor As Integer = 0
        Dim FontColor As IDataRow.DataColor = CType(DataColor.White, IDataRow.DataColor)
        Dim OutlineColor As IDataRow.DataColor = IDataRow.DataColor.Black

        Try
            ColorGet(FontColor, OutlineColor)

            Select Case FontColor

                Case IDataRow.DataColor.Aqua
                    intColor = 3

                Case IDataRow.DataColor.Black
                    intColor = 15

                Case IDataRow.DataColor.Blue
                    intColor = 13

                Case IDataRow.DataColor.Fuchsia
                    intColor = 16

                Case IDataRow.DataColor.Green
                    intColor = 12

                Case IDataRow.DataColor.Red
                    intColor = 11

                Case IDataRow.DataColor.Shadow
                    intColor = 7

                Case IDataRow.DataColor.Transparent
                    intColor = 0

                Case IDataRow.DataColor.White
                    intColor = 10

                Case IDataRow.DataColor.Yellow
                    intColor = 1

                Case Else
                    intColor = 10

            End Select

            If OutlineColor <> IDataRow.DataColor.Transparent Then
                intColor += 100
            End If

            Return intColor

        Catch ex As Exception
            Return 10
        End Try

    End Function

#End Region


    ''' <summary>
    ''' Suppressed once disposing starts.
    ''' </summary>
    Private Sub InclinationChange() Handles mobjInclination.InclinationChanged
        ' Make sure we can do work
        If mbolDisposing Then Return

        RaiseEvent InclincationChanged()
    End Sub

    ''' <summary>
    ''' A value request runs the full query, reading both the counter and the tilt.
    ''' </summary>
    Private Sub ValueRequest() Handles mobjInclination.ValueRequest
        LocationQuery()
    End Sub

    ''' <summary>
    ''' Location and Inclination rows are removed from mobjData whenever raw data changes.
    ''' Errors are ignored.
    ''' </summary>
    Private Sub RawDataChanged(ByVal Index As Integer) Handles mobjData.RawDataChanged
        Try
            If (Not mobjData Is Nothing) AndAlso (Not mobjData(Index) Is Nothing) AndAlso (mobjData(Index).DataType = IDataRow.ValueType.Location Or mobjData(Index).DataType = IDataRow.ValueType.Inclination) Then
                mobjData.Remove(Index)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' CTS changes are ignored. A CD change raises CarrierLost only while the port is open, CD
    ''' is low, and the object is not disposing. The 10 ms sleep comes before CDHolding is read.
    ''' </summary>
    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        Try
            If Not (e.EventType = IO.Ports.SerialPinChange.CtsChanged) Then
                Thread.Sleep(10)
                ' Determine if the carrier detect line has changed and not already holding
                If (e.EventType = IO.Ports.SerialPinChange.CDChanged) Then

                    ' Make sure we are open and not carrier detect holding
                    If mobjPort.IsOpen AndAlso Not (mobjPort.CDHolding) Then
                        If Not mbolDisposing Then
                            ' Raise the carrier lost event
                            RaiseEvent CarrierLost()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region " Public Functions "

    Private Sub DataRequest( _
        ByRef strData As String, _
        ByVal Type As IDataRow.ValueType) Handles mobjData.DataRequest

        Select Case Type
            Case IDataRow.ValueType.Location
                ' Reading Location here queries the device. 12.3 becomes "0012.3 " with a
                ' trailing space.
                strData = Location.ToString("0000.0 ")
            ' RealTimeClock leaves strData as the caller passed it.
            Case IDataRow.ValueType.RealTimeClock
            Case Else
                strData = ""
        End Select

    End Sub


    ''' <summary>
    ''' X and Y are sent as little-endian Int16s. X=100, Y=20 gives bytes 64 00 14 00. Fields
    ''' without a position command are silently ignored.
    ''' </summary>
    Public Sub StatusLineMove(ByVal Display As FieldDisplay, ByVal X As Short, ByVal Y As Short)
        ' Declare a variable so we can send a field source with the command
        Dim bytData() As Byte
        Dim bytTemp() As Byte

        Try
            ' Initialize the arrays
            Array.Resize(bytData, 0)
            Array.Resize(bytTemp, 0)

            ' Build the X and Y coords
            bytData = System.BitConverter.GetBytes(System.Int16.Parse(X))
            bytTemp = System.BitConverter.GetBytes(System.Int16.Parse(Y))

            ' Evaluate what is moving
            Select Case Display
                Case FieldDisplay.DateWindow
                    SendCommand(CommandTypes.Write, CW_SET_DATE_POS, Chr(bytData(0)) & Chr(bytData(1)) & Chr(bytTemp(0)) & Chr(bytTemp(1)), False)

                Case FieldDisplay.InclinometerWindow
                    SendCommand(CommandTypes.Write, CW_SET_TILT_POS, Chr(bytData(0)) & Chr(bytData(1)) & Chr(bytTemp(0)) & Chr(bytTemp(1)))

                Case FieldDisplay.LengthCounter1Window
                    SendCommand(CommandTypes.Write, CW_SET_LC1_POS, Chr(bytData(0)) & Chr(bytData(1)) & Chr(bytTemp(0)) & Chr(bytTemp(1)))

                Case FieldDisplay.LengthCounter2Window
                    SendCommand(CommandTypes.Write, CW_SET_LC2_POS, Chr(bytData(0)) & Chr(bytData(1)) & Chr(bytTemp(0)) & Chr(bytTemp(1)))

                Case FieldDisplay.TimeWindow
                    SendCommand(CommandTypes.Write, CW_SET_CLOCK_POS, Chr(bytData(0)) & Chr(bytData(1)) & Chr(bytTemp(0)) & Chr(bytTemp(1)))

                Case FieldDisplay.ViewingDirection
                    SendCommand(CommandTypes.Write, CW_SET_VIEWINGDIRECTION_POS, Chr(bytData(0)) & Chr(bytData(1)) & Chr(bytTemp(0)) & Chr(bytTemp(1)))
            End Select

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Sends "Z" as an execute code with no data. The result is ignored.
    ''' </summary>
    Public Sub ResetOverlay()
        Try
            SendCommand(CommandTypes.Execute, "Z")
        Catch ex As Exception
        End Try
    End Sub

    Public Sub StatusLineEnable(ByVal Display As FieldDisplay, ByVal Enable As Boolean)
        EnableDisplay(Display, Enable)
    End Sub

    Public Overrides Sub ReleaseObject()
        ' Release our object
        Dispose()

        ' Let the base release
        MyBase.ReleaseObject()
    End Sub

    ''' <summary>
    ''' A missing port throws and is reported as None.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As IGOB.OverlayTypes
        Get
            Try
                If mobjPort.IsOpen Then
                    Return IGOB.OverlayTypes.MIRAVEL
                Else
                    Return MyBase.Type
                End If
            Catch ex As Exception
                Return IGOB.OverlayTypes.None
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Works only when the port is already open. It closes the port, sets 19200 baud, 8 data
    ''' bits, odd parity and 1 stop bit, then reopens it. If the port was closed, bolOK stays
    ''' False and no error text is set.
    ''' </summary>
    Friend Sub MIRAVEL_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As ILocationChanged.ErrorType, ByRef ErrorText As String) Handles MyBase.OverlayTest
        Dim bolSuccess As Boolean
        Dim objFont As Font
        Dim strBuffer As String
        Try
            bolOK = False

            ' Make sure we are closed
            If mobjPort.IsOpen Then
                ' Close the port
                mobjPort.Close()
                ' Give it some time to close
                Application.DoEvents()
                ' Thread.Sleep(200) gives the port time to close before it is reconfigured.
                Thread.Sleep(200)

                ' Set the port properties
                mobjPort.BaudRate = 19200
                mobjPort.DataBits = 8
                mobjPort.DiscardNull = False
                mobjPort.DtrEnable = True
                mobjPort.Handshake = System.IO.Ports.Handshake.None
                mobjPort.Parity = System.IO.Ports.Parity.Odd
                mobjPort.ReadBufferSize = 1024
                mobjPort.ReadTimeout = 1000
                mobjPort.WriteTimeout = 500
                mobjPort.ReceivedBytesThreshold = 3
                mobjPort.RtsEnable = True
                mobjPort.StopBits = System.IO.Ports.StopBits.One
                mobjPort.Encoding = System.Text.Encoding.Default

                ' Open the port
                mobjPort.Open()
                ' Give it some time to open
                Application.DoEvents()

                ' Make sure the port is open
                If mobjPort.IsOpen Then

                    ' Make sure the key exists
                    If (GenFuncs.GetRegValue("BufferTime", 100) = "100") Then GenFuncs.SetRegValue("BufferTime", "100")

                    ' Wait for the overlay to be ready..  some are slower than others.
                    System.Threading.Thread.Sleep(CInt(GenFuncs.GetRegValue("BufferTime", 100)))

                    ' Clear the read buffer
                    mobjPort.BaseStream.Flush()

                    ' Read the version
                    bolSuccess = SendCommand(CommandTypes.Read, CR_SOFTWARE_REVISION, "", False, mstrVersion)

                    ' Decode the version
                    If bolSuccess Then
                        ' Each of the four characters after the 4-byte header is printed as
                        ' its character code in two digits. Codes 3,2,31,3 give "02.31.2003
                        ' Version: 03".
                        If mstrVersion.Length > 8 Then
                            ' Expected return is "0035V231" which is version 2.31 production date 2003
                            ' The BAK starts at 1 for the first digit: raw data is made to display 0 indexed
                            mstrVersion = mstrVersion.Substring(4, 4)
                            strBuffer = ""
                            ' Add 2 digits
                            strBuffer = CStr(Asc(mstrVersion.Substring(1, 1))).PadLeft(2, "0"c)
                            ' Add 2 digits
                            strBuffer &= "." & CStr(Asc(mstrVersion.Substring(2, 1))).PadLeft(2, "0"c)
                            ' Adds only 1 digit for some reason
                            strBuffer &= ".20" & CStr(Asc(mstrVersion.Substring(3, 1))).PadLeft(2, "0"c)
                            ' Add Vx (3 = V)
                            strBuffer &= " Version: " & CStr(Asc(mstrVersion.Substring(0, 1))).PadLeft(2, "0"c)
                            ' Save the string version
                            mstrVersion = strBuffer

                            ' Create a new font
                            objFont = New Font
                            objFont.SetActive = True
                            objFont.SetIndex = 0
                            objFont.SetIsFont = True
                            objFont.SetIsGraphic = False

                            ' Add the font
                            mobjFonts.Add(objFont)

                            ' Set the font attributes
                            objFont.SetColumns = 53
                            ' Print uses these 16 rows to place Middle and Bottom titles.
                            objFont.SetRows = 16

                            ' Release the font object
                            objFont = Nothing

                            ' Clear the input and output buffers
                            mobjPort.DiscardInBuffer()
                            mobjPort.DiscardOutBuffer()

                            bolSuccess = False

                            ' Disable the new-fangled 5 row font
                            bolSuccess = EnableDisplay(FieldDisplay.SystemTextWindow, False)

                            ' Clear the screen
                            bolSuccess = SendCommand(CommandTypes.Execute, CE_CLEAR_SCREEN)

                            ' Set the units
                            bolSuccess = SendCommand(CommandTypes.Write, CW_SET_LC1_UNIT, CW_UNIT_FEET)
                            bolSuccess = SendCommand(CommandTypes.Write, CW_SET_LC2_UNIT, CW_UNIT_FEET)

                            ' Enable all overlay
                            bolSuccess = EnableDisplay(FieldDisplay.AllOverlay, True)

                            ' Set the Range for the inclination
                            mobjInclination.MinValue = -180
                            mobjInclination.MaxValue = +180

                            ' enable inclination and Lateral distance
                            mobjInclination.SetEnabled = True
                            mobjLateral.SetEnabled = True

                            ' Clear the output again;  it would be built up with the constant requests for data by the MIRAVEL
                            mobjPort.BaseStream.Flush()

                            ' Success is reported only after the version read succeeded. The
                            ' results of the setup commands above are not checked.
                            bolOK = True

                        Else : ErrorType = ILocationChanged.ErrorType.Status : ErrorText = "Status string format incorrect."
                        End If
                    Else : ErrorType = ILocationChanged.ErrorType.Status : ErrorText = "Sending status to MIRAVEL failed."
                    End If
                Else : ErrorType = ILocationChanged.ErrorType.CommPortError : ErrorText = mobjPort.PortName & " is not open."
                End If
            End If

        Catch ex As Exception
            ErrorType = ILocationChanged.ErrorType.Other : ErrorText = ex.Message : bolOK = False
        End Try
    End Sub

    ''' <summary>
    ''' Reads the active length counter and, if enabled, the tilt, and pushes them through
    ''' SetLocation and mobjInclination. Every read of Location and every inclination
    ''' ValueRequest goes through here.
    ''' </summary>
    Private Sub LocationQuery()
        Dim bolOK As Boolean
        Dim strBufferNo As String
        Dim bytBuffer() As Byte
        Dim sngTemp As Single
        Dim sngDegrees As Single

        Try
            ' Make sure we have a port
            If Not mobjPort Is Nothing Then
                strBufferNo = ""

                bolOK = False

                SyncLock mobjSync

                    ' Is the screen field enabled?  If so, try to read the position
                    If mobjLateral.Value Then
                        ' Lateral mode reads counter 2 as a 2-byte value. Otherwise counter 1
                        ' is read as a 4-byte value.
                        bolOK = SendCommand(CommandTypes.Read, CR_LC2_COUNT, "", False, strBufferNo)
                    Else
                        bolOK = SendCommand(CommandTypes.Read, CR_LC1_COUNT, "", False, strBufferNo)
                    End If

                    ' Make sure there is enough data in the buffer
                    If strBufferNo.Length > 4 Then
                        ' Remove the header or cast it off
                        strBufferNo = strBufferNo.Substring(4, strBufferNo.Length - 4 - 1)

                        ' The first 4 reply bytes and the last byte are dropped. The count is
                        ' little-endian in tenths: bytes 0x39,0x30 give 12345, which is
                        ' 1234.5.
                        ReDim bytBuffer(strBufferNo.Length)

                        ' Are the results complete?
                        If (strBufferNo.Length >= 4 And Not mobjLateral.Value) _
                            Or (strBufferNo.Length >= 2 And mobjLateral.Value) Then

                            ' Initialize sngTemp
                            sngTemp = 0

                            ' Move the buffer to a byte array
                            bytBuffer(0) = Asc(strBufferNo.Substring(0, 1))
                            bytBuffer(1) = Asc(strBufferNo.Substring(1, 1))
                            ' Is this Lateral distance data
                            If Not mobjLateral.Value Then
                                bytBuffer(2) = Asc(strBufferNo.Substring(2, 1))
                                bytBuffer(3) = Asc(strBufferNo.Substring(3, 1))
                                ' Get the length and make a legible number
                                sngTemp = Single.Parse(System.BitConverter.ToInt32(bytBuffer, 0)) / 10
                            Else
                                ' Get the length and make a legible number
                                sngTemp = Single.Parse(System.BitConverter.ToInt16(bytBuffer, 0)) / 10
                            End If

                            ' Set the location in meters
                            SetLocation = sngTemp
                        End If
                    End If

                    If Not mobjInclination Is Nothing Then
                        If mobjInclination.Enabled Then

                            ' CR_TILT
                            strBufferNo = ""
                            bolOK = SendCommand(CommandTypes.Read, CR_TILT, "", False, strBufferNo)
                            ' The tilt is used only from a reply of exactly 7 bytes. Degrees
                            ' are the sum of the codes of bytes 4 and 5, divided by 100, so 50
                            ' and 25 give 0.75.
                            If bolOK AndAlso strBufferNo.Length = 7 Then

                                sngDegrees = Asc(strBufferNo.Substring(4, 1))
                                sngDegrees += Asc(strBufferNo.Substring(5, 1))
                                sngDegrees /= 100


                                ' Set the inclination value
                                mobjInclination.SetValue = sngDegrees


                            End If


                        End If
                    End If

                    ' Is the grout print enabled
                    If Not IsNothing(mobjGrout) Then
                        ' With grout printing enabled, mobjSync is held 100 ms longer, which
                        ' delays the next Print or query.
                        If mobjGrout.Enabled Then Thread.Sleep(100)
                    End If

                End SyncLock

            End If
        Catch ex As ThreadAbortException
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Clear runs before mbolDisposing is set, because Clear does nothing once disposing has
    ''' begun.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim intTempTimer As Long = 0
        Try
            Clear()

            mbolDisposing = True

            If Not IsNothing(objPrintThread) Then
                ' Lock out the thread so we dont conflict with whats being used.
                Do While objPrintThread.IsAlive
                    Thread.Sleep(1)
                    Application.DoEvents()
                    intTempTimer += 1
                    ' After about 10000 passes the print thread is aborted, and Abort is
                    ' repeated on every pass until it stops.
                    If intTempTimer >= 10000 Then
                        objPrintThread.Abort()
                    End If
                Loop
            End If

        Catch ex As Exception

        Finally
            ' Let the thread release
            objPrintThread = Nothing
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Public Overrides Sub Clear()
        Try
            ' Skipped during HoldRefresh, so the title print in Print is not cleared while it
            ' is being built.
            If Not (HoldRefresh Or mbolDisposing) Then
                SendCommand(CommandTypes.Execute, CE_CLEAR_SCREEN)
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Protected Functions "

    ' Define the properties
#Region " Properties "


    ' Get the negative location value
    Friend ReadOnly Property NegativeLocation() As Boolean
        Get
            ' Always True for this overlay.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Reading Location triggers a serial query every time.
    ''' </summary>
    Public Overrides Property Location() As Single
        Get
            LocationQuery()
            Return msngLocation
        End Get
        Set(ByVal Value As Single)

            Dim bytLocation() As Byte, strData As String

            Try
                If Not mbolDisposing Then
                    ' Save the location value
                    msngLocation = Value

                    ' Is compensation enabled
                    If Not IsNothing(mobjCompensation) Then
                        If mobjCompensation.Enabled Then
                            ' This divides by the compensation factor, the inverse of the
                            ' multiply in SetLocation, so the device stores the uncompensated
                            ' length.
                            Value /= mobjCompensation.Value
                        End If
                    End If

                    ' Set the length value
                    If mobjLateral.Value Then
                        bytLocation = System.BitConverter.GetBytes(System.Int16.Parse(System.Math.Round(Value * 10, 0)))
                    Else
                        bytLocation = System.BitConverter.GetBytes(CInt(System.Math.Round(Value * 10, 0)))
                    End If

                    ' Send the value
                    If mobjLateral.Value Then
                        ' The device gets tenths as an Int16 plus two zero bytes. Math.Round
                        ' rounds halves to even: 100.25 becomes 1002 (EA 03). Beyond ±3276.7
                        ' Int16.Parse throws, and then msngLocation is already updated but
                        ' nothing is sent and no event is raised.
                        SendCommand(CommandTypes.Write, CW_SET_LC2, Chr(bytLocation(0)) & Chr(bytLocation(1)) & ControlChars.NullChar & ControlChars.NullChar, False, strData)
                    Else
                        SendCommand(CommandTypes.Write, CW_SET_LC1, Chr(bytLocation(0)) & Chr(bytLocation(1)) & Chr(bytLocation(2)) & Chr(bytLocation(3)), False, strData)
                    End If

                    ' Raise the location changed event
                    RaiseEvent LocationChanged()

                End If
            Catch ex As Exception
            End Try
        End Set
    End Property


    Public Overrides Property Style() As IGOB.OverlayStyle
        Get
            Return MyBase.Style
        End Get
        Set(ByVal Value As IGOB.OverlayStyle)

            Dim bolTitle As Boolean = False
            Dim bolLabel As Boolean = False
            Dim objDataRow As IDataRow = Nothing

            Try
                If Not menuStyle = Value Then

                    ' Mask of the title
                    bolTitle = ((menuStyle And IGOB.OverlayStyle.Labels) = IGOB.OverlayStyle.Labels)

                    ' Save the new style
                    menuStyle = Value

                    If (menuStyle And IGOB.OverlayStyle.Labels) = IGOB.OverlayStyle.Labels Then
                        ' Are they already on or should we turn them on
                        If bolTitle = False Then
                            'Turn on dynamic labels.
                            For Each objDataRow In mobjData
                                objDataRow.ShowDynamicLabels = True
                            Next
                        End If
                    Else
                        ' Are they already on or should we turn them off
                        If bolTitle Then
                            'turn off dynamic labels
                            For Each objDataRow In mobjData
                                objDataRow.ShowDynamicLabels = False
                            Next
                        End If
                    End If

                    Refresh(IDataRow.ValueType.RealTimeClock, True)
                    If Not (menuStyle And IGOB.OverlayStyle.FootageOnly) = IGOB.OverlayStyle.FootageOnly Then Refresh()
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Applies compensation, rounds to 0.1, and raises LocationChanged only when the stored
    ''' value actually changes.
    ''' </summary>
    Protected Friend WriteOnly Property SetLocation() As Single
        Set(ByVal Value As Single)
            Try
                ' Is compensation enabled
                If Not IsNothing(mobjCompensation) Then
                    If mobjCompensation.Enabled Then
                        Value *= mobjCompensation.Value
                    End If
                End If

                Value = System.Math.Round(Value, 1)

                ' Is the new value locations different than the current location value
                If Not (msngLocation = Value) And Not mbolDisposing Then
                    ' Save the new value
                    msngLocation = Value

                    ' Raise the location changed event
                    RaiseEvent LocationChanged()
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Runs on objPrintThread with a Collection holding "TYPE" and "STARTROW". A missing key
    ''' leaves the defaults Normal and row 1. The Static locals belong to this instance and
    ''' persist across calls.
    ''' </summary>
    Private Sub Print(ByVal objData As Object)

        Static menuLast As IGOB.OverlayStyle = IGOB.OverlayStyle.None
        Static bolRunning As Boolean

        Dim bolLateral As Boolean = False
        Dim bolRTC As Boolean = False

        Dim intColor As Integer

        'Declare Local vars
        Dim dataData As DataRow = Nothing
        Dim strLine As String
        Dim strTest As String
        Dim typValue As IDataRow.ValueType
        Dim intStartRow As Integer
        Dim intStartCol As Integer

        Dim datecountbegin As DateTime
        intStartCol = 1
        strLine = ""
        typValue = IDataRow.ValueType.Normal
        intStartRow = 1

        Dim bolDone As Boolean = False

        Try

            If mbolDisposing Then
                Exit Sub
            End If

            datecountbegin = Now

            ' Waits up to 10 seconds for an earlier Print or a HoldRefresh to finish, then
            ' carries on regardless.
            Do While bolRunning Or HoldRefresh
                Application.DoEvents()
                Thread.Sleep(1)
                If Now.Subtract(datecountbegin).TotalSeconds > 10 Then Exit Do
            Loop

            bolRunning = True
            bolDone = True

            ' While this is False, Refresh will not abort the thread at once and waits up to
            ' about 4 seconds first.
            mbolOKToKillThread = False

            ' Are there objects to print?
            If Not IsNothing(objData) Then
                Dim objCollection As Collection

                Try

                    objCollection = CType(objData, Collection)

                    Try
                        ' Get the data type
                        typValue = CType(objCollection("TYPE"), IDataRow.ValueType)
                    Catch exOne As Exception
                    End Try

                    Try
                        ' Get the start row
                        intStartRow = CInt(objCollection("STARTROW"))
                    Catch exTwo As Exception
                    End Try

                    ' Release the collection
                    objCollection = Nothing

                    ' Is this location data?
                    bolLateral = typValue = IDataRow.ValueType.Location
                    bolRTC = typValue = IDataRow.ValueType.RealTimeClock
                Catch ex As Exception
                End Try
            End If

            intColor = ColorString()

            Dim shade As Char = CE_SHADING_OFF

            ' Codes above 16 carry the +100 outline flag from ColorString. It is removed here
            ' and turned into the shading-on command, so 110 becomes colour 10 with shading.
            If (intColor > 16) Then
                intColor -= 100
                shade = CE_SHADING_ON
            End If

            ' Shares mobjSync with LocationQuery, so counter reads and page writes do not
            ' interleave their frames.
            SyncLock mobjSync

                ' Set the font color
                SendCommand(CommandTypes.Write, CW_SET_FONT_COLOR, Chr(intColor))

                If (Style And IGOB.OverlayStyle.TitleOnly) = IGOB.OverlayStyle.TitleOnly And Not bolLateral And Not bolRTC Then
                    ' The first part of the string is converted to data the second part is used to determine row location
                    strLine = ""
                    strTest = ""
                    intStartCol = 1
                    intStartRow = 0

                    'USE THIS TO DISPLAY THE TITLE ONLY
                    HoldRefresh = True
                    ' The title text is passed through mobjData only to get its displayable
                    ' form, and is removed straight away. HoldRefresh is set around it so
                    ' Refresh and Clear do nothing meanwhile.
                    dataData = mobjData.Add(mobjTitle.Text)
                    strLine = dataData.DisplayableData(False)

                    mobjData.Remove(dataData)
                    dataData = Nothing

                    HoldRefresh = False

                    'set the row to start printing based on information in the title.text string
                    intStartCol = strLine.Split(ControlChars.Cr).GetUpperBound(0)

                    ' intStartCol holds the title's line count minus one. With a 16-row font
                    ' and 3 lines that is 2: Middle gives 16/2-2 = 6, Bottom gives 16-1-2 =
                    ' 13, and Top gives 0. Results below 1 are raised to 1.
                    Select Case True
                        Case (mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle
                            intStartCol = CInt(((CType(mobjFonts.ActiveFont, IFont)).Rows / 2) - intStartCol)
                        Case (mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom
                            intStartCol = CType(mobjFonts.ActiveFont, IFont).Rows - 1 - intStartCol
                        Case Else
                            intStartCol = 0
                    End Select


                    If intStartCol <= 0 Then
                        intStartCol = 1
                    End If

                    intStartRow = 0

                    ' Loop through the lines
                    For Each strTest In strLine.Split(ControlChars.Cr)
                        ' In title mode empty lines use no field, so later lines move up. Page
                        ' mode below still advances the row for an empty line.
                        If strTest.Length > 0 Then

                            ' Write the text field to the MIRAVEL
                            SendCommand(CommandTypes.Write, CW_SET_TEXT_FIELD, Chr(intStartCol + intStartRow))

                            ' Set the font shading if needed
                            SendCommand(CommandTypes.Execute, shade)
                            SendCommand(CommandTypes.Write, CW_WRITE_TEXT, strTest, True)

                            intStartRow += 1
                        End If
                    Next
                    ' Leaving inside SyncLock releases the lock, and Finally still resets
                    ' bolRunning. menuLast is not updated on this path.
                    Exit Sub
                End If

                ' Page mode: the first line goes to field Row+1. With Row 1 and three lines
                ' the fields are 2, 3 and 4.
                If Not bolLateral And Not bolRTC Then

                    intStartCol = Row
                    If intStartCol <= 0 Then intStartCol = 1

                    strLine = mobjData.PageData(intStartCol, mobjPages.Page, mobjPages.SetCount)

                    intStartRow = 1

                    datecountbegin = Now
                    ' Loop through the lines
                    For Each strTest In strLine.Split(ControlChars.Cr)

                        If strTest.Length > 0 Then

                            ' Write the text field to the MIRAVEL
                            SendCommand(CommandTypes.Write, CW_SET_TEXT_FIELD, Chr(intStartCol + intStartRow))

                            ' Set the font shading if needed
                            SendCommand(CommandTypes.Execute, shade)
                            SendCommand(CommandTypes.Write, CW_WRITE_TEXT, strTest, True)
                        End If

                        intStartRow += 1

                    Next

                    ' Only a change in bit 2 of the style since the last page print re-enables
                    ' the active length counter.
                    If (CInt(menuLast) And 2) <> (CInt(Style) And 2) AndAlso (Style And IGOB.OverlayStyle.FootageOnly) = IGOB.OverlayStyle.FootageOnly Then
                        If mobjLateral.Value Then
                            EnableDisplay(FieldDisplay.LengthCounter2Window, True)
                        Else
                            EnableDisplay(FieldDisplay.LengthCounter1Window, True)
                        End If
                    End If

                    menuLast = Style


                    Exit Sub
                End If

                ' Location and clock prints turn both counters off when FootageOnly is
                ' cleared, and turn the active one on when it is set.
                If (CInt(menuLast) And 2) <> (CInt(Style) And 2) Then
                    If (Style And IGOB.OverlayStyle.FootageOnly) = IGOB.OverlayStyle.FootageOnly Then
                        If mobjLateral.Value Then
                            EnableDisplay(FieldDisplay.LengthCounter2Window, True)
                        Else
                            EnableDisplay(FieldDisplay.LengthCounter1Window, True)
                        End If
                    Else
                        EnableDisplay(FieldDisplay.LengthCounter1Window, False)
                        EnableDisplay(FieldDisplay.LengthCounter2Window, False)
                    End If
                End If


                menuLast = Style

            End SyncLock

        Catch ex As ThreadAbortException
        Catch ex As Exception
            ' After any other error the port is flushed, closed and reopened. If Open throws
            ' here, the port is left closed.
            Try : mobjPort.BaseStream.Flush() : Catch exInner As Exception : End Try
            Try
                If Not IsNothing(mobjPort) Then mobjPort.Close() : mobjPort.Open()
            Catch exPort As Exception
            End Try
        Finally
            ' bolDone is True only once the wait above has passed, so an early exit while
            ' disposing leaves the flags untouched.
            If bolDone Then

                mbolOKToKillThread = True
                bolRunning = False

            End If
        End Try

    End Sub

    ''' <summary>
    ''' bolStarted rejects a Refresh that arrives while another is still inside this method.
    ''' Location-only refreshes return without printing; the device keeps showing its own
    ''' counter.
    ''' </summary>
    Public Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Dim intStartRow As Integer
        Static bolStarted As Boolean = False
        Dim bolOK As Boolean = False


        'Single Line Print
        Try
            'Do Nothing if Just Starting Refresh or Disposing
            If Not (HoldRefresh Or mbolDisposing) Then
                If IsNothing(objPrintThread) Then
                    objPrintThread = New Thread(AddressOf Print)
                End If

                ' Start this piecewise printing only if the thread is not running
                ' Printing by location doesnt hold up the pipe like printing page data does which is why the is the only one we check for alive.
                If Not bolStarted Then
                    bolOK = True
                    bolStarted = True

                    ' If we are only updating the location value then dont refresh, just use what is in the MIRAVEL memory.
                    If TypeOnly = IDataRow.ValueType.Location Then
                        Exit Sub
                    Else
                        ' An idle previous thread (mbolOKToKillThread True) is aborted at
                        ' once. A busy one gets up to 400 × 10 ms, about 4 seconds, before it
                        ' is aborted.
                        Dim y As Long = 0
                        Do Until Not objPrintThread.IsAlive
                            Application.DoEvents()
                            Thread.Sleep(10)
                            If mbolOKToKillThread Then
                                objPrintThread.Abort()
                                Thread.Sleep(1)

                                Exit Do

                            End If
                            y += 1
                            If y >= 400 Then
                                'Abort the thread in whatever vulnerable state it is in

                                objPrintThread.Abort()
                                Thread.Sleep(1)

                                Exit Do
                            End If
                        Loop

                        objPrintThread = Nothing

                        ' A Thread object can be started only once, so every print needs a new
                        ' one.
                        objPrintThread = New Thread(AddressOf Print)


                        Dim collection As New Collection
                        Dim strData As String = ""

                        ' Get the data type
                        collection.Add(TypeOnly, "TYPE")

                        intStartRow = Row
                        If intStartRow <= 0 Then intStartRow = 1

                        strData = mobjData.PageData(intStartRow, mobjPages.Page, mobjPages.SetCount)

                        ' Set the data type
                        collection.Add(intStartRow, "STARTROW")

                        ' Kick it off
                        objPrintThread.Start(collection)


                        ' With Syncronize the caller blocks up to about 10 seconds (1000 × 10
                        ' ms) before the print thread is aborted.
                        If Syncronize Then
                            y = 0
                            Do Until Not objPrintThread.IsAlive
                                Application.DoEvents()
                                Thread.Sleep(10)
                                y += 1
                                If y >= 1000 Then
                                    'Abort the thread in whatever vulnerable state it is in

                                    objPrintThread.Abort()
                                    Thread.Sleep(1)

                                    Exit Do
                                End If
                            Loop

                        End If
                    End If
                End If
            End If


        Catch ex As Exception

        Finally
            If bolOK Then
                bolStarted = False
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Left and Right do nothing here.
    ''' </summary>
    Public Overrides Sub Right()
        Try
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub Up()
        Try
            Row -= 1
            ' Row never goes below 1. Down has no upper limit.
            If Row <= 0 Then
                Row = 1
            End If
            Clear()
            Refresh()
        Catch ex As Exception
        End Try
    End Sub
    Public Overrides Sub Down()
        Try
            Row += 1
            Clear()
            Refresh()
        Catch ex As Exception
        End Try
    End Sub
    Public Overrides Sub Left()
        Try
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Each counter channel keeps its own last location. Switching swaps them and clamps to
    ''' ±9999.9. The lateral channel starts at 0.
    ''' </summary>
    Private Sub LateralChanged() Handles mobjLateral.LateralChanged
        Static fltUpper As Single = 0
        Static fltLower As Single = 0
        Try
            If mobjLateral.Enabled And Not mbolDisposing Then
                ' Are we showing lateral distance information
                If mobjLateral.Value Then
                    ' Take the last focus location and save it for the lower channel
                    fltUpper = msngLocation

                    If fltUpper < -9999.9 Then fltUpper = -9999.9
                    If fltUpper > 9999.9 Then fltUpper = 9999.9

                    If fltLower < -9999.9 Then fltLower = -9999.9
                    If fltLower > 9999.9 Then fltLower = 9999.9

                    msngLocation = fltLower
                Else
                    fltLower = msngLocation

                    If fltLower < -9999.9 Then fltLower = -9999.9
                    If fltLower > 9999.9 Then fltLower = 9999.9

                    If fltUpper < -9999.9 Then fltUpper = -9999.9
                    If fltUpper > 9999.9 Then fltUpper = 9999.9

                    msngLocation = fltUpper


                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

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
    ''' Fixed at 0. Assignments are ignored.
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


    Public Overrides Property Units() As IGOB.UnitTypes
        Get
            Return MyBase.Units
        End Get
        Set(ByVal Value As IGOB.UnitTypes)

            Dim strValue As String

            ' Both counters always get the same unit. Unit types other than English and Metric
            ' are saved but send nothing.
            If MyBase.Units <> Value Then

                ' Save the unit value
                MyBase.Units = Value

                ' Is it english units
                If MyBase.Units = IGOB.UnitTypes.English Then
                    SendCommand(CommandTypes.Write, CW_SET_LC1_UNIT, CW_UNIT_FEET, False, strValue)

                    SendCommand(CommandTypes.Write, CW_SET_LC2_UNIT, CW_UNIT_FEET, False, strValue)
                ElseIf MyBase.Units = IGOB.UnitTypes.Metric Then
                    SendCommand(CommandTypes.Write, CW_SET_LC1_UNIT, CW_UNIT_METERS, False, strValue)

                    SendCommand(CommandTypes.Write, CW_SET_LC2_UNIT, CW_UNIT_METERS, False, strValue)
                End If
            End If
        End Set
    End Property

    Public Overrides Property Reverse() As Boolean
        Get
            Return bolReverse
        End Get
        Set(ByVal value As Boolean)



            ' The flag is stored even while disposing, but the device command is skipped then.
            bolReverse = value
            Dim strreturnvalue As String
            If Not mbolDisposing Then
                If bolReverse Then
                    SendCommand(CommandTypes.Execute, CE_REVERSE_LENGTH_ON, "", False, strreturnvalue)
                Else
                    SendCommand(CommandTypes.Execute, CE_REVERSE_LENGTH_OFF, "", False, strreturnvalue)
                End If
            End If
        End Set
    End Property

#End Region

End Class
