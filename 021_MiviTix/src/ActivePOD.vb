' ActivePOD drives an overlay device on a serial port. OverlayTest reopens the port and runs a
' fixed series of queries to learn the version, fonts, graphics, active font and its size. It then
' sends {Q and starts LocationQuery on a background thread, which keeps parsing location readings
' and pushes them through SetLocation, which raises LocationChanged. Display changes go through
' Refresh, which starts Print on its own thread; Print builds cursor-positioned command strings
' and writes them with SendCommData. SendCommData and the poller share the port under SyncLock Me,
' and mbolDisposing, set in Dispose, stops the poller and makes most members do nothing.
Option Explicit On
Imports System.IO.Ports
Imports System.Threading
Imports System.Text
''' <summary>
''' Exposes the class to COM with ILocationChanged as its event source interface, so COM clients
''' receive LocationChanged and CarrierLost as connection-point events.
''' </summary>
<Runtime.InteropServices.ComSourceInterfaces(GetType(ILocationChanged)), _
    Runtime.InteropServices.Guid("0DCBA3AE-708C-4420-B462-4A00F238D776"), Runtime.InteropServices.ComVisible(True)> _
Public Class ActivePOD
    Inherits GOB
    ''' <summary>
    ''' Values are distinct powers of two, so members can be combined with Or and tested with And as
    ''' bit flags.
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
    End Enum
    Public Event LocationChanged As LocationChangedDelegate
    Public Event CarrierLost As CarrierLostDelegate
    ''' <summary>
    ''' The starting value differs from any normal reading, so the first Location or SetLocation
    ''' assignment passes the inequality check and raises LocationChanged.
    ''' </summary>
    Private msngLocation As Single = -999999
    Private msngCurrentResetInclination As Single = 0
    ''' <summary>
    ''' Serves both as a wait in milliseconds and as a per-call byte cap in GetCommData. OverlayTest
    ''' replaces it with GenFuncs.GetRegValue("BufferTime", "100") before sending its first command.
    ''' </summary>
    Private mintBufferTime As Integer = 50
    ''' <summary>
    ''' The level setters send a command only when a new value differs from the stored one, so
    ''' assigning this starting value sends nothing.
    ''' </summary>
    Private mintWhite As Integer = 93
    Private mintBlack As Integer = 132
    Private mbolReverse As Boolean = False
    Private menuMode As IGOB.OverlayMode = IGOB.OverlayMode.Font
    ''' <summary>
    ''' Started only by a successful OverlayTest and left running until Dispose sets mbolDisposing;
    ''' objPrintThread below is replaced on every Refresh.
    ''' </summary>
    Private objQueryThread As Threading.Thread = Nothing
    Private objPrintThread As Threading.Thread = Nothing

    ''' <summary>
    ''' Runs until mbolDisposing is set. Each pass reads at most 21 characters without delay and
    ''' keeps only the newest complete reading. Exceptions inside a pass are swallowed, so one bad
    ''' frame or a port error does not end the polling.
    ''' </summary>
    Private Sub LocationQuery()
        Dim strCurrentCommData As String
        Dim strData As String = ""
        strCurrentCommData = ""
        Try
            Do While mbolDisposing = False
                Try
                    If IsNothing(mobjPort) = False Then
                        If mobjPort.IsOpen = True Then
                            Dim strCommData As String = ""
                            ' This is the same lock SendCommData holds while it writes a command
                            ' and reads its reply, so the poller cannot take bytes that belong to
                            ' a reply.
                            SyncLock Me
                                strData += GetCommData(strCommData, False)
                            End SyncLock
                            ' A parallel buffer of the raw bytes, NULs included, is trimmed with
                            ' the same rules as strData.
                            strCurrentCommData += strCommData
                            ' Signed devices send six-character frames: a sign and five digits in
                            ' tenths. For example "+01234" gives Val 1234, which becomes 123.4,
                            ' and "-00050" gives -5.0.
                            If NegativeLocation = True Then
                                If strData.Length >= 6 Then
                                    Dim intPosSignPosition As Integer
                                    Dim intNegSignPosition As Integer

                                    ' LastIndexOf finds the newest sign. A sign is only usable
                                    ' when five more characters follow it.
                                    intPosSignPosition = strData.LastIndexOf("+")
                                    intNegSignPosition = strData.LastIndexOf("-")

                                    ' The later sign wins when its frame is complete; otherwise
                                    ' the earlier complete one is used. With "+01234-00", pos=0
                                    ' and neg=6; the "-" frame is incomplete (12 > 9), so the
                                    ' third branch reads 123.4 and keeps "-00" for the next pass.
                                    If intPosSignPosition + 6 <= strData.Length And intPosSignPosition > intNegSignPosition Then
                                        SetLocation = Convert.ToSingle(Val(strData.Substring(intPosSignPosition, 6))) / 10
                                        ' Everything up to and including the consumed frame is
                                        ' dropped, and the rest starts the next frame.
                                        strData = strData.Substring(intPosSignPosition + 6)
                                        strCurrentCommData = strCurrentCommData.Substring(strCurrentCommData.LastIndexOf("+") + 6)
                                    ElseIf intNegSignPosition + 6 <= strData.Length And intNegSignPosition > intPosSignPosition Then
                                        SetLocation = Convert.ToSingle(Val(strData.Substring(intNegSignPosition, 6))) / 10
                                        strData = strData.Substring(intNegSignPosition + 6)
                                        strCurrentCommData = strCurrentCommData.Substring(strCurrentCommData.LastIndexOf("-") + 6)
                                    ElseIf intPosSignPosition >= 0 And intPosSignPosition + 6 <= strData.Length Then
                                        SetLocation = Convert.ToSingle(Val(strData.Substring(intPosSignPosition, 6))) / 10
                                        strData = strData.Substring(intPosSignPosition + 6)
                                        strCurrentCommData = strCurrentCommData.Substring(strCurrentCommData.LastIndexOf("+") + 6)
                                    ElseIf intNegSignPosition >= 0 And intNegSignPosition + 6 <= strData.Length Then
                                        SetLocation = Convert.ToSingle(Val(strData.Substring(intNegSignPosition, 6))) / 10
                                        strData = strData.Substring(intNegSignPosition + 6)
                                        strCurrentCommData = strCurrentCommData.Substring(strCurrentCommData.LastIndexOf("-") + 6)
                                    End If
                                End If
                            Else
                                ' Unsigned devices send five-digit frames in tenths, taken as
                                ' aligned from the start of the buffer. For "001230045612", length
                                ' 12 Mod 5 = 2, so "00456" is read (45.6) and "12" is kept as the
                                ' partial next frame.
                                If strData.Length >= 5 Then
                                    SetLocation = Val(strData.Substring(strData.Length - (strData.Length Mod 5) - 5, 5)) / 10
                                    strData = strData.Substring(strData.Length - (strData.Length Mod 5))
                                    strCurrentCommData = strCurrentCommData.Substring(strCurrentCommData.Length - (strCurrentCommData.Length Mod 5))
                                End If
                            End If
                            ' Both buffers are cleared once they pass 50 characters, which drops
                            ' accumulated garbage that never formed a usable frame.
                            If strData.Length > 50 Then strData = ""
                            If strCurrentCommData.Length > 50 Then strCurrentCommData = ""
                            System.Threading.Thread.Sleep(10)
                        End If
                    End If
                Catch herr As Exception

                End Try
            Loop
        Catch herr As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Strips brace-delimited segments from a reply: text up to a stray "}" is dropped, text from
    ''' an unclosed "{" onward is dropped, and each complete {…} is removed. Every branch removes at
    ''' least one brace, so the loop ends. For example, "x}012{S" becomes "012{S" and then "012",
    ''' and "{M}012" becomes "012".
    ''' </summary>
    Private Function RemoveBracketedData(ByVal Data As String) As String
        Try
            Do Until Data.IndexOf("{") < 0 And Data.IndexOf("}") < 0
                If (Data.IndexOf("}") < Data.IndexOf("{") Or Data.IndexOf("{") < 0) And Data.IndexOf("}") >= 0 Then
                    Data = Data.Substring(Data.IndexOf("}") + 1)
                ElseIf Data.IndexOf("{") >= 0 And Data.IndexOf("}") < 0 Then
                    Data = Data.Substring(0, Data.IndexOf("{"))
                ElseIf Data.IndexOf("{") < Data.IndexOf("}") Then
                    ' Replace removes every occurrence of that bracketed text, not only the first.
                    Data = Data.Replace(Data.Substring(Data.IndexOf("{"), Data.IndexOf("}") - Data.IndexOf("{") + 1), "")
                End If
            Loop
            Return Data
        Catch herr As Exception
            ' On an exception the partly stripped string is returned as it stands.
            Return Data
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns the bytes read with NULs removed, and puts the unfiltered string in RawData. It
    ''' returns "" when the port is missing or closed, during disposal, or on any exception.
    ''' </summary>
    Private Function GetCommData(Optional ByRef RawData As String = "", Optional ByVal bolDelay As Boolean = True) As String
        Dim strReturn As String = ""
        Dim i As Integer = 0

        Try
            If IsNothing(mobjPort) = False And mbolDisposing = False Then
                If mobjPort.IsOpen = True Then
                    ' The first wait gives a reply still in transit time to arrive before
                    ' BytesToRead is checked; with no bytes waiting, the loop would not run and
                    ' the call would return "".
                    If bolDelay = True Then
                        System.Windows.Forms.Application.DoEvents()
                        System.Threading.Thread.Sleep(mintBufferTime)
                    End If
                    i = 0
                    ' At most mintBufferTime + 1 characters per call, and without bolDelay at
                    ' most 21. With bolDelay each byte is followed by a message pump and a wait
                    ' of mintBufferTime ms.
                    Do While mobjPort.BytesToRead > 0
                        ' Each byte is turned into a character with Chr, so the port's Encoding
                        ' setting does not apply here.
                        strReturn += Chr(mobjPort.ReadByte())
                        If bolDelay = True Then
                            System.Windows.Forms.Application.DoEvents()
                            System.Threading.Thread.Sleep(mintBufferTime)
                        End If
                        i = i + 1
                        If i > mintBufferTime Or (bolDelay = False And strReturn.Length > 20) Then Exit Do
                    Loop
                    RawData = strReturn

                    ' Only the return value loses NULs; RawData keeps them, which is why
                    ' LocationQuery's raw buffer can differ in length from strData.
                    strReturn = strReturn.Replace(Chr(0), "")
                End If
            End If

            Return strReturn
        Catch herr As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns True once the whole string is written while the port is open; True says nothing
    ''' about whether the device replied.
    ''' </summary>
    Private Function SendCommData(ByVal Data As String, Optional ByVal bolReturnValue As Boolean = False, Optional ByRef strReturnValue As String = "") As Boolean
        Dim bolReturn As Boolean = False

        Try
            If IsNothing(mobjPort) = False And mbolDisposing = False Then
                If mobjPort.IsOpen = True Then
                    SyncLock Me
                        ' Pending input is drained first, so a reply read afterwards belongs to
                        ' this command and not to earlier traffic.
                        Do While mobjPort.BytesToRead > 0
                            mobjPort.BaseStream.Flush()
                            mobjPort.ReadExisting()
                        Loop
                        ' Writes one character at a time. On a write timeout the handshake is set
                        ' to None and back to XOnXOff, and that character is retried once; a
                        ' second timeout reaches the outer Catch, returns False and leaves the
                        ' rest unsent.
                        Do While Data.Length > 0
                            Try
                                mobjPort.Write(Data.Substring(0, 1))
                                Data = Data.Substring(1)
                            Catch herr As TimeoutException
                                If IsNothing(mobjPort) = False Then
                                    mobjPort.Handshake = Handshake.None
                                    mobjPort.Handshake = Handshake.XOnXOff
                                End If
                                mobjPort.Write(Data.Substring(0, 1))
                                Data = Data.Substring(1)
                            End Try
                        Loop
                        ' The reply is read inside the lock, with the delayed per-byte read.
                        If bolReturnValue = True Then GetCommData(strReturnValue, True)
                    End SyncLock
                    bolReturn = True
                End If
            End If

            Return bolReturn
        Catch ex1 As Threading.ThreadAbortException
            System.Threading.Thread.ResetAbort()
            Return False
        Catch herr As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Compares the sixth character of mstrVersion as a string against "c".."z". After OverlayTest
    ''' that is the last character of the six-character version: for example "GOB01d" gives True and
    ''' "GOB01b" gives False. An empty version gives False.
    ''' </summary>
    Private Function XPOD() As Boolean
        If mstrVersion.Length >= 6 Then
            If mstrVersion.Substring(5, 1) >= "c" And mstrVersion.Substring(5, 1) <= "z" Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Runs on the port's event thread. CTS changes are ignored. After a 10 ms settle time,
    ''' CarrierLost is raised only for a CD change that leaves CD low while the port is open and the
    ''' object is not being disposed.
    ''' </summary>
    Private Sub PortPinChanged(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs) Handles mobjPort.PinChanged
        Try
            If e.EventType <> SerialPinChange.CtsChanged Then
                System.Threading.Thread.Sleep(10)
                If e.EventType = SerialPinChange.CDChanged Then
                    If mobjPort.IsOpen = True AndAlso mobjPort.CDHolding = False AndAlso mbolDisposing = False Then RaiseEvent CarrierLost()
                End If
            End If
        Catch herr As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Supplies live values to mobjData. For example, a location of 12.3 becomes "0012.3 " with its
    ''' trailing space, -5 becomes "-0005.0 ", and the clock uses the long time pattern "T". Any
    ''' other type gets "".
    ''' </summary>
    Private Sub DataRequest(ByRef strData As String, ByVal Type As IDataRow.ValueType) Handles mobjData.DataRequest
        Select Case Type
            Case IDataRow.ValueType.Location
                strData = Location.ToString("0000.0 ")
            Case IDataRow.ValueType.RealTimeClock
                strData = Now().ToString("T")
            Case Else
                strData = ""
        End Select
    End Sub
    Public Overrides Sub ReleaseObject()
        ' This class's disposal runs before the base release, so the screen is cleared and both
        ' threads are stopped first.
        Dispose()
        MyBase.ReleaseObject()
    End Sub
    Public Overrides ReadOnly Property Type() As IGOB.OverlayTypes
        Get
            Try
                ' PODActive is reported only while the port is open. If mobjPort is Nothing, the
                ' exception is caught and None is returned.
                If mobjPort.IsOpen = True Then
                    Return IGOB.OverlayTypes.PODActive
                Else
                    Return MyBase.Type
                End If
            Catch herr As Exception
                Return IGOB.OverlayTypes.None
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Does nothing and leaves bolOK False when the port is not already open. Otherwise it runs the
    ''' queries in order: {S, {M, {J, {K, {N, {R, {T. Each failure sets ErrorType and ErrorText,
    ''' clears mstrVersion (which also makes XPOD and NegativeLocation False) and returns with bolOK
    ''' False. Success ends with {Q and the start of the polling thread.
    ''' </summary>
    Friend Sub ActivePOD_OverlayTest(ByRef bolOK As Boolean, ByRef ErrorType As ILocationChanged.ErrorType, ByRef ErrorText As String) Handles MyClass.OverlayTest
        Dim strData As String = ""
        Dim i As Integer

        Try
            bolOK = False
            If mobjPort.IsOpen = True Then
                ' The port is closed, given 200 ms with messages pumped, then reconfigured with
                ' fixed settings and reopened.
                mobjPort.Close()
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(200)

                ' The buffer time must be loaded before the first SendCommData, because
                ' GetCommData uses it for both its waits and its byte cap.
                mintBufferTime = CInt(Val(GenFuncs.GetRegValue("BufferTime", "100")))

                mobjPort.BaudRate = 57600
                mobjPort.DataBits = 8
                mobjPort.DiscardNull = False
                mobjPort.DtrEnable = True
                mobjPort.Handshake = Handshake.XOnXOff
                mobjPort.Parity = Parity.None
                mobjPort.ReadBufferSize = 1024
                mobjPort.ReadTimeout = 1500
                mobjPort.WriteTimeout = 1500
                mobjPort.ReceivedBytesThreshold = 3
                mobjPort.RtsEnable = True
                mobjPort.StopBits = StopBits.One
                mobjPort.Encoding = Encoding.Default
                mobjPort.Open()

                System.Windows.Forms.Application.DoEvents()
                If mobjPort.IsOpen = True Then
                    mobjPort.ReceivedBytesThreshold = 6 ' make the received bytes to wait for threshold to be 6 to equal the length of the succesful transmission
                    'initialize communications with short form of POD status

                    mobjPort.BaseStream.Flush()
                    strData = ""

                    SendCommData("{S", True, strData)
                    ' The reply must be at least six characters and contain "GOB". The version is
                    ' the six characters starting there, for example "xxGOB01e" gives "GOB01e". If
                    ' fewer than six characters follow "GOB", Substring throws and the outer Catch
                    ' reports Other.
                    If strData.Length >= 6 AndAlso strData.IndexOf("GOB") >= 0 Then
                        mstrVersion = strData.Trim() 'get the overlay device version
                        mstrVersion = mstrVersion.Substring(mstrVersion.IndexOf("GOB"), 6)
                        ' Only a last character in "a".."j" is accepted. Combined with XPOD's
                        ' "c".."z" test, the XPOD branches apply only to "c".."j".
                        If mstrVersion.Substring(mstrVersion.Length - 1).ToString < "a" Or mstrVersion.Substring(mstrVersion.Length - 1).ToString > "j" Then
                            mstrVersion = ""
                            bolOK = False
                            Return
                        End If
                        mobjPort.ReceivedBytesThreshold = 1 ' set the received bytes to wait for threshold to be 1 now that we have successful communications established

                        ' On XPOD devices, {M must reduce to exactly three digits after braces are
                        ' stripped. For example "012" adds fonts keyed 0 to 11, and "000" adds
                        ' none. Other devices get a single font keyed -1.
                        If XPOD() = True Then ' make sure that the overlay is an xpod or newer
                            'get fonts installed in overlay
                            strData = ""
                            SendCommData("{M", True, strData)
                            If strData.Length >= 3 Then
                                strData = RemoveBracketedData(strData)
                                If strData.Length = 3 And IsNumeric(strData) = True Then
                                    For i = 0 To Val(strData) - 1
                                        Dim objFont As Font = New Font
                                        mobjFonts.Add(objFont, i)
                                        objFont = Nothing
                                    Next
                                Else
                                    ErrorType = ILocationChanged.ErrorType.TotalNumberFontsGraphics
                                    ErrorText = "Unable to retrieve total number of fonts installed in the overlay device."
                                    mstrVersion = ""
                                    Return
                                End If
                            Else
                                ErrorType = ILocationChanged.ErrorType.TotalNumberFontsGraphics
                                ErrorText = "Unable to retrieve total number of fonts installed in the overlay device."

                                mstrVersion = ""
                                Return
                            End If
                        Else
                            Dim objFont As Font = New Font
                            mobjFonts.Add(objFont, -1)
                            objFont = Nothing
                        End If

                        mobjPort.BaseStream.Flush()

                        If XPOD() = True Then ' make sure that the overlay is an xpod or newer
                            strData = ""
                            SendCommData("{J", True, strData)
                            If strData.Length >= 2 Then
                                strData = RemoveBracketedData(strData)
                                ' The {J reply is a list of indices separated by semicolons. Each
                                ' numeric entry marks that font as a font and not a graphic, and
                                ' non-numeric entries are skipped, so "0;1;5" marks fonts 0, 1 and
                                ' 5.
                                Dim strFontArray() As String = Split(strData, ";")

                                For i = strFontArray.GetLowerBound(0) To strFontArray.GetUpperBound(0)
                                    If IsNumeric(strFontArray(i)) Then
                                        mobjFonts(Val(strFontArray(i))).SetIsFont = True
                                        mobjFonts(Val(strFontArray(i))).SetIsGraphic = False
                                    End If
                                Next
                            Else
                                ErrorType = ILocationChanged.ErrorType.NumberofFonts
                                ErrorText = "Unable to retrieve number of fonts installed in the overlay device."

                                mstrVersion = ""
                                Return
                            End If
                        Else
                            mobjFonts(0).SetIsFont = True
                        End If

                        mobjPort.BaseStream.Flush()

                        If XPOD() = True Then ' make sure that the overlay is an xpod or newer
                            strData = ""
                            SendCommData("{K", True, strData)
                            If strData.Length >= 2 Then
                                strData = RemoveBracketedData(strData)
                                ' Uses the same list format as {J. Because this runs after {J, an
                                ' index that appears in both lists ends up marked as a graphic.
                                Dim strGraphicsArray() As String = Split(strData, ";")

                                For i = strGraphicsArray.GetLowerBound(0) To strGraphicsArray.GetUpperBound(0)
                                    If IsNumeric(strGraphicsArray(i)) Then
                                        mobjFonts(Val(strGraphicsArray(i))).SetIsFont = False
                                        mobjFonts(Val(strGraphicsArray(i))).SetIsGraphic = True
                                    End If
                                Next
                            Else
                                ErrorType = ILocationChanged.ErrorType.NumberofGraphics
                                ErrorText = "Unable to retrieve number of graphics installed in the overlay device."

                                mstrVersion = ""
                                Return
                            End If
                        End If

                        mobjPort.BaseStream.Flush()

                        'get current font
                        If XPOD() = True Then ' make sure that the overlay is an xpod or newer
                            strData = ""
                            SendCommData("{N", True, strData)
                            If strData.Length >= 3 Then
                                strData = RemoveBracketedData(strData)
                                ' A reply of three or more characters that is not numeric is
                                ' accepted without an error, and no font is marked active.
                                If IsNumeric(strData) = True Then mobjFonts(Val(strData)).SetActive = True
                            Else
                                ErrorType = ILocationChanged.ErrorType.CurrentFont
                                ErrorText = "Unable to retrieve current font installed in the overlay device."

                                mstrVersion = ""
                                Return
                            End If
                        Else
                            mobjFonts(0).SetActive = True
                        End If

                        mobjPort.BaseStream.Flush()

                        'get font columns
                        strData = ""
                        SendCommData("{R", True, strData)
                        If strData.Length >= 3 Then
                            strData = RemoveBracketedData(strData)
                            If IsNumeric(strData) = True Then
                                ' The digits are reversed before Val: a reply of "023" becomes
                                ' "320", which gives 320 columns. A failure to assign the value to
                                ' the active font is swallowed, and the test continues.
                                strData = StrReverse(strData)
                                Try
                                    CType(mobjFonts.ActiveFont, Font).SetColumns = Val(strData)
                                Catch herr As Exception

                                End Try
                            Else
                                ErrorType = ILocationChanged.ErrorType.TotalColumns
                                ErrorText = "Unable to retrieve the number of columns in the current font."

                                mstrVersion = ""
                                Return
                            End If
                        Else
                            ErrorType = ILocationChanged.ErrorType.TotalColumns
                            ErrorText = "Unable to retrieve the number of columns in the current font."

                            mstrVersion = ""
                            Return
                        End If

                        mobjPort.BaseStream.Flush()

                        'get font rows
                        strData = ""
                        SendCommData("{T", True, strData)
                        If strData.Length >= 3 Then
                            strData = RemoveBracketedData(strData)
                            If IsNumeric(strData) = True Then
                                ' Rows use the same reversal as columns, for example "61" becomes
                                ' "16".
                                strData = StrReverse(strData)
                                Try
                                    CType(mobjFonts.ActiveFont, Font).SetRows = Val(strData)
                                Catch herr As Exception

                                End Try
                            Else
                                ErrorType = ILocationChanged.ErrorType.TotalRows
                                ErrorText = "Unable to retrieve the number of rows in the current font."

                                mstrVersion = ""
                                Return
                            End If
                        Else
                            ErrorType = ILocationChanged.ErrorType.TotalRows
                            ErrorText = "Unable to retrieve the number of rows in the current font."

                            mstrVersion = ""
                            Return
                        End If

                        mobjPort.BaseStream.Flush()

                        ' {Q is sent without reading a reply. The polling thread is started only
                        ' here, so location tracking exists only after a successful test.
                        SendCommData("{Q")
                        objQueryThread = New Threading.Thread(AddressOf LocationQuery)
                        objQueryThread.Start()

                        bolOK = True
                    Else
                        ErrorType = ILocationChanged.ErrorType.Status
                        ErrorText = "Status not received."
                    End If
                Else
                    ErrorType = ILocationChanged.ErrorType.CommPortError
                    ErrorText = "Comm port not open."
                End If
            End If
        Catch herr As Exception
            ' Any unexpected exception, including a failed Open, is reported as Other with the
            ' exception's message.
            ErrorType = ILocationChanged.ErrorType.Other
            ErrorText = herr.Message

            bolOK = False
            Return
        End Try
    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim i As Long = 0
        Try
            ' Clear must run before mbolDisposing is set, because Clear and SendCommData do
            ' nothing once the flag is True.
            Clear()

            ' Setting the flag ends LocationQuery's loop at its next check.
            mbolDisposing = True

            If IsNothing(objQueryThread) = False Then
                ' Waits in 1 ms steps with messages pumped. The counter i is shared with the
                ' print-thread wait below, so once 2000 steps are used, Abort is called on every
                ' further step until each thread ends.
                Do While objQueryThread.IsAlive = True
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                    i += 1
                    If i >= 2000 Then objQueryThread.Abort()
                Loop
            End If
            If IsNothing(objPrintThread) = False Then
                Do While objPrintThread.IsAlive = True
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                    i += 1
                    If i >= 2000 Then objPrintThread.Abort()
                Loop
            End If

            Return
        Catch herr As Exception
            Return
        Finally
            ' The Finally clears the thread references and calls the base Dispose even if a wait
            ' throws.
            objQueryThread = Nothing
            objPrintThread = Nothing
            MyBase.Dispose(disposing)
        End Try
    End Sub
    ''' <summary>
    ''' Handles a change of active font in mobjFonts. It sends {F with a three-digit index, for
    ''' example 7 becomes "{F007", and then re-reads columns and rows with the same digit reversal
    ''' as OverlayTest. Rows are queried only when the columns reply had at least three characters.
    ''' </summary>
    Private Sub ActiveFontChanged(ByVal Index As Integer) Handles mobjFonts.ActiveChanged
        Dim strData As String = ""
        Try
            ' set the font
            If mbolDisposing = False Then
                SendCommData("{F" & Index.ToString("000"))

                ' get the font's width
                strData = ""
                mobjPort.BaseStream.Flush()
                SendCommData("{R", True, strData)
                If strData.Length >= 3 Then
                    strData = RemoveBracketedData(strData)
                    If IsNumeric(strData) = True Then
                        strData = StrReverse(strData)
                        Try
                            CType(mobjFonts.ActiveFont, Font).SetColumns = Val(strData)
                        Catch herr As Exception
                        End Try
                    End If

                    'get font's length
                    strData = ""
                    mobjPort.BaseStream.Flush()
                    SendCommData("{T", True, strData)
                    If strData.Length >= 3 Then
                        strData = RemoveBracketedData(strData)
                        If IsNumeric(strData) = True Then
                            strData = StrReverse(strData)
                            Try
                                CType(mobjFonts.ActiveFont, Font).SetRows = Val(strData)
                            Catch herr As Exception

                            End Try
                        End If
                    End If
                End If
            End If

            Return
        Catch herr As Exception
            Return
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Sends {AE with HoldRefresh raised, so any Refresh requested meanwhile is skipped. The whole
    ''' call is skipped if HoldRefresh is already set.
    ''' </summary>
    Public Overrides Sub Clear()
        Try
            If HoldRefresh = False And mbolDisposing = False Then
                HoldRefresh = True
                SendCommData("{AE")
                HoldRefresh = False
            End If
        Catch herr As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each move changes Row or Column by one, then clears the screen and redraws at the new
    ''' position. No bounds are checked here.
    ''' </summary>
    Public Overrides Sub Down()
        Try
            Row += 1
            Clear()
            Refresh()
        Catch herr As Exception

        End Try
    End Sub
    Public Overrides Sub Left()
        Try
            Column -= 1
            Clear()
            Refresh()
        Catch herr As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Signed location frames are used when the version's last character is in "c".."z". An empty
    ''' version makes Substring throw, which gives False.
    ''' </summary>
    Friend ReadOnly Property NegativeLocation() As Boolean
        Get
            Try
                Return mstrVersion.Substring(mstrVersion.Length - 1) >= "c" And mstrVersion.Substring(mstrVersion.Length - 1) <= "z"
            Catch herr As Exception
                Return False
            End Try
        End Get
    End Property
    ''' <summary>
    ''' A value equal to the stored one sends nothing. The stored value is the compensated one, so
    ''' assigning the last reading again does not resend it.
    ''' </summary>
    Public Overrides Property Location() As Single
        Get
            Return msngLocation
        End Get
        Set(ByVal Value As Single)
            If msngLocation <> Value And mbolDisposing = False Then
                Dim sngNewLocation As Single
                If Compensation.Enabled = True Then
                    ' Compensation divides the value before sending and rounds it to one decimal
                    ' through its string form. For example, 100 with a factor of 1.1 gives 90.909,
                    ' then 90.9, which sends "{P00909" and stores 1.1×90.9 = 99.99, rounded to
                    ' 100.0.
                    Dim sngAdjusted As Single = Value / Compensation.Value
                    sngNewLocation = sngAdjusted.ToString("0.0")
                Else
                    sngNewLocation = Value
                End If

                ' Both formats send five digits in tenths, for example 12.3 becomes "{P00123" on
                ' unsigned devices and "{P+00123" on signed ones. A negative value formats as
                ' "-00050", so signed frames are always six characters, matching what
                ' LocationQuery parses. Unsigned devices store the absolute value.
                If NegativeLocation = False Then
                    msngLocation = Math.Abs(sngNewLocation)
                    SendCommData("{P" & (msngLocation * 10).ToString("00000"))
                Else
                    msngLocation = sngNewLocation
                    If msngLocation >= 0 Then
                        SendCommData("{P" & "+" & (msngLocation * 10).ToString("00000"))
                    Else
                        SendCommData("{P" & (msngLocation * 10).ToString("00000"))
                    End If
                End If
                If Compensation.Enabled = True Then
                    msngLocation = Convert.ToSingle((Compensation.Value * msngLocation).ToString("0.0"))
                End If
                RaiseEvent LocationChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Called by the polling thread with device readings, so LocationChanged is raised on that
    ''' thread. Compensation multiplies here, the reverse of the Location setter; for example, 90.9
    ''' with a factor of 1.1 becomes 100.0.
    ''' </summary>
    Protected Friend WriteOnly Property SetLocation() As Single
        Set(ByVal value As Single)
            If Compensation.Enabled = True Then
                value = Convert.ToSingle((Compensation.Value * value).ToString("0.0"))
            End If
            If msngLocation <> value And mbolDisposing = False Then
                msngLocation = value
                RaiseEvent LocationChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Runs on objPrintThread. It takes TYPE and STARTROW from the Collection, and a missing key
    ''' keeps the default. It then builds one of three outputs: the title alone when the TitleOnly
    ''' style is set and no live value is requested, the whole current page, or a single Location or
    ''' RealTimeClock row.
    ''' </summary>
    Private Sub Print(ByVal objData As Object)
        Dim j As Integer = 1
        Dim rowData As DataRow = Nothing
        Dim startIndex As Integer = 1
        Dim strCommand As String = ""
        Dim strRowCommand As String = ""
        Dim typePrint As IDataRow.ValueType = IDataRow.ValueType.Normal
        Dim startRow As Integer = 0
        Dim bolPrintLocation As Boolean = False
        Dim bolPrintRTC As Boolean = False

        Try
            If mbolDisposing = True Then Exit Sub

            If IsNothing(objData) = False Then
                Try
                    With CType(objData, Collection)
                        Try
                            typePrint = .Item("TYPE")
                        Catch herr As Exception

                        End Try
                        Try
                            startRow = .Item("STARTROW")
                        Catch herr As Exception

                        End Try
                    End With

                    bolPrintLocation = (typePrint = IDataRow.ValueType.Location)
                    bolPrintRTC = (typePrint = IDataRow.ValueType.RealTimeClock)
                Catch herr As Exception

                End Try
            End If

            If (Style And IGOB.OverlayStyle.TitleOnly) = IGOB.OverlayStyle.TitleOnly _
            And bolPrintLocation = False And bolPrintRTC = False Then
                Dim strDisplay As String = ""
                Dim strCommand2 As String = ""
                Dim intStartRow As Integer = 0
                Dim intStartColumn As Integer = 0

                ' The title is added to mobjData only to obtain its DisplayableData, then removed.
                ' HoldRefresh blocks any Refresh requested during this step.
                HoldRefresh = True
                rowData = mobjData.Add(mobjTitle.Text)
                strCommand = rowData.DisplayableData
                mobjData.Remove(rowData)
                rowData = Nothing
                HoldRefresh = False

                ' Starts as the number of lines minus one. With 3 lines and 16 rows, Middle gives
                ' 8−2=6 and Bottom gives 15−2=13; any other position gives 0. Negative results are
                ' clamped to 0.
                intStartRow = strCommand.Split(Chr(13)).GetUpperBound(0)
                Select Case (mobjTitle.Position And ITitle.TextPosition.Middle) = ITitle.TextPosition.Middle
                    Case True
                        intStartRow = ((mobjFonts.ActiveFont.Rows / 2) - intStartRow)
                    Case False
                        If (mobjTitle.Position And ITitle.TextPosition.Bottom) = ITitle.TextPosition.Bottom Then intStartRow = (mobjFonts.ActiveFont.Rows - 1) - intStartRow Else intStartRow = 0
                End Select
                If intStartRow < 0 Then intStartRow = 0

                Select Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                    Case True
                        ' Center starts each line at Columns/2 minus half its length, and Right at
                        ' Columns minus its length. With 40 columns and "ABCD", that gives column
                        ' 18 or 36. The line is then sent as "{C" + two-digit column + two-digit
                        ' row + text.
                        intStartColumn = (mobjFonts.ActiveFont.Columns / 2)
                    Case Else
                        If (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right Then intStartColumn = mobjFonts.ActiveFont.Columns
                End Select
                If intStartColumn < 0 Then intStartColumn = 0

                j = 0

                For Each strDisplay In strCommand.Split(Chr(13))
                    If intStartColumn > 0 Then
                        Select Case (mobjTitle.Position And ITitle.TextPosition.Center) = ITitle.TextPosition.Center
                            Case True
                                strCommand2 += "{C" & CInt(intStartColumn - (strDisplay.Length / 2)).ToString("00") & (intStartRow + j).ToString("00") & strDisplay
                            Case Else
                                If (mobjTitle.Position And ITitle.TextPosition.Right) = ITitle.TextPosition.Right Then
                                    strCommand2 += "{C" & (intStartColumn - strDisplay.Length).ToString("00") & (intStartRow + j).ToString("00") & strDisplay
                                Else
                                    strCommand2 += "{C" & intStartColumn.ToString("00") & (intStartRow + j).ToString("00") & strDisplay
                                End If
                        End Select
                    Else
                        strCommand2 += "{C" & "00" & (intStartRow + j).ToString("00") & strDisplay
                    End If

                    j += 1
                Next

                SendCommData(strCommand2)

                Return
            End If

            ' The page text starts at the current Column and Row, and each CRLF is replaced by a
            ' {C command for the next row. For example, column 5, row 2 and "AB" CRLF "CD" become
            ' "{C0502AB{C0503CD".
            If bolPrintLocation = False And bolPrintRTC = False Then
                startRow = Row
                strCommand = mobjData.PageData(startRow, mobjPages.Page, mobjPages.SetCount)

                strCommand = "{C" & Column.ToString("00") & startRow.ToString("00") & strCommand

                Do Until strCommand.IndexOf(Chr(13) & Chr(10)) < 0
                    strRowCommand = strCommand.Substring(0, strCommand.IndexOf(Chr(13) & Chr(10))) & "{C" & Column.ToString("00") & (startRow + j).ToString("00") & _
                    strCommand.Substring(strCommand.IndexOf(Chr(13) & Chr(10)) + (Chr(13) & Chr(10)).Length)
                    strCommand = strRowCommand
                    j += 1
                Loop
            Else
                ' Printed only when a row of that type exists on the current page. Its screen row
                ' is found by counting from STARTROW, with multi-line rows adding their extra
                ' lines and empty rows adding none. Rows "A", "", and "B" CRLF "C" put the
                ' location at row 3.
                If mobjData.Row(typePrint) IsNot Nothing Then
                    If CType(mobjData.Row(typePrint), DataRow).Page = mobjPages.Page Then
                        startIndex = startRow
                        For Each rowData In mobjData
                            If rowData.DataType = typePrint Then
                                strRowCommand = rowData.ColorString & "{C" & Column.ToString("00") & startIndex.ToString("00") & rowData.DisplayableData
                                strCommand = strRowCommand

                                Exit For
                            End If
                            If rowData.DisplayableData.IndexOf(Chr(13) & Chr(10)) >= 0 Then
                                startIndex += rowData.DisplayableData.Split(Chr(13)).GetLength(0) - 1
                            ElseIf String.IsNullOrEmpty(rowData.DisplayableData) = True Then
                                startIndex -= 1
                            End If

                            startIndex += 1
                        Next
                    End If
                End If
            End If

            ' Nothing is sent when no command was built, for example when the live row is on
            ' another page.
            If strCommand.Length > 0 Then SendCommData(strCommand)
        Catch ex1 As Threading.ThreadAbortException
            System.Threading.Thread.ResetAbort()
        Catch herr As Exception
            If IsNothing(mobjPort) = False Then
                mobjPort.Handshake = Handshake.None
                mobjPort.Handshake = Handshake.XOnXOff
            End If
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Skipped while HoldRefresh or mbolDisposing is set. The Static lock is one per instance, so
    ''' Refresh calls on the same object run one after another.
    ''' </summary>
    Public Overrides Sub Refresh(Optional ByVal TypeOnly As IDataRow.ValueType = IDataRow.ValueType.Normal, Optional ByVal Syncronize As Boolean = False)
        Dim intStartRow As Integer = 0
        Dim i As Long = 0
        Dim objCollection As Collection = Nothing
        Dim strCommand As String = ""

        Try
            If HoldRefresh = False And mbolDisposing = False Then
                Static objLock As Object = New Object
                SyncLock objLock
                    If IsNothing(objPrintThread) = True Then
                        objPrintThread = New Threading.Thread(AddressOf Print)
                    End If
                    i = 0
                    ' Waits for the previous print to finish. After each 2000 one-millisecond
                    ' steps it aborts that thread and restarts the count.
                    Do While objPrintThread.IsAlive = True
                        System.Windows.Forms.Application.DoEvents()
                        System.Threading.Thread.Sleep(1)
                        i += 1
                        If i >= 2000 Then
                            objPrintThread.Abort()
                            i = 0
                        End If
                    Loop
                    objPrintThread = Nothing

                    objPrintThread = New Threading.Thread(AddressOf Print)

                    objCollection = New Collection
                    ' Print reads these keys back, and a missing or unreadable key leaves its
                    ' default in Print.
                    objCollection.Add(TypeOnly, "TYPE")
                    intStartRow = Row
                    strCommand = mobjData.PageData(intStartRow, mobjPages.Page, mobjPages.SetCount)
                    objCollection.Add(intStartRow, "STARTROW")

                    objPrintThread.Start(objCollection)

                    ' With Syncronize, the caller returns only after the print thread has ended
                    ' and the port's output buffer has emptied.
                    If Syncronize = True Then
                        i = 0
                        Do While objPrintThread.IsAlive
                            System.Windows.Forms.Application.DoEvents()
                            System.Threading.Thread.Sleep(1)
                            i += 1
                            If i >= 2000 Then
                                objPrintThread.Abort()
                                i = 0
                            End If
                        Loop

                        Do
                            System.Windows.Forms.Application.DoEvents()
                            System.Threading.Thread.Sleep(1)
                        Loop Until mobjPort.BytesToWrite <= 0
                    End If
                End SyncLock
            End If
        Catch herr As Exception

        End Try
    End Sub
    Public Overrides Sub Right()
        Try
            Column += 1
            Clear()
            Refresh()
        Catch herr As Exception

        End Try
    End Sub
    Public Overrides Sub Up()
        Try
            Row -= 1
            Clear()
            Refresh()
        Catch herr As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Mode is only stored; no command is sent to the device.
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
    Public Overrides Property BlacknessLevel() As Integer
        Get
            Return mintBlack
        End Get
        Set(ByVal Value As Integer)
            Try
                If mintBlack <> Value And mbolDisposing = False Then
                    mintBlack = Value
                    ' The level is sent as a single character after the command letters, for
                    ' example 132 is sent as Chr(132). The stored value changes even if the send
                    ' fails, because SendCommData reports failure only through its return value.
                    SendCommData("{X" & Chr(mintBlack))
                End If
            Catch herr As Exception

            End Try
        End Set
    End Property
    Public Overrides Property WhitenessLevel() As Integer
        Get
            Return mintWhite
        End Get
        Set(ByVal Value As Integer)
            Try
                If mintWhite <> Value And mbolDisposing = False Then
                    mintWhite = Value
                    ' Uses the same single-character encoding as BlacknessLevel, with {W as the
                    ' command.
                    SendCommData("{W" & Chr(mintWhite))
                End If
            Catch herr As Exception

            End Try
        End Set
    End Property
    Public Overrides Property Reverse() As Boolean
        Get
            Return mbolReverse
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' Unlike the level setters, there is no change check, so {EE or {ED is sent on
                ' every assignment.
                If mbolDisposing = False Then
                    mbolReverse = Value
                    If mbolReverse = True Then
                        SendCommData("{EE")
                    Else
                        SendCommData("{ED")
                    End If
                End If
            Catch herr As Exception

            End Try
        End Set
    End Property
End Class
