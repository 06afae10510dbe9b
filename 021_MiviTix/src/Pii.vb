' Drives a serially attached overlay unit by sending brace-framed command strings over mobjPort
' and parsing its replies. Pii_OverlayTest runs on the base OverlayTest event: it reopens the port
' with fixed settings, reads the version and font tables, enables sensors by capability bits,
' pushes the cached settings and starts LocationQuery on its own thread. That loop polls the port
' and feeds location, pressure, inclination and volume frames into the sensor objects, while
' sensor and property changes go back out through SendCommData. Refresh runs Print on a new thread
' per call, and mbolDisposing, set in Dispose, ends the loop and blocks sends.
Imports System.Convert
Imports System.Text
Imports System.Threading
Imports Microsoft.VisualBasic.DateAndTime
Imports System.IO.Ports
Imports System.Windows.Forms

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(ILocationChanged))> _
<System.Runtime.InteropServices.Guid("4471AFA1-C7D7-49fd-BF8A-991E3EF80F71")> _
Public Class Pii
    Inherits GOB

    ''' <summary>
    ''' Shadows hides any base members with these names, so RaiseEvent in this class fires these
    ''' declarations. Every raise in this class is skipped once mbolDisposing is set, except
    ''' VolumeChanged, which is raised from VolumeChange and from the poll loop without that check.
    ''' </summary>
    Public Shadows Event LocationChanged As LocationChangedDelegate
    Public Shadows Event PressureChanged As PressureChangedDelegate
    Public Shadows Event VolumeChanged As VolumeChangedDelegate
    Public Shadows Event InclincationChanged As InclinationChangedDelegate
    Public Shadows Event CarrierLost As CarrierLostDelegate
    ''' <summary>
    ''' Serves two roles in GetCommData: the milliseconds slept per wait, and the cap on bytes read
    ''' per call. Pii_OverlayTest replaces it with Val of the "BufferTime" registry value. A
    ''' non-numeric value yields 0, which removes the waits and stops each read after one byte.
    ''' </summary>
    Private mintBufferTime As Integer = 50
    ''' <summary>
    ''' Starts far outside the ±9999.9 range the unit uses. The first SetLocation with any real
    ''' reading therefore differs from it and raises LocationChanged.
    ''' </summary>
    Private msngLocation As Single = -999999
    ''' <summary>
    ''' Holds the last raw inclination count decoded by LocationQuery, before the zero offset is
    ''' applied. ZeroInclincation copies it into msngResetInclinationValue.
    ''' </summary>
    Private msngCurrentResetInclination As Single = 0
    ''' <summary>
    ''' Holds the raw count treated as level. The default 2048 makes the offset (2048 - 2048) zero.
    ''' After zeroing at a raw reading of 2100, the offset becomes 52, so a later raw 2100 scales as
    ''' 2048 did.
    ''' </summary>
    Private msngResetInclinationValue As Single = 2048
    ''' <summary>
    ''' Cached levels are sent to the unit only when a setter changes them. To force a resend, the
    ''' poll loop's restart path bumps the cache by one and then assigns the old value back.
    ''' </summary>
    Private mintWhite As Integer = 93
    Private mintBlack As Integer = 132
    ''' <summary>
    ''' Cached reverse flag; it is pushed to the unit again during the overlay test and whenever the
    ''' unit sends "{n}".
    ''' </summary>
    Private mbolReverse As Boolean = False
    Private menuMode As OverlayMode = OverlayMode.Font
    ''' <summary>
    ''' objPrintThread runs Print and is replaced on every Refresh, while objQueryThread runs
    ''' LocationQuery and is started only at the end of a successful overlay test. Dispose waits for
    ''' both threads before releasing the base.
    ''' </summary>
    Private objPrintThread As Thread = Nothing
    Private objQueryThread As Thread = Nothing
    ''' <summary>
    ''' The version as read from the unit, and the capability mask taken from its last two digits.
    ''' </summary>
    Private CompareVersion As String = ""
    ''' <summary>
    ''' For example, a seventh reply char "C" becomes "67", and 67 = 64 + 2 + 1 sets the Volume and
    ''' Inclination bits only.
    ''' </summary>
    Private mintVersion As Integer = 0
    ''' <summary>
    ''' Capability flags of the version reply's seventh char: "@" (64) has none, "A" (65) Volume,
    ''' "O" (79) all four.
    ''' </summary>
    Private Enum Capability As Integer
        Volume = 1
        Inclination = 2
        Pressure = 4
        Lateral = 8
    End Enum
    Private Enum State As Integer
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
    ''' Acts only on a PII unit whose fourth version char is a digit above 4, and there it turns
    ''' compensation off whenever compensation changes. The static flag keeps a second call from
    ''' acting while Enabled is being set, and the Finally clears the flag even if the setter
    ''' throws. With an empty or short version, Substring throws, the outer Catch swallows it, and
    ''' nothing happens.
    ''' </summary>
    Private Sub SetNewCompensationValue() Handles mobjCompensation.CompensationChanged
        Static bolDoingCompensation As Boolean = False

        Dim strData As String = ""

        Try
            If Me.Type = IGOB.OverlayTypes.PII Then
                If Integer.Parse(Me.Version.Substring(3, 1)) > 4 Then
                    If bolDoingCompensation = False Then
                        bolDoingCompensation = True
                        Try
                            If Me.mobjCompensation.Enabled = True Then
                                Me.mobjCompensation.Enabled = False
                            End If
                        Finally
                            bolDoingCompensation = False
                        End Try
                    End If
                End If
            End If
        Catch exError As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Only on a PII unit above version digit 4 does this send "{pz}" and then set the local grout
    ''' reading to 0, so the display matches the zeroed unit at once. On older units, and when no
    ''' version has been read yet, the Catch swallows the parse error and neither step runs.
    ''' </summary>
    Private Sub SendZeroPressure() Handles mobjGrout.ZeroPressureChanged
        Try
            If Me.Type = IGOB.OverlayTypes.PII Then
                If Integer.Parse(Me.Version.Substring(3, 1)) > 4 Then
                    SendCommData("{pz}")
                    mobjGrout.SetValue = 0
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Supplies the text for a data row that asks for a live value. Location uses "0000.0 ", so
    ''' 12.34 becomes "0012.3 " with a trailing space. The clock uses the current culture's long
    ''' time pattern. Any other type gets an empty string.
    ''' </summary>
    Private Sub DataRequest(ByRef strData As String, ByVal Type As IDataRow.ValueType) Handles mobjData.DataRequest
        Select Case Type
            Case IDataRow.ValueType.Inclination
                strData = Me.CameraInclination.ValueString
            Case IDataRow.ValueType.Location
                strData = Me.Location.ToString("0000.0 ")
            Case IDataRow.ValueType.Pressure
                strData = Me.GroutPressure.ValueString
            Case IDataRow.ValueType.Volume
                strData = Me.VolumePerMinute.ValueString
            Case IDataRow.ValueType.RealTimeClock
                strData = Now.ToString("T")
            Case Else
                strData = ""
        End Select
    End Sub
    Private Sub InclinationChange() Handles mobjInclination.InclinationChanged

        If mbolDisposing = False Then
            RaiseEvent InclincationChanged()
        End If
    End Sub
    ''' <summary>
    ''' Sends the volume to the unit only while volume is enabled and recording and the port is
    ''' open. VolumeChanged is raised in every case that does not throw, including when nothing was
    ''' sent.
    ''' </summary>
    Private Sub VolumeChange() Handles mobjVolume.VolumeChanged
        'value in volume is the number of collected revolutions
        'TicksPerUnit is the number of ticks per unit of measure
        'value * TicksPerUnit = number of ticks
        Dim sngValue As Single = 0
        Dim strTicks As String = ""
        Dim byteData() As Byte
        Try
            If Me.mobjVolume.Enabled = True And Me.mobjVolume.Record = True Then
                If Not IsNothing(mobjPort) Then
                    If mobjPort.IsOpen = True Then
                        If Integer.Parse(Me.Version.Substring(3, 1)) <= 4 Then
                            sngValue = mobjVolume.Value * mobjVolume.TicksPerUnit
                            ' For version digit 4 or below, the tick count goes out as two bytes,
                            ' high byte first. For example, a Value of 2.5 with 400 TicksPerUnit
                            ' gives 1000 ticks, sent as "}gs" & Chr(3) & Chr(232) & "}".
                            strTicks = "}gs" & Chr(CLng(sngValue) >> 8) & Chr(CLng(sngValue) And 255) & "}"
                        Else 'GOB50
                            sngValue = mobjVolume.Value
                            ' For newer units, the value goes out as a 4-byte Single. BitConverter
                            ' yields the machine's byte order, little-endian on x86, and the
                            ' Reverse puts the most significant byte first. LocationQuery undoes
                            ' the same steps, using Encoding.Default both ways.
                            byteData = BitConverter.GetBytes(Single.Parse(CStr(sngValue)))
                            Array.Reverse(byteData)
                            strTicks = "}gs" & Encoding.Default.GetString((byteData)) & "}"
                        End If
                        Me.SendCommData(strTicks)
                    End If
                End If
            End If
            RaiseEvent VolumeChanged()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' CTS changes are ignored entirely. For any other pin change, the handler waits 10 ms and then
    ''' raises CarrierLost only when carrier detect has dropped while the port is still open and the
    ''' object is not disposing.
    ''' </summary>
    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        'certain cable do not set the CTS signal
        'this event handler never finished on these cables

        Try
            If e.EventType <> SerialPinChange.CtsChanged Then
                Thread.Sleep(10)
                If e.EventType = SerialPinChange.CDChanged Then
                    If mobjPort.IsOpen = True Then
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
    Private Sub PressureChange() Handles mobjGrout.PressureChanged
        If mbolDisposing = False Then
            RaiseEvent PressureChanged()
        End If
    End Sub
    ''' <summary>
    ''' Maps the sensor's voltage range to a single byte in a "}i…}" frame: Chr(1) for both -5..+5 V
    ''' and 0..10 V, and Chr(0) for 0..5 V. Any other range sends nothing. The record handler calls
    ''' this first, so the range reaches the unit before the record command.
    ''' </summary>
    Private Sub InclincationVoltageChanged() Handles mobjInclination.VoltageChanged
        Try
            If Me.mobjInclination.Enabled = True And mbolDisposing = False Then
                Select Case Me.mobjInclination.VoltageRange
                    Case IInclination.InclinationVoltageRange.NegFiveToPosFive, IInclination.InclinationVoltageRange.ZeroToTen
                        Me.SendCommData("}i" & Chr(1) & "}")
                    Case IInclination.InclinationVoltageRange.ZeroToFive
                        Me.SendCommData("}i" & Chr(0) & "}")
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Uses the same range-to-byte mapping as the inclination handler, but in a "}p…}" frame:
    ''' Chr(1) for -5..+5 V and 0..10 V, Chr(0) for 0..5 V. Nothing is sent unless grout is enabled
    ''' and the object is not disposing.
    ''' </summary>
    Private Sub PressureVoltageChanged() Handles mobjGrout.VoltageChanged
        Try
            If Me.mobjGrout.Enabled = True And mbolDisposing = False Then
                Select Case Me.mobjGrout.VoltageRange
                    Case IPressure.PressureVoltageRange.NegFiveToPosFive, IPressure.PressureVoltageRange.ZeroToTen
                        Me.SendCommData("}p" & Chr(1) & "}")
                    Case IPressure.PressureVoltageRange.ZeroToFive
                        Me.SendCommData("}p" & Chr(0) & "}")
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sends the voltage range again, then "}iw}" to start recording or "}id}" to stop.
    ''' LocationQuery and the overlay test call this directly to push the current state, not only
    ''' when Record changes.
    ''' </summary>
    Private Sub InclincationRecordChanged() Handles mobjInclination.RecordChanged
        Try
            If Me.mobjInclination.Enabled = True And mbolDisposing = False Then
                InclincationVoltageChanged()
                If Me.mobjInclination.Record = True Then
                    Me.SendCommData("}iw}")
                Else
                    Me.SendCommData("}id}")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Uses the same order as the inclination handler: the pressure range first, then "}pw}" or
    ''' "}pd}". Dispose sets Record to False before setting mbolDisposing, so the stop command can
    ''' still go out.
    ''' </summary>
    Private Sub PressureRecordChanged() Handles mobjGrout.RecordChanged
        Try
            If Me.mobjGrout.Enabled = True And mbolDisposing = False Then
                PressureVoltageChanged()
                If Me.mobjGrout.Record = True Then
                    Me.SendCommData("}pw}")

                Else
                    Me.SendCommData("}pd}")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Volume has no voltage range, so only "}gw}" or "}gd}" is sent. The command follows the
    ''' Record flag and goes out only while volume is enabled.
    ''' </summary>
    Private Sub VolumeRecordChanged() Handles mobjVolume.RecordChanged
        Try
            If Me.mobjVolume.Enabled = True And mbolDisposing = False Then
                If Me.mobjVolume.Record = True Then
                    Me.SendCommData("}gw}")
                Else
                    Me.SendCommData("}gd}")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Dispose runs first, which stops recording, clears the display and waits for the worker
    ''' threads. The base release comes after that.
    ''' </summary>
    Public Overrides Sub ReleaseObject()
        Dispose()

        MyBase.ReleaseObject()
    End Sub
    ''' <summary>
    ''' Reports PII only while the port is open. A missing port throws on IsOpen and yields None.
    ''' The version-gated handlers above compare against PII, so they act only while the port is
    ''' open.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As IGOB.OverlayTypes
        Get
            Try
                If mobjPort.IsOpen = True Then
                    Return OverlayTypes.PII
                Else
                    Return MyBase.Type
                End If
            Catch ex As Exception
                Return OverlayTypes.None
            End Try
        End Get
    End Property
    ''' <summary>
    ''' With bolDelay, it waits mintBufferTime ms and calls DoEvents before the first byte and
    ''' after each byte. UI messages, including ones that call back into this object, can
    ''' therefore run during the wait. The loop stops after more than mintBufferTime bytes or,
    ''' without bolDelay, more than 20 chars. With the default of 50 and bolDelay, that is at
    ''' most 51 chars and 52 waits, about 2.6 s. RawData gets the chars as read, while the
    ''' return value has NULs removed. With a
    ''' missing or closed port, or once disposing, the return is empty and RawData keeps what
    ''' was passed in.
    ''' </summary>
    Private Function GetCommData(Optional ByRef RawData As String = "", Optional ByVal bolDelay As Boolean = True) As String
        Dim strBuff As String = ""
        Dim i As Integer = 0
        Try
            If IsNothing(mobjPort) = False And mbolDisposing = False Then
                If mobjPort.IsOpen = True Then
                    If bolDelay = True Then
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(mintBufferTime)
                    End If
                    i = 0
                    While mobjPort.BytesToRead > 0
                        strBuff = strBuff & Chr(mobjPort.ReadByte)
                        If bolDelay = True Then
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(mintBufferTime)
                        End If
                        i = i + 1
                        If i > mintBufferTime Or (bolDelay = False And strBuff.Length > 20) Then Exit While
                    End While
                    ' RawData keeps NUL chars because binary payloads, such as analog counts and
                    ' the 4-byte volume Single, can contain zero bytes. LocationQuery parses those
                    ' frames from RawData and parses location text from the NUL-free return value.
                    RawData = strBuff
                    strBuff = strBuff.Replace(Chr(0), "")
                End If
            End If
            Return strBuff
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns True once the port was open and the lock was taken, even if the write itself failed
    ''' and was swallowed. It returns False when the port is missing or closed, when disposing, or
    ''' when the retried write throws.
    ''' </summary>
    Private Function SendCommData(ByVal Data As String, Optional ByVal bolReturnValue As Boolean = False, Optional ByRef strReturnValue As String = "") As Boolean
        Dim strBuff As String
        Dim bolQuery As Boolean = False
        Try
            If IsNothing(mobjPort) = False And mbolDisposing = False Then
                If mobjPort.IsOpen = True Then
                    ' The poll thread takes the same lock for each read, so it cannot consume the
                    ' reply to a command sent here. Port encoding is Encoding.Default, so each
                    ' char is written as one byte of the system code page.
                    SyncLock Me
                        ' Pending input is drained before each write so that a requested reply is
                        ' read from a clean buffer. Any unread poll data, such as a half-received
                        ' frame, is discarded with it.
                        While mobjPort.BytesToRead > 0
                            mobjPort.BaseStream.Flush()
                            mobjPort.ReadExisting()
                        End While

                        Try
                            mobjPort.Write(Data)
                        Catch ex As System.TimeoutException
                            mobjPort.BaseStream.Flush()
                            While mobjPort.BytesToRead > 0
                                strBuff = mobjPort.ReadExisting()
                                mobjPort.DiscardInBuffer()
                                mobjPort.DiscardOutBuffer()
                            End While

                            mobjPort.Write(Data)
                        Catch ex As Threading.ThreadAbortException
                            ' ResetAbort cancels an abort from Dispose or Refresh, so the thread
                            ' goes on to read any requested reply and then returns.
                            System.Threading.Thread.ResetAbort()
                        Catch ex As Exception

                        End Try
                        ' The reply is read before the lock is released.
                        If bolReturnValue = True Then GetCommData(strReturnValue)
                    End SyncLock
                    bolQuery = True
                End If

            End If
            Return bolQuery
        Catch ex As Threading.ThreadAbortException
            ' After ResetAbort, the function ends without a Return and yields the default False.
            System.Threading.Thread.ResetAbort()
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Removes every "{…}" group, drops text before a leading unmatched "}", and drops everything
    ''' from a trailing unmatched "{". For example, "{M}012" becomes "012", and "x}012{" becomes
    ''' "012{" and then "012". Replace removes every copy of the matched group, not just the first.
    ''' </summary>
    Private Function RemoveBracketedData(ByVal Data As String) As String
        Try
            While Not (Data.IndexOf("{") < 0 And Data.IndexOf("}") < 0)
                If (Data.IndexOf("}") < Data.IndexOf("{") Or Data.IndexOf("{") < 0) And Data.IndexOf("}") >= 0 Then
                    Data = Data.Substring(Data.IndexOf("}") + 1)
                ElseIf Data.IndexOf("{") >= 0 And Data.IndexOf("}") < 0 Then
                    Data = Data.Substring(0, Data.IndexOf("{"))
                ElseIf Data.IndexOf("{") < Data.IndexOf("}") Then
                    Data = Data.Replace(Data.Substring(Data.IndexOf("{"), Data.IndexOf("}") - Data.IndexOf("{") + 1), "")
                End If
            End While
            Return Data
        Catch ex As Exception
            Return Data
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Runs on objQueryThread until mbolDisposing is set, and swallows each pass's exception so
    ''' polling continues. Location frames come from the NUL-free buffer, where "{f+00123}" takes
    ''' six chars, Val gives 123, and /10 gives 12.3, which goes through SetLocation. The other
    ''' frames come from the raw buffer. Each frame type takes its last opening tag that is followed
    ''' by "}"; failing that, it takes the last tag before the buffer's final "}".
    ''' </summary>
    Private Sub LocationQuery()
        Dim strData As String = ""
        Dim strBrakedData As String = ""
        Dim strTICs As String = ""
        Dim strAnalog As String = ""
        Dim strReverseBuff As String = ""
        Dim strInclination As String = ""
        Dim sngVolume As Single = 0
        Dim sngPercentage As Single = 0
        Dim sngInclination As Single = 0
        Dim strTemp As String
        Dim sngValue As Single
        Dim byteData() As Byte
        Try
            While mbolDisposing = False

                Try
                    If IsNothing(mobjPort) = False Then
                        If mobjPort.IsOpen = True Then
                            strTemp = ""
                            SyncLock Me
                                ' Reads with bolDelay False, so each pass takes at most about 21
                                ' chars and calls no DoEvents on this worker thread. Holding the
                                ' lock keeps this read from splitting a command and its reply sent
                                ' by SendCommData.
                                strData = strData & GetCommData(strTemp, False)
                            End SyncLock
                            strBrakedData = strBrakedData & strTemp

                            ' After stopping location streaming, this path pushes every cached
                            ' setting to the unit again. It covers lateral mode, location, levels,
                            ' reverse and all sensor settings, and then redraws the page.
                            If strData.LastIndexOf("{n}") >= 0 Then

                                'status that comes back when REQUEST LOCATION CHANGES send 5 to stop sending but still answer a "5" query
                                Me.SendCommData("}5}")
                                If Integer.Parse(Me.Version.Substring(3, 1)) > 4 Then
                                    Me.SendCommData("}58}")
                                End If

                                ' LateralChanged may overwrite msngLocation, so the prior value is
                                ' saved first. Setting the field to last + 0.1 and then
                                ' subtracting 0.1 through the setter restores last and sends it.
                                ' For example, 12.3 goes out as "{P+00123".
                                Dim sngLastLocation As Single = msngLocation
                                LateralChanged()
                                msngLocation = sngLastLocation + 0.1
                                Me.Location -= 0.1
                                ' Raising the cache by one and then decrementing through the
                                ' setter makes the setter see a change. It therefore sends the
                                ' original level, for example 93 becomes 94 and is set back to 93,
                                ' which sends "{W" & Chr(93).
                                mintWhite += 1
                                Me.WhitenessLevel -= 1
                                mintBlack += 1
                                Me.BlacknessLevel -= 1
                                Me.Reverse = mbolReverse
                                VolumeRecordChanged()
                                VolumeChange()
                                PressureVoltageChanged()
                                PressureRecordChanged()
                                InclincationVoltageChanged()
                                InclincationRecordChanged()
                                Refresh()
                            End If

                            'check for configuration
                            '   this will occur in the event that a button has been 
                            '   pushed on the front pannel of the overlay
                            If strData.LastIndexOf("{f") >= 0 AndAlso strData.IndexOf("}", strData.LastIndexOf("{f")) > strData.LastIndexOf("{f") Then
                                'location is a positive number
                                Me.SetLocation = ToSingle(Val(strData.Substring(strData.LastIndexOf("{f") + 2, 6))) / 10
                            ElseIf strData.LastIndexOf("}") >= 0 AndAlso (strData.LastIndexOf("{f", strData.LastIndexOf("}")) >= 0 And strData.LastIndexOf("}") > strData.LastIndexOf("{f", strData.LastIndexOf("}"))) Then
                                'location is negative
                                Me.SetLocation = ToSingle(Val(strData.Substring(strData.LastIndexOf("{f", strData.LastIndexOf("}")) + 2, 6))) / 10
                            End If

                            ' The pressure payload is two raw bytes after "{p". When the frame
                            ' spans more than 4 chars and starts with a CR, the CR is skipped. The
                            ' fallback branch below finds the tag before the final "}" and applies
                            ' the same decoding.
                            If strBrakedData.LastIndexOf("{p") >= 0 AndAlso strBrakedData.IndexOf("}", strBrakedData.LastIndexOf("{p")) > strBrakedData.LastIndexOf("{p") Then
                                'pressure
                                If strBrakedData.IndexOf("}", strBrakedData.LastIndexOf("{p")) - strBrakedData.LastIndexOf("{p") > 4 Then
                                    If strBrakedData.Substring(strBrakedData.LastIndexOf("{p") + 2, 1) = vbCr Then

                                        strAnalog = strBrakedData.Substring(strBrakedData.LastIndexOf("{p") + 3, 2)
                                    Else
                                        strAnalog = strBrakedData.Substring(strBrakedData.LastIndexOf("{p") + 2, 2)
                                    End If
                                Else
                                    strAnalog = strBrakedData.Substring(strBrakedData.LastIndexOf("{p") + 2, 2)
                                End If
                                sngPercentage = 0
                                ' With bit 7 of the high byte set, the count is ((hi And 127)*256
                                ' + lo)/2; otherwise it is hi*256 + lo. Both forms reach the same
                                ' scale. For example, Chr(143) & Chr(254) gives (15*256 + 254)/2 =
                                ' 2047, and Chr(7) & Chr(255) gives 2047 as well.
                                If (Asc(Mid(strAnalog, 1, 1)) And Asc(Chr(128))) = Asc(Chr(128)) Then
                                    sngPercentage = (Asc(Mid(strAnalog, 1, 1)) And 127) * 256
                                    sngPercentage = sngPercentage + Asc(Mid(strAnalog, 2, 1))
                                    sngPercentage = sngPercentage / 2
                                Else
                                    sngPercentage = Asc(Mid(strAnalog, 1, 1)) * 256
                                    sngPercentage = sngPercentage + Asc(Mid(strAnalog, 2, 1))
                                End If
                                ' 4095 is full scale, so counts map linearly onto 0..MaxValue, and
                                ' 2047 lands at about half of MaxValue.
                                sngPercentage = sngPercentage / 4095 * Me.mobjGrout.MaxValue
                                CType(Me.GroutPressure, Pressure).SetValue = sngPercentage
                            ElseIf strBrakedData.LastIndexOf("}") >= 0 AndAlso (strBrakedData.LastIndexOf("{p", strBrakedData.LastIndexOf("}")) >= 0 And strBrakedData.LastIndexOf("}") > strBrakedData.LastIndexOf("{p", strBrakedData.LastIndexOf("}"))) Then
                                'pressure
                                If strBrakedData.LastIndexOf("}") - strBrakedData.LastIndexOf("{p", strBrakedData.LastIndexOf("}")) > 4 Then
                                    If strBrakedData.Substring(strBrakedData.LastIndexOf("{p", strBrakedData.LastIndexOf("}")) + 2, 1) = vbCr Then
                                        strAnalog = strBrakedData.Substring(strBrakedData.LastIndexOf("{p", strBrakedData.LastIndexOf("}")) + 3, 2)
                                    Else
                                        strAnalog = strBrakedData.Substring(strBrakedData.LastIndexOf("{p", strBrakedData.LastIndexOf("}")) + 2, 2)
                                    End If

                                Else
                                    strAnalog = strBrakedData.Substring(strBrakedData.LastIndexOf("{p", strBrakedData.LastIndexOf("}")) + 2, 2)
                                End If
                                ' This fallback branch decodes the pressure the same way as the
                                ' branch above: the two-byte count, halved when bit 7 is set,
                                ' scaled by 4095 to MaxValue.
                                sngPercentage = 0
                                If (Asc(Mid(strAnalog, 1, 1)) And Asc(Chr(128))) = Asc(Chr(128)) Then
                                    sngPercentage = (Asc(Mid(strAnalog, 1, 1)) And 127) * 256
                                    sngPercentage = sngPercentage + Asc(Mid(strAnalog, 2, 1))
                                    sngPercentage = sngPercentage / 2
                                Else
                                    sngPercentage = Asc(Mid(strAnalog, 1, 1)) * 256
                                    sngPercentage = sngPercentage + Asc(Mid(strAnalog, 2, 1))
                                End If
                                sngPercentage = sngPercentage / 4095 * Me.mobjGrout.MaxValue
                                CType(Me.GroutPressure, Pressure).SetValue = sngPercentage
                            End If
                            ' Inclination uses the same frame layout and two-byte decoding as
                            ' pressure, but the scaling below maps onto the MinValue..MaxValue
                            ' span instead.
                            If strBrakedData.LastIndexOf("{i") >= 0 AndAlso strBrakedData.IndexOf("}", strBrakedData.LastIndexOf("{i")) > strBrakedData.LastIndexOf("{i") Then
                                'Inclination
                                If strBrakedData.IndexOf("}", strBrakedData.LastIndexOf("{i")) - strBrakedData.LastIndexOf("{i") > 4 Then
                                    If strBrakedData.Substring(strBrakedData.LastIndexOf("{i") + 2, 1) = vbCr Then
                                        strInclination = strBrakedData.Substring(strBrakedData.LastIndexOf("{i") + 3, 2)
                                    Else
                                        strInclination = strBrakedData.Substring(strBrakedData.LastIndexOf("{i") + 2, 2)
                                    End If
                                Else
                                    strInclination = strBrakedData.Substring(strBrakedData.LastIndexOf("{i") + 2, 2)
                                End If
                                sngInclination = 0
                                If (Asc(Mid(strInclination, 1, 1)) And Asc(Chr(128))) = Asc(Chr(128)) Then
                                    sngInclination = (Asc(Mid(strInclination, 1, 1)) And 127) * 256
                                    sngInclination = sngInclination + Asc(Mid(strInclination, 2, 1))
                                    sngInclination = sngInclination / 2
                                Else
                                    sngInclination = Asc(Mid(strInclination, 1, 1)) * 256
                                    sngInclination = sngInclination + Asc(Mid(strInclination, 2, 1))
                                End If

                                ' The raw count is kept before the offset is applied, so that a
                                ' later ZeroInclincation can make the current reading the new
                                ' level.
                                msngCurrentResetInclination = sngInclination

                                ' The value is (raw - (reset - 2048)) / 4095 * span + MinValue.
                                ' With MinValue -10 and MaxValue 10, raw 2048 and the default
                                ' reset of 2048 give about 0.002, and after zeroing at raw 2100,
                                ' raw 2100 gives the same result.
                                Me.mobjInclination.SetValue = (sngInclination - (msngResetInclinationValue - 2048)) / 4095 * (CameraInclination.MaxValue - CameraInclination.MinValue) + CameraInclination.MinValue
                            ElseIf strBrakedData.LastIndexOf("}") >= 0 AndAlso (strBrakedData.LastIndexOf("{i", strBrakedData.LastIndexOf("}")) >= 0 And strBrakedData.LastIndexOf("}") > strBrakedData.LastIndexOf("{i", strBrakedData.LastIndexOf("}"))) Then
                                'Inclination
                                If strBrakedData.LastIndexOf("}") - strBrakedData.LastIndexOf("{i", strBrakedData.LastIndexOf("}")) > 4 Then
                                    If strBrakedData.Substring(strBrakedData.LastIndexOf("{i", strBrakedData.LastIndexOf("}")) + 2, 1) = vbCr Then
                                        strInclination = strBrakedData.Substring(strBrakedData.LastIndexOf("{i", strBrakedData.LastIndexOf("}")) + 3, 2)
                                    Else
                                        strInclination = strBrakedData.Substring(strBrakedData.LastIndexOf("{i", strBrakedData.LastIndexOf("}")) + 2, 2)
                                    End If
                                Else
                                    strInclination = strBrakedData.Substring(strBrakedData.LastIndexOf("{i", strBrakedData.LastIndexOf("}")) + 2, 2)
                                End If

                                sngInclination = 0
                                If (Asc(Mid(strInclination, 1, 1)) And Asc(Chr(128))) = Asc(Chr(128)) Then
                                    sngInclination = (Asc(Mid(strInclination, 1, 1)) And 127) * 256
                                    sngInclination = sngInclination + Asc(Mid(strInclination, 2, 1))
                                    sngInclination = sngInclination / 2
                                Else
                                    sngInclination = Asc(Mid(strInclination, 1, 1)) * 256
                                    sngInclination = sngInclination + Asc(Mid(strInclination, 2, 1))
                                End If

                                msngCurrentResetInclination = sngInclination
                                ' This fallback branch uses the same offset and scaling as the
                                ' branch above, and it also stores the raw count for zeroing.
                                Me.mobjInclination.SetValue = (sngInclination - (msngResetInclinationValue - 2048)) / 4095 * (CameraInclination.MaxValue - CameraInclination.MinValue) + CameraInclination.MinValue
                            End If
                            ' Volume frames differ by version digit. For 4 or below, the frame
                            ' carries a two-byte tick count, low byte first; for newer units, it
                            ' carries a 4-byte Single holding the value itself.
                            If strBrakedData.LastIndexOf("{g") >= 0 AndAlso strBrakedData.IndexOf("}", strBrakedData.LastIndexOf("{g")) > strBrakedData.LastIndexOf("{g") Then
                                'volume
                                If Integer.Parse(Me.Version.Substring(3, 1)) <= 4 Then
                                    If strBrakedData.IndexOf("}", strBrakedData.LastIndexOf("{g")) - strBrakedData.LastIndexOf("{g") > 4 Then
                                        If strBrakedData.Substring(strBrakedData.LastIndexOf("{g") + 2, 1) = vbCr Then
                                            strTICs = strBrakedData.Substring(strBrakedData.LastIndexOf("{g") + 3, 2)
                                        Else
                                            strTICs = strBrakedData.Substring(strBrakedData.LastIndexOf("{g") + 2, 2)
                                        End If
                                    Else
                                        strTICs = strBrakedData.Substring(strBrakedData.LastIndexOf("{g") + 2, 2)
                                    End If

                                    sngVolume = 0
                                    ' In this two-byte form, the second char is the high byte, and
                                    ' its bit 7 selects the halved form. For example, Chr(232) &
                                    ' Chr(3) gives 3*256 + 232 = 1000 ticks, which is 2.5 units at
                                    ' 400 TicksPerUnit.
                                    If (Asc(Mid(strTICs, 2, 1)) And Asc(Chr(128))) = Asc(Chr(128)) Then
                                        sngVolume = (Asc(Mid(strTICs, 2, 1)) And 127) * 256
                                        sngVolume = sngVolume + Asc(Mid(strTICs, 1, 1))
                                        sngVolume = sngVolume / 2
                                    Else
                                        sngVolume = Asc(Mid(strTICs, 2, 1)) * 256
                                        sngVolume = sngVolume + Asc(Mid(strTICs, 1, 1))
                                    End If

                                    Me.mobjVolume.SetValue = sngVolume / Me.VolumePerMinute.TicksPerUnit
                                    RaiseEvent VolumeChanged()
                                Else
                                    ' Four bytes must follow the tag. This branch locates "{g"
                                    ' with IndexOf, which finds its first occurrence in the
                                    ' buffer. The bytes are reversed into machine order, matching
                                    ' what VolumeChange sends.
                                    If strBrakedData.Substring(strBrakedData.IndexOf("{g") + 2).Length >= 4 Then
                                        byteData = Encoding.Default.GetBytes(strBrakedData.Substring(strBrakedData.IndexOf("{g") + 2, 4))
                                        Array.Reverse(byteData)
                                        sngValue = BitConverter.ToSingle(byteData, 0)
                                        ' Values below 0 or above 100000 are not stored, but
                                        ' VolumeChanged is still raised.
                                        If sngValue >= 0 And sngValue <= 100000 Then
                                            Me.mobjVolume.SetValue = sngValue
                                        End If
                                        RaiseEvent VolumeChanged()
                                    End If
                                End If
                            ElseIf strBrakedData.LastIndexOf("}") >= 0 AndAlso (strBrakedData.LastIndexOf("{g", strBrakedData.LastIndexOf("}")) >= 0 And strBrakedData.LastIndexOf("}") > strBrakedData.LastIndexOf("{g", strBrakedData.LastIndexOf("}"))) Then
                                'volume
                                If Integer.Parse(Me.Version.Substring(3, 1)) <= 4 Then
                                    ' This fallback branch uses the same version split and byte
                                    ' order as above, with the tag found before the buffer's last
                                    ' "}".
                                    If strBrakedData.LastIndexOf("}") - strBrakedData.LastIndexOf("{g", strBrakedData.LastIndexOf("}")) > 4 Then
                                        If strBrakedData.Substring(strBrakedData.LastIndexOf("{g", strBrakedData.LastIndexOf("}")) + 2, 1) = vbCr Then
                                            strTICs = strBrakedData.Substring(strBrakedData.LastIndexOf("{g", strBrakedData.LastIndexOf("}")) + 3, 2)
                                        Else
                                            strTICs = strBrakedData.Substring(strBrakedData.LastIndexOf("{g", strBrakedData.LastIndexOf("}")) + 2, 2)
                                        End If
                                    Else
                                        strTICs = strBrakedData.Substring(strBrakedData.LastIndexOf("{g", strBrakedData.LastIndexOf("}")) + 2, 2)
                                    End If
                                    sngVolume = 0
                                    If (Asc(Mid(strTICs, 2, 1)) And Asc(Chr(128))) = Asc(Chr(128)) Then
                                        sngVolume = (Asc(Mid(strTICs, 2, 1)) And 127) * 256
                                        sngVolume = sngVolume + Asc(Mid(strTICs, 1, 1))
                                        sngVolume = sngVolume / 2
                                    Else
                                        sngVolume = Asc(Mid(strTICs, 2, 1)) * 256
                                        sngVolume = sngVolume + Asc(Mid(strTICs, 1, 1))
                                    End If
                                    Me.mobjVolume.SetValue = sngVolume / Me.VolumePerMinute.TicksPerUnit
                                    RaiseEvent VolumeChanged()
                                Else
                                    ' This is the newer-unit form of the fallback branch, with the
                                    ' same 4-byte length check, byte reversal and 0..100000 range
                                    ' check as above.
                                    If strBrakedData.Substring(strBrakedData.LastIndexOf("{g", strBrakedData.LastIndexOf("}")) + 2).Length >= 4 Then
                                        byteData = Encoding.Default.GetBytes(strBrakedData.Substring(strBrakedData.LastIndexOf("{g", strBrakedData.LastIndexOf("}")) + 2, 4))
                                        Array.Reverse(byteData)
                                        sngValue = BitConverter.ToSingle(byteData, 0)
                                        If sngValue >= 0 And sngValue <= 100000 Then
                                            Me.mobjVolume.SetValue = sngValue
                                        End If
                                        RaiseEvent VolumeChanged()
                                    End If
                                End If
                            End If

                            ' Keeping only what follows the last "}" drops the frames just parsed
                            ' while keeping a partial frame for the next pass.
                            If strData.LastIndexOf("}") >= 0 Then
                                strData = strData.Substring(strData.LastIndexOf("}") + 1)
                            End If
                            If strBrakedData.LastIndexOf("}") >= 0 Then
                                strBrakedData = strBrakedData.Substring(strBrakedData.LastIndexOf("}") + 1)
                            End If


                            ' A partial frame that never closes would grow without end, so either
                            ' buffer is dropped once it exceeds 50 chars.
                            If strData.Length > 50 Then
                                strData = ""
                            End If
                            If strBrakedData.Length > 50 Then
                                strBrakedData = ""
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
    ''' This test does its work only when the port is already open; otherwise it returns with bolOK
    ''' False and no error set. Each step needs the previous reply, and the first missing reply sets
    ''' ErrorType and ErrorText. Every Exit Sub still passes through the Finally.
    ''' </summary>
    Friend Sub Pii_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As ILocationChanged.ErrorType, ByRef ErrorText As String) Handles MyBase.OverlayTest
        Dim bolVersion5 As Boolean = False
        Try
            Try
                bolOK = False
                If mobjPort.IsOpen = True Then
                    'initial open is for verifying that the overlay is plugged in
                    mobjPort.Close()
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(200)
                    ' The port is reconfigured while closed: 57600 baud, 8 data bits, no parity,
                    ' one stop bit, XON/XOFF, and DTR and RTS on. The buffer time is reloaded
                    ' before any reply is read.
                    mintBufferTime = Val(GetRegValue("BufferTime", "50"))
                    mobjPort.BaudRate = 57600
                    mobjPort.DataBits = 8
                    mobjPort.DiscardNull = False
                    mobjPort.DtrEnable = True
                    mobjPort.Handshake = Handshake.XOnXOff
                    mobjPort.Parity = Parity.None
                    mobjPort.ReadBufferSize = 1024
                    mobjPort.ReadTimeout = 1500
                    mobjPort.WriteTimeout = 2000
                    mobjPort.ReceivedBytesThreshold = 1
                    mobjPort.RtsEnable = True
                    mobjPort.NewLine = "Q"
                    mobjPort.StopBits = StopBits.One
                    ' The binary frames in LocationQuery use the same Encoding.Default, so byte
                    ' values pass through the port and back unchanged.
                    mobjPort.Encoding = System.Text.Encoding.Default
                    mobjPort.Open()
                    System.Windows.Forms.Application.DoEvents()

                    Dim strTemp As String
                    Dim strTemp2 As String = ""
                    If mobjPort.IsOpen = True Then
                        ' Anything the unit sent before the handshake is read and discarded.
                        strTemp = mobjPort.ReadExisting()

                        mobjPort.ReceivedBytesThreshold = 7
                        'STOP REPORTING LOCATION, HERE JUST GET THE VERSION

                        Me.SendCommData("}5}")
                        strTemp = ""


                        ' The "{S" reply must hold at least 7 chars including "GOB", and seven
                        ' chars are taken from there. Its sixth char must sort from "k" to "z".
                        ' Otherwise the version is cleared and the test ends without setting an
                        ' error.
                        Me.SendCommData("{S", True, strTemp)

                        If strTemp.Length >= 7 Then
                            If strTemp.IndexOf("GOB") >= 0 Then
                                Me.mstrVersion = strTemp.Substring(strTemp.IndexOf("GOB"), 7)
                                If Me.mstrVersion.Substring(5, 1) < "k" Or Me.mstrVersion.Substring(5, 1) > "z" Then
                                    Me.mstrVersion = ""
                                    Exit Sub
                                Else
                                    ' The seventh char is replaced by its ASCII code as two
                                    ' digits, so "GOB50kA" becomes "GOB50k65". Its last two digits
                                    ' later give the capability mask.
                                    Me.mstrVersion = Me.mstrVersion.Substring(0, 6) & Asc(Me.mstrVersion.Substring(6)).ToString("00")
                                End If

                                ' Units whose fourth version char is "5" get "{zs}" and "}58}" and
                                ' are then asked "{zm}". A reply containing "{zm1}" fails the test
                                ' as manual mode. bolVersion5 makes the Finally send "{zt}" on
                                ' every exit after this point.
                                If Me.mstrVersion.Substring(3, 1) = "5" Then
                                    bolVersion5 = True
                                    Me.SendCommData("{zs}")
                                    Me.SendCommData("}58}")

                                    'Version 5 only
                                    Dim strTempM As String = ""
                                    If Me.SendCommData("{zm}", True, strTempM) Then
                                        If strTempM.Contains("{zm1}") = True Then

                                            'TRYING TO WRITE TO A RUNNING PII MANUAL MODE
                                            ErrorType = ILocationChanged.ErrorType.Status
                                            ErrorText = "Overlay in manual mode"
                                            Me.mstrVersion = ""
                                            Exit Sub
                                        End If

                                    End If
                                End If



                                'add internal comparable version
                                Me.CompareVersion = Me.mstrVersion
                                ' Each Capability bit set in the mask enables the matching sensor,
                                ' and each clear bit disables it. Any object left disabled ignores
                                ' the record and voltage handlers above.
                                Me.mintVersion = Val(Me.mstrVersion.Substring(Me.mstrVersion.Length - 2))
                                If (mintVersion And Capability.Volume) Then
                                    mobjVolume.SetEnabled = True
                                Else
                                    mobjVolume.SetEnabled = False
                                End If
                                If (mintVersion And Capability.Inclination) Then
                                    mobjInclination.SetEnabled = True
                                Else
                                    mobjInclination.SetEnabled = False
                                End If
                                If (mintVersion And Capability.Pressure) Then
                                    mobjGrout.SetEnabled = True
                                Else
                                    mobjGrout.SetEnabled = False
                                End If
                                If (mintVersion And Capability.Lateral) Then
                                    mobjLateral.SetEnabled = True
                                Else
                                    mobjLateral.SetEnabled = False
                                End If
                                mobjPort.ReceivedBytesThreshold = 1

                                'EVERYTHING IS FINE
                                'SEND SOME MORE ITEMS TO QUERY

                                mobjPort.BaseStream.Flush()

                                ' After bracket stripping, "{M" must yield exactly three digits,
                                ' the total number of slots. For example, "012" adds slots 0 to
                                ' 11. "{J" then lists font indices separated by ";", and "{K"
                                ' lists graphics; any entry that is not numeric is skipped.
                                Me.SendCommData("{M", True, strTemp2)

                                If strTemp2.Length >= 3 Then
                                    strTemp2 = RemoveBracketedData(strTemp2)
                                    'carriage return remain in the buffer, clear out
                                    If strTemp2.Length <> 3 Or Not IsNumeric(strTemp2) Then
                                        'there are not three digits, the input is not what is required
                                        Me.mstrVersion = ""
                                        Exit Sub
                                    End If
                                    Dim j As Integer = 0
                                    For j = 0 To Val(strTemp2) - 1
                                        mobjFonts.Add(New Font, j)
                                    Next

                                    mobjPort.BaseStream.Flush()
                                    Me.SendCommData("{J", True, strTemp2)
                                    If strTemp2.Length >= 2 Then
                                        strTemp2 = RemoveBracketedData(strTemp2)
                                        Dim strList As String()
                                        Dim i As Integer = 0
                                        strList = strTemp2.Split(";"c)
                                        For i = strList.GetLowerBound(0) To strList.GetUpperBound(0)
                                            If IsNumeric(strList(i)) = True Then
                                                mobjFonts(CInt(Val(strList(i)))).SetIsFont = True
                                                mobjFonts(CInt(Val(strList(i)))).SetIsGraphic = False
                                            End If
                                        Next

                                        mobjPort.BaseStream.Flush()
                                        Me.SendCommData("{K", True, strTemp2)
                                        If strTemp2.Length >= 2 Then
                                            strTemp2 = RemoveBracketedData(strTemp2)
                                            strList = strTemp2.Split(";"c)
                                            For i = strList.GetLowerBound(0) To strList.GetUpperBound(0)
                                                If IsNumeric(strList(i)) = True Then
                                                    mobjFonts(CInt(Val(strList(i)))).SetIsFont = False
                                                    mobjFonts(CInt(Val(strList(i)))).SetIsGraphic = True
                                                End If
                                            Next

                                            mobjPort.BaseStream.Flush()
                                            ' "{N" gives the active font index. Setting that font
                                            ' active lets the column and row queries below be
                                            ' stored on mobjFonts.ActiveFont.
                                            Me.SendCommData("{N", True, strTemp2)
                                            If strTemp2.Length >= 3 Then
                                                strTemp2 = RemoveBracketedData(strTemp2)

                                                If IsNumeric(strTemp2) = True Then
                                                    CType(mobjFonts(CInt(Val(strTemp2))), Font).SetActive = True
                                                End If

                                                'enumerate the columns of active font
                                                mobjPort.BaseStream.Flush()
                                                Me.SendCommData("{R", True, strTemp2)
                                                If strTemp2.Length >= 3 Then
                                                    strTemp2 = RemoveBracketedData(strTemp2)

                                                    If IsNumeric(strTemp2) = True Then
                                                        ' The digits are reversed before Val is applied, so
                                                        ' a reply of "120" becomes "021", which is 21
                                                        ' columns. Rows below are handled the same way.
                                                        strTemp2 = StrReverse(strTemp2)
                                                        Try
                                                            CType(mobjFonts.ActiveFont, Font).SetColumns() = CInt(Val(strTemp2))
                                                        Catch ex As Exception

                                                        End Try
                                                    End If

                                                    'enumerate the number of rows of active font
                                                    mobjPort.BaseStream.Flush()
                                                    Me.SendCommData("{T", True, strTemp2)
                                                    If strTemp2.Length >= 3 Then
                                                        strTemp2 = RemoveBracketedData(strTemp2)
                                                        If IsNumeric(strTemp2) = True Then
                                                            strTemp2 = StrReverse(strTemp2)
                                                            Try
                                                                If (mstrVersion.IndexOf("GOB40") >= 0 Or mstrVersion.IndexOf("GOB41") >= 0) Then
                                                                    'account for Modfied 1.50.45 in the way that the rows are reported
                                                                    'this is a problem caused by a version in the loadstar GOB library, it was corrected later
                                                                    CType(mobjFonts.ActiveFont, Font).SetRows() = CInt(Val(strTemp2) - 1)
                                                                Else
                                                                    CType(mobjFonts.ActiveFont, Font).SetRows() = CInt(Val(strTemp2))
                                                                End If
                                                            Catch ex As Exception

                                                            End Try
                                                        End If
                                                        mobjPort.BaseStream.Flush()
                                                        ' Once the font data is in, cached reverse and
                                                        ' sensor settings are pushed to the unit and "{Q" is
                                                        ' sent. The poll thread starts only after that, and
                                                        ' bolOK becomes True only on this path.
                                                        Me.Reverse = mbolReverse

                                                        VolumeRecordChanged()
                                                        VolumeChange()
                                                        PressureVoltageChanged()
                                                        PressureRecordChanged()
                                                        InclincationVoltageChanged()
                                                        InclincationRecordChanged()
                                                        Me.SendCommData("{Q")


                                                        'CREATE AND START THE SEPARATE THREAD
                                                        objQueryThread = New Thread(AddressOf LocationQuery)
                                                        objQueryThread.Start()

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
                ' Any exception in the sequence ends the test with ErrorType Other and the
                ' exception's message.
                ErrorType = ILocationChanged.ErrorType.Other
                ErrorText = ex.Message
                bolOK = False
            End Try
        Finally
            'IT WILL BE THAT THE pii IS IN ENGINEERING MODE WHEN THIS TEST IS PERFORMED

            If bolVersion5 = True Then
                Me.SendCommData("{zt}")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Order matters here. Stopping recording and clearing the display send commands, and
    ''' SendCommData refuses once mbolDisposing is set, so the flag comes after them; the flag then
    ''' lets LocationQuery's loop end. Each wait sleeps 1 ms per pass, and after 2000 passes Abort
    ''' is called on every further pass. The counter is shared, so time spent waiting on the query
    ''' thread counts toward the print thread's limit.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim lngCounter As Long = 0
        Try
            If Not mobjGrout Is Nothing Then
                mobjGrout.Record = False
            End If
            If Not mobjInclination Is Nothing Then
                mobjInclination.Record = False
            End If
            If Not mobjGrout() Is Nothing Then
                mobjVolume.Record = False
            End If

            Clear()
            mbolDisposing = True

            If IsNothing(objQueryThread) = False Then
                While objQueryThread.IsAlive = True
                    Application.DoEvents()
                    Thread.Sleep(1)
                    lngCounter = lngCounter + 1
                    If lngCounter >= 2000 Then
                        objQueryThread.Abort()
                    End If
                End While
            End If
            If IsNothing(objPrintThread) = False Then
                While objPrintThread.IsAlive = True
                    Application.DoEvents()
                    Thread.Sleep(1)
                    lngCounter = lngCounter + 1
                    If lngCounter >= 2000 Then
                        objPrintThread.Abort()
                    End If
                End While
            End If
        Catch ex As Exception

        Finally
            objQueryThread = Nothing
            objPrintThread = Nothing
            MyBase.Dispose(disposing)

        End Try
    End Sub
    ''' <summary>
    ''' Selects the font on the unit with "{F" and a three-digit index, so 7 is sent as "{F007". It
    ''' then re-reads columns and rows with the same digit reversal as the overlay test, and stores
    ''' the row count as reported.
    ''' </summary>
    Private Sub ActiveFontChanged(ByVal Index As Integer) Handles mobjFonts.ActiveChanged
        Dim strData As String = ""
        Try
            If mbolDisposing = False Then
                Me.SendCommData("{F" & Index.ToString("000"))
                'enumerate the columns of active font
                strData = ""
                Me.mobjPort.BaseStream.Flush()
                Me.SendCommData("{R", True, strData)
                If strData.Length >= 3 Then

                    strData = RemoveBracketedData(strData)
                    If IsNumeric(strData) = True Then
                        strData = StrReverse(strData)
                        Try
                            CType(mobjFonts.ActiveFont, Font).SetColumns() = CInt(Val(strData))
                        Catch ex As Exception

                        End Try
                    End If

                    'enumerate the number of rows of active font
                    strData = ""
                    Me.mobjPort.BaseStream.Flush()
                    Me.SendCommData("{T", True, strData)
                    If strData.Length >= 3 Then
                        strData = RemoveBracketedData(strData)
                        If IsNumeric(strData) = True Then
                            strData = StrReverse(strData)
                            Try
                                CType(mobjFonts.ActiveFont, Font).SetRows() = CInt(Val(strData))
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        Finally

        End Try
    End Sub
    ''' <summary>
    ''' The two statics keep one location per mode across calls: sngLast for normal mode and
    ''' sngReceived for lateral mode, both starting at 0. Entering lateral saves the current
    ''' location, sends "}me}}ml}" and restores the lateral one, and leaving does the reverse with
    ''' "}mm}}md}". Both values are clamped to ±9999.9. After 150 ms, the location row is redrawn.
    ''' </summary>
    Private Sub LateralChanged() Handles mobjLateral.LateralChanged
        'ALTERNATING BETWEEN FEET AND METERS, THERE MAY BE A ERRORS FROM CONVERSION
        'IF THE LOCATION IS +/- 9999.9

        Static sngLast As Single = 0
        Static sngReceived As Single = 0
        Try
            If Me.mobjLateral.Enabled = True And Not mbolDisposing Then
                If Me.mobjLateral.Value = True Then
                    sngLast = msngLocation
                    If sngLast < -9999.9 Then
                        sngLast = -9999.9
                    ElseIf sngLast > 9999.9 Then
                        sngLast = 9999.9
                    End If
                    'MUST CONTROL THE MIN AND MAX POSITION BECAUSE THE LOCATION WOULD BE MIRRORED
                    Me.SendCommData("}me}}ml}")

                    If sngReceived < -9999.9 Then
                        sngReceived = -9999.9
                    ElseIf sngReceived > 9999.9 Then
                        sngReceived = 9999.9
                    End If
                    msngLocation = sngReceived
                Else
                    sngReceived = msngLocation
                    If sngReceived < -9999.9 Then
                        sngReceived = -9999.9
                    ElseIf sngReceived > 9999.9 Then
                        sngReceived = 9999.9
                    End If
                    Me.SendCommData("}mm}}md}")

                    If sngLast < -9999.9 Then
                        sngLast = -9999.9
                    ElseIf sngLast > 9999.9 Then
                        sngLast = 9999.9
                    End If
                    msngLocation = sngLast

                End If
                Application.DoEvents()
                Thread.Sleep(150)
                If Not IsNothing(mobjData) Then
                    If Not IsNothing(mobjData.Row(IDataRow.ValueType.Location)) Then
                        DataChanged(mobjData.Row(IDataRow.ValueType.Location).Index)
                    End If
                End If
            End If
        Catch exError As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' Takes the last raw inclination count as the new level point for the scaling in
    ''' LocationQuery.
    ''' </summary>
    Private Sub ZeroInclincation() Handles mobjInclination.ZeroInclination
        Me.msngResetInclinationValue = msngCurrentResetInclination
    End Sub
    ''' <summary>
    ''' Clear is attempted whenever a port object exists; SendCommData itself skips the send when
    ''' the port is closed or the object is disposing.
    ''' </summary>
    Public Overrides Sub Clear()
        Try
            If IsNothing(Me.mobjPort) = False Then
                Me.SendCommData("{AE}lc}")
                System.Threading.Thread.Sleep(0)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each move changes Row or Column by one, clears the display and redraws the page at the new
    ''' offset. Left, Right and Up follow the same pattern.
    ''' </summary>
    Public Overrides Sub Down()
        Try
            Row += 1
            Me.Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub Left()
        Try
            Column -= 1
            Me.Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The setter always stores the value and, unless disposing, sends "{P" with a sign and five
    ''' digits in tenths. For example, 12.34 is sent as "{P+00123" and -12.3 as "{P-00123". With
    ''' compensation 1.05 enabled, 12.6 is first divided to 12.0 and sent as "{P+00120". Only the
    ''' location row is then refreshed.
    ''' </summary>
    Public Overrides Property Location() As Single
        Get
            Return msngLocation
        End Get
        Set(ByVal value As Single)
            msngLocation = value
            If mbolDisposing = False Then


                Dim sngCompensatedValue As Single


                If Me.Compensation.Enabled = True Then
                    sngCompensatedValue = CSng((msngLocation / Me.Compensation.Value).ToString("0.0"))
                Else
                    sngCompensatedValue = msngLocation
                End If

                If msngLocation >= 0 Then
                    Me.SendCommData("{P+" & (sngCompensatedValue * 10).ToString("00000"))
                Else
                    Me.SendCommData("{P" & (sngCompensatedValue * 10).ToString("00000"))
                End If
                Refresh(IDataRow.ValueType.Location)
            End If
        End Set
    End Property
    ''' <summary>
    ''' This is the inverse of the Location setter, for readings from the unit. It multiplies by the
    ''' compensation value and rounds to one decimal, so 12.0 becomes 12.6. It stores the result and
    ''' raises LocationChanged only on change, and it never writes back to the unit.
    ''' </summary>
    Protected Friend WriteOnly Property SetLocation() As Single
        Set(ByVal Value As Single)
            'THE FOLLOWING LINES OF CODE ARE USED TO ADJUST THE UNIT TO COMPENSATE FOR 
            'A LOAD THAT HAS BEEN COMMUNICATED BACK FROM THE UNIT

            If Me.Compensation.Enabled = True Then
                Value = ToSingle((Me.Compensation.Value * Value).ToString("0.0"))
            End If

            If msngLocation <> Value And Not mbolDisposing Then
                msngLocation = Value
                RaiseEvent LocationChanged()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Print runs on objPrintThread with a Collection holding "TYPE" and "STARTROW". It takes one
    ''' of three paths: a title-only layout, the full page, or a single typed row on the current
    ''' page. The last two are preceded by the location line when that row is on the current page,
    ''' so the whole screen goes out in one SendCommData call.
    ''' </summary>
    Private Sub Print(ByVal objData As Object)
        Dim objRow As DataRow = Nothing
        Dim bolLocation As Boolean
        Dim bolPressure As Boolean
        Dim bolInclincation As Boolean
        Dim bolVolume As Boolean
        Dim bolClock As Boolean

        Dim strData As String = ""
        Dim strAbsoluteData As String = ""
        Dim enumType As IDataRow.ValueType = IDataRow.ValueType.Normal
        Dim intStart As Integer = 0
        bolPressure = False
        bolInclincation = False
        bolLocation = False
        bolVolume = False
        bolClock = False

        Try
            If mbolDisposing = False Then
                Try
                    If Not IsNothing(objData) Then
                        With CType(objData, Collection)
                            Try
                                ' A missing key leaves the defaults in place: Normal for the type
                                ' and 0 for the start row.
                                enumType = CInt(.Item("TYPE"))

                            Catch ex As Exception

                            End Try
                            Try
                                intStart = CInt(.Item("STARTROW"))
                            Catch exStart As Exception

                            End Try
                        End With
                        bolLocation = enumType = IDataRow.ValueType.Location
                        bolPressure = enumType = IDataRow.ValueType.Pressure
                        bolInclincation = enumType = IDataRow.ValueType.Inclination
                        bolVolume = enumType = IDataRow.ValueType.Volume
                        bolClock = enumType = IDataRow.ValueType.RealTimeClock
                    End If
                Catch ex As System.Exception

                End Try

                Dim i As Integer = 1


                ' The title path is taken only for a Normal refresh under the TitleOnly style. It
                ' exits early, so no location line is added.
                If (MyBase.Style And OverlayStyle.TitleOnly) = OverlayStyle.TitleOnly And (bolLocation = False And bolPressure = False And bolInclincation = False And bolVolume = False And bolClock = False) Then
                    Dim strText As String = ""
                    Dim strAbsValue As String = ""
                    Dim intRow As Integer = 0
                    Dim intCol As Integer = 0


                    ' Refresh does nothing while HoldRefresh is True, so any refresh triggered by
                    ' adding or removing the temporary row that formats the title is skipped.
                    Me.HoldRefresh = True
                    objRow = mobjData.Add(mobjTitle.Text)
                    strData = objRow.DisplayableData(False)
                    mobjData.Remove(objRow)
                    Me.HoldRefresh = False

                    Select Case True
                        Case ((mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle)
                            ' "A" & vbCrLf & "B" splits into two with upper bound 1. With
                            ' Middle and 16 rows, the title then starts at row 8 - 1 = 7.
                            intRow = CInt(CType(mobjFonts.ActiveFont, Font).Rows / 2 - strData.Split(New String() {vbCrLf}, System.StringSplitOptions.None).GetUpperBound(0))
                        ' Bottom places the last line on the last row. For example, with 16 rows
                        ' and two lines, intRow is 16 - 1 - 1 = 14, so the lines go on rows 14 and
                        ' 15.
                        Case ((mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom)
                            intRow = CType(mobjFonts.ActiveFont, Font).Rows - 1 - strData.Split(New String() {vbCrLf}, System.StringSplitOptions.None).GetUpperBound(0)
                    End Select

                    ' Top, or no vertical flag, keeps row 0.
                    If intRow < 0 Then intRow = 0
                    Select Case True
                        ' Center uses half the column count and Right uses the full count, so 40
                        ' columns gives 20 or 40. Positions are then adjusted per line below.
                        Case ((mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center)
                            intCol = CType(mobjFonts.ActiveFont, Font).Columns / 2
                        Case ((Me.mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right)
                            intCol = CType(mobjFonts.ActiveFont, Font).Columns
                    End Select
                    If intCol < 0 Then intCol = 0

                    i = 0
                    For Each strText In strData.Split(New String() {vbCrLf}, System.StringSplitOptions.None)
                        'this code was originally created for centered aligned titles
                        'it will change the code to align left without modifying the code
                        'line the text to be aligned to the center when intCol is greater than 0


                        If intCol > 0 Then
                            ' Each line becomes "{C", a two-digit column, a two-digit row, then
                            ' the text. With Center, column 20, "HELLO" and row 7, CInt(20 - 2.5)
                            ' rounds 17.5 to 18, giving "{C1807HELLO". With Right at 40 columns,
                            ' the same line starts at column 35.
                            Select Case True
                                Case ((Me.mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center)
                                    strAbsoluteData = strAbsoluteData & "{C" & CInt(intCol - (strText.Length / 2)).ToString("00") & (intRow + i).ToString("00") & strText
                                Case ((Me.mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right)
                                    strAbsoluteData = strAbsoluteData & "{C" & (intCol - strText.Length).ToString("00") & (intRow + i).ToString("00") & strText
                                Case Else
                                    strAbsoluteData = strAbsoluteData & "{C" & intCol.ToString("00") & (intRow + i).ToString("00") & strText
                            End Select
                        Else
                            strAbsoluteData = strAbsoluteData & "{C00" & (intRow + i).ToString("00") & strText
                        End If

                        i = i + 1
                    Next
                    SendCommData(strAbsoluteData)


                    Exit Sub
                ElseIf (bolLocation = False And bolPressure = False And bolInclincation = False And bolVolume = False And bolClock = False) Then
                    ' Each CRLF in the page text is replaced by a "{C" position for the next row
                    ' at the same column. For example, column 2, start row 3 and "A" & vbCrLf &
                    ' "B" give "{C0203A{C0204B".
                    intStart = mintRow

                    strData = mobjData.PageData(intStart, mobjPages.Page, Me.mobjPages.SetCount)

                    strData = "{C" & Me.mintColumn.ToString("00") & intStart.ToString("00") & strData
                    While strData.IndexOf(vbCrLf) >= 0
                        strAbsoluteData = strData.Substring(0, strData.IndexOf(vbCrLf)) & "{C" & Me.mintColumn.ToString("00") & (intStart + i).ToString("00") & strData.Substring(strData.IndexOf(vbCrLf) + vbCrLf.Length)
                        strData = strAbsoluteData
                        i = i + 1
                    End While

                ElseIf Not IsNothing(mobjData.Row(enumType)) Then
                    ' The target row's screen line is found by counting the lines of the rows
                    ' before it: each row adds one, plus its extra CRLF lines, and empty rows add
                    ' none. For example, with start 0 and preceding rows "X" and "Y" & vbCrLf &
                    ' "Z", the target is drawn at row 3.
                    If mobjData.Row(enumType).Page = Me.mobjPages.Page Then

                        i = intStart
                        For Each objRow In mobjData
                            If objRow.DataType = enumType Then
                                strAbsoluteData = objRow.ColorString & "{C" & Me.mintColumn.ToString("00") & i.ToString("00") & objRow.DisplayableData(False)
                                Exit For
                            Else
                                If objRow.DisplayableData(False).IndexOf(vbCrLf) >= 0 Then
                                    i = i + (objRow.DisplayableData(False).Split(New String() {vbCrLf}, System.StringSplitOptions.None).GetLength(0) - 1)
                                ElseIf String.IsNullOrEmpty(objRow.DisplayableData(False)) Then
                                    i = i - 1
                                End If
                            End If
                            i = i + 1
                        Next

                    End If
                End If
                ' The location line is built from fixed framing commands, an optional unit label
                ' that depends on lateral mode, and the location as "0000.0". It is placed before
                ' any row data so that both go out in one write.
                If Not IsNothing(mobjData.Row(IDataRow.ValueType.Location)) Then
                    If mobjData.Row(IDataRow.ValueType.Location).Page = Me.mobjPages.Page Then
                        strData = "}lc}}ls" & Chr(128) & "}}ld"
                        If mobjData.Row(IDataRow.ValueType.Location).ShowDynamicLabels = True Then
                            If Units = UnitTypes.English Then
                                If mobjLateral.Value = True Then
                                    strData = strData & "Lat Feet: "
                                Else
                                    strData = strData & "Feet: "
                                End If
                            ElseIf Units = UnitTypes.Metric Then
                                If mobjLateral.Value = True Then
                                    strData = strData & "Lat Meters: "
                                Else
                                    strData = strData & "Meters: "
                                End If
                            End If
                        End If
                        strData = strData & Me.Location.ToString("0000.0") & " }"

                    End If
                End If
                strAbsoluteData = strData & strAbsoluteData
                SendCommData(strAbsoluteData)


            End If
        Catch ex As Threading.ThreadAbortException
            System.Threading.Thread.ResetAbort()
        Catch ex As System.Exception
            ' Any other error resets the handshake by switching it to None and back to XOnXOff.
            If IsNothing(Me.mobjPort) = False Then
                Me.mobjPort.Handshake = IO.Ports.Handshake.None
                Me.mobjPort.Handshake = IO.Ports.Handshake.XOnXOff
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The lock serializes callers of this instance. Each call waits for the previous print thread
    ''' to end, aborting it after 2000 one-millisecond waits, and then starts a new Print thread
    ''' with the type and mintRow. With Syncronize, it also waits for that thread and for the port's
    ''' output buffer to empty. While HoldRefresh is set or the object is disposing, nothing
    ''' happens.
    ''' </summary>
    Public Overloads Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Static objPadlock As New Object
        Dim intStart As Integer
        Dim lngCount As Long = 0
        Dim objData As Collection

        Dim strData As String

        Try
            If Me.HoldRefresh = False And mbolDisposing = False Then
                SyncLock objPadlock
                    Try
                        ' On the first call, the thread is created but not started. IsAlive is
                        ' then False, so the wait loop is skipped.
                        If IsNothing(objPrintThread) Then
                            objPrintThread = New Thread(AddressOf Me.Print)
                        End If
                        lngCount = 0
                        While objPrintThread.IsAlive = True
                            Application.DoEvents()
                            Thread.Sleep(1)
                            lngCount = lngCount + 1
                            If lngCount >= 2000 Then
                                objPrintThread.Abort()
                                lngCount = 0
                            End If
                        End While
                        objPrintThread = Nothing
                        objPrintThread = New Thread(AddressOf Me.Print)
                        objData = New Collection
                        objData.Add(TypeOnly, "TYPE")
                        intStart = mintRow
                        strData = mobjData.PageData(intStart, mobjPages.Page, Me.mobjPages.SetCount)

                        objData.Add(intStart, "STARTROW")
                        objPrintThread.Start(objData)

                        'THIS LOOP WILL CAUSE A SYNCRONOUS PACK
                        'BECAUSE OF THIS THE ASYNCHONOUS REFRESH MAY GET OUT OF STEP
                        'THIS IS NECCESARRY BECAUSE OF THE THREADED POSTING OF THIS METHOD
                        'THIS WILL HOLD UP FOR A SHORT MOMENT ALL COMMANDS SENT TO THE PRINT METHOD
                        If Syncronize = True Then
                            lngCount = 0
                            While objPrintThread.IsAlive = True
                                Application.DoEvents()
                                Thread.Sleep(1)
                                lngCount = lngCount + 1
                                If lngCount >= 2000 Then
                                    objPrintThread.Abort()
                                    lngCount = 0
                                End If
                            End While
                            Do
                                Application.DoEvents()
                                Thread.Sleep(1)
                            Loop While mobjPort.BytesToWrite > 0
                        End If
                    Catch ex As Exception

                    Finally

                    End Try

                End SyncLock
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub Right()
        Try

            Column += 1
            Me.Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub Up()
        Try
            Row -= 1
            Me.Clear()
            Refresh()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The mode is only stored here; nothing is sent to the unit.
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
    ''' The level is sent as a single char after "{X" only when it changes, and the default is 132.
    ''' WhitenessLevel uses "{W" the same way, with a default of 93.
    ''' </summary>
    Public Overrides Property BlacknessLevel() As Integer
        Get
            Return mintBlack
        End Get
        Set(ByVal value As Integer)
            Try
                If mintBlack <> value And mbolDisposing = False Then
                    mintBlack = value
                    Me.SendCommData("{X" & Chr(mintBlack))
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property
    Public Overrides Property WhitenessLevel() As Integer
        Get
            Return mintWhite
        End Get
        Set(ByVal value As Integer)
            Try
                If mintWhite <> value And mbolDisposing = False Then
                    mintWhite = value
                    Me.SendCommData("{W" & Chr(mintWhite))
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Unlike the level setters, this sends "{EE" or "{ED" on every assignment, even when the value
    ''' is unchanged. The resend paths therefore only need to assign the cached flag.
    ''' </summary>
    Public Overrides Property Reverse() As Boolean
        Get
            Return mbolReverse
        End Get
        Set(ByVal Value As Boolean)
            Try
                If mbolDisposing = False Then
                    mbolReverse = Value
                    If mbolReverse = True Then
                        SendCommData("{EE")
                    Else
                        SendCommData("{ED")
                    End If
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property
End Class
