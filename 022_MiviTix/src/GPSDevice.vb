Imports System.Globalization
Imports System.IO.Ports
Imports Microsoft.Win32

''' <summary>
''' A GPS receiver on a serial port. It reads the receiver's NMEA sentences (GGA and RMC) and raises
''' CoordinatesChanged with the position in the chosen units. The port settings are the ones that
''' ConfigureComm saves (My.Settings COMPort*); the units and decimal places are kept under the
''' machine-wide PTGPS registry key, where a new GPSDevice (and PTGPS.GPSFormat) finds them.
''' </summary>
Public Class GPSDevice

    Public Enum Directional_Units
        duPlusMinus = 0
        duNSEW = 1
    End Enum

    Public Enum Angular_Units
        auDecimalDegrees = 0
        auDMS = 1
        auDDMM_MMMMM = 2
    End Enum

    Public Enum Linear_Units
        luFeet = 0
        luMeters = 1
    End Enum

    ''' <summary>The port could not be opened or closed, or reported an error.</summary>
    Public Event CommPortError(ByVal strDescription As String)
    ''' <summary>The position, elevation or fix differs from the last one raised; an unknown value is "".</summary>
    Public Event CoordinatesChanged(ByVal Latitude As String, ByVal Longitude As String, ByVal Elevation As String, ByVal SatFix As Boolean)
    ''' <summary>An NMEA sentence (a line starting with "$") came in, valid or not.</summary>
    Public Event SentenceReceived(ByVal strCommData As String)

    Private Const REGISTRY_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Mirelia Technologies\PTGPS\"
    Private Const FEET_PER_METER As Double = 3.2808399

    Friend WithEvents mobjPort As SerialPort

    Private ReadOnly mobjLock As New Object
    Private mstrBuffer As String = ""
    Private mstrCOMPortName As String
    Private menuDirectionalUnits As Directional_Units
    Private menuAngularUnits As Angular_Units
    Private menuLinearUnits As Linear_Units
    Private mintDecimalPlaces As Integer

    ' The last position read (decimal degrees, metres above sea level) and the last event raised.
    Private mdblLatitude As Double
    Private mdblLongitude As Double
    Private mdblElevation As Double
    Private mbolHavePosition As Boolean
    Private mbolHaveElevation As Boolean
    Private mbolSatFix As Boolean
    Private mstrLastRaised As String

    Public Sub New()
        mstrCOMPortName = My.Settings.COMPortName
        menuDirectionalUnits = CType(ReadSetting("GPSDirectionalUnits", Directional_Units.duPlusMinus), Directional_Units)
        menuAngularUnits = CType(ReadSetting("GPSAngularUnits", Angular_Units.auDecimalDegrees), Angular_Units)
        menuLinearUnits = CType(ReadSetting("GPSAltitudeUnits", Linear_Units.luFeet), Linear_Units)
        mintDecimalPlaces = ReadSetting("GPSDecimalPlaces", 5)
    End Sub

#Region "Properties"

    Public Property DirectionalUnits() As Directional_Units
        Get
            Return menuDirectionalUnits
        End Get
        Set(ByVal value As Directional_Units)
            menuDirectionalUnits = value
            WriteSetting("GPSDirectionalUnits", value)
        End Set
    End Property

    Public Property AngularUnits() As Angular_Units
        Get
            Return menuAngularUnits
        End Get
        Set(ByVal value As Angular_Units)
            menuAngularUnits = value
            WriteSetting("GPSAngularUnits", value)
        End Set
    End Property

    Public Property LinearUnits() As Linear_Units
        Get
            Return menuLinearUnits
        End Get
        Set(ByVal value As Linear_Units)
            menuLinearUnits = value
            WriteSetting("GPSAltitudeUnits", value)
        End Set
    End Property

    Public Property DecimalPlaces() As Integer
        Get
            Return mintDecimalPlaces
        End Get
        Set(ByVal value As Integer)
            mintDecimalPlaces = value
            WriteSetting("GPSDecimalPlaces", value)
        End Set
    End Property

    ''' <summary>The port to use; it takes effect at the next COMPortOpen.</summary>
    Public Property COMPortName() As String
        Get
            Return mstrCOMPortName
        End Get
        Set(ByVal value As String)
            mstrCOMPortName = value
        End Set
    End Property

    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return mobjPort IsNot Nothing AndAlso mobjPort.IsOpen
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return GetType(GPSDevice).Assembly.GetName().Version.ToString(3)
        End Get
    End Property

#End Region

#Region "Port"

    ''' <summary>Opens the named port with the saved port settings. On failure raises CommPortError and returns False.</summary>
    Public Function COMPortOpen(ByVal PortName As String) As Boolean
        COMPortClose()
        Dim objPort As SerialPort = Nothing
        Try
            objPort = New SerialPort(PortName, My.Settings.COMPortBaud, My.Settings.COMPortParity, My.Settings.COMPortDataBits, My.Settings.COMPortStopBits)
            objPort.Handshake = My.Settings.COMPortHandshake
            objPort.Encoding = Text.Encoding.ASCII
            objPort.Open()
        Catch ex As Exception
            If objPort IsNot Nothing Then objPort.Dispose()
            RaiseEvent CommPortError(ex.Message)
            Return False
        End Try
        SyncLock mobjLock
            mstrBuffer = ""
            mbolHavePosition = False
            mbolHaveElevation = False
            mbolSatFix = False
            mstrLastRaised = Nothing
        End SyncLock
        mstrCOMPortName = PortName
        mobjPort = objPort
        Dim objReader As New Threading.Thread(Sub() WatchPort(objPort))
        objReader.IsBackground = True
        objReader.Start()
        Return True
    End Function

    Public Sub COMPortClose()
        Dim objPort As SerialPort = mobjPort
        If objPort Is Nothing Then Exit Sub
        mobjPort = Nothing
        Try
            objPort.Close()
            objPort.Dispose()
        Catch ex As Exception
            RaiseEvent CommPortError(ex.Message)
        End Try
    End Sub

    ''' <summary>Reads what the port holds and handles each complete line; also called directly while GPSConfigure searches.</summary>
    Friend Sub mobjPort_DataReceived(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs) Handles mobjPort.DataReceived
        Dim colLines As New List(Of String)
        SyncLock mobjLock
            Dim objPort As SerialPort = mobjPort
            If objPort Is Nothing OrElse Not objPort.IsOpen Then Exit Sub
            mstrBuffer &= objPort.ReadExisting()
            Dim intEnd As Integer = mstrBuffer.IndexOf(ControlChars.Lf)
            Do While intEnd >= 0
                colLines.Add(mstrBuffer.Substring(0, intEnd).Trim())
                mstrBuffer = mstrBuffer.Substring(intEnd + 1)
                intEnd = mstrBuffer.IndexOf(ControlChars.Lf)
            Loop
        End SyncLock
        ' Events are raised outside the lock: a handler may wait on the UI thread, which may be
        ' calling this routine itself.
        For Each strLine As String In colLines
            If strLine.StartsWith("$") Then
                RaiseEvent SentenceReceived(strLine)
                ProcessSentence(strLine)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mono's SerialPort never raises DataReceived, so while a port is open this thread hands what
    ''' arrives to the same routine. It ends when the port is closed or fails.
    ''' </summary>
    Private Sub WatchPort(ByVal objPort As SerialPort)
        Try
            Do While mobjPort Is objPort AndAlso objPort.IsOpen
                If objPort.BytesToRead > 0 Then
                    mobjPort_DataReceived(objPort, Nothing)
                Else
                    Threading.Thread.Sleep(50)
                End If
            Loop
        Catch ex As Exception
            If mobjPort Is objPort Then RaiseEvent CommPortError(ex.Message)
        End Try
    End Sub

    Private Sub mobjPort_ErrorReceived(ByVal sender As Object, ByVal e As SerialErrorReceivedEventArgs) Handles mobjPort.ErrorReceived
        RaiseEvent CommPortError("Serial port error: " & e.EventType.ToString)
    End Sub

#End Region

#Region "NMEA"

    ''' <summary>
    ''' Takes the position from a GGA or RMC sentence with a good checksum (or none) and raises
    ''' CoordinatesChanged when what it shows has changed. Other and malformed sentences are ignored.
    ''' </summary>
    Private Sub ProcessSentence(ByVal strSentence As String)
        Dim strBody As String = strSentence.Substring(1)
        Dim intStar As Integer = strBody.LastIndexOf("*"c)
        If intStar >= 0 Then
            Dim intSum As Integer = 0
            For Each c As Char In strBody.Substring(0, intStar)
                intSum = intSum Xor AscW(c)
            Next
            If Not String.Equals(intSum.ToString("X2"), strBody.Substring(intStar + 1), StringComparison.OrdinalIgnoreCase) Then Exit Sub
            strBody = strBody.Substring(0, intStar)
        End If

        Dim strFields() As String = strBody.Split(","c)
        If strFields(0).Length <> 5 Then Exit Sub
        Dim intPos As Integer           ' Index of the latitude field
        Dim bolFix As Boolean
        Dim strElevation As String = ""
        Select Case strFields(0).Substring(2)
            Case "GGA"
                ' $xxGGA,time,lat,N/S,lon,E/W,quality,satellites,hdop,altitude,M,...
                If strFields.Length < 10 Then Exit Sub
                intPos = 2
                bolFix = Val(strFields(6)) > 0
                strElevation = strFields(9)
            Case "RMC"
                ' $xxRMC,time,status A/V,lat,N/S,lon,E/W,...
                If strFields.Length < 7 Then Exit Sub
                intPos = 3
                bolFix = (strFields(2) = "A")
            Case Else
                Exit Sub
        End Select

        Dim dblLatitude, dblLongitude, dblElevation As Double
        Dim bolPosition As Boolean = strFields(intPos) <> "" OrElse strFields(intPos + 2) <> ""
        If bolPosition AndAlso Not (ParseCoordinate(strFields(intPos), strFields(intPos + 1), "N", "S", dblLatitude) _
                AndAlso ParseCoordinate(strFields(intPos + 2), strFields(intPos + 3), "E", "W", dblLongitude)) Then Exit Sub
        If strElevation <> "" AndAlso Not Double.TryParse(strElevation, NumberStyles.Float, CultureInfo.InvariantCulture, dblElevation) Then Exit Sub

        Dim strArgs() As String
        SyncLock mobjLock
            mbolHavePosition = bolPosition
            mdblLatitude = dblLatitude
            mdblLongitude = dblLongitude
            mbolSatFix = bolFix
            If strFields(0).EndsWith("GGA") Then
                mbolHaveElevation = (strElevation <> "")
                mdblElevation = dblElevation
            End If
            strArgs = FormatPosition()
            Dim strShown As String = String.Join("|", strArgs) & "|" & mbolSatFix
            If strShown = mstrLastRaised Then Exit Sub
            mstrLastRaised = strShown
            bolFix = mbolSatFix
        End SyncLock
        RaiseEvent CoordinatesChanged(strArgs(0), strArgs(1), strArgs(2), bolFix)
    End Sub

    ''' <summary>Reads "ddmm.mmmm" (or "dddmm.mmmm") with its hemisphere into signed decimal degrees.</summary>
    Private Shared Function ParseCoordinate(ByVal strValue As String, ByVal strHemisphere As String, ByVal strPositive As String, ByVal strNegative As String, ByRef dblDegrees As Double) As Boolean
        Dim dblValue As Double
        If Not Double.TryParse(strValue, NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, dblValue) Then Return False
        If strHemisphere <> strPositive AndAlso strHemisphere <> strNegative Then Return False
        Dim dblWhole As Double = Math.Floor(dblValue / 100)
        dblDegrees = dblWhole + (dblValue - dblWhole * 100) / 60
        If strHemisphere = strNegative Then dblDegrees = -dblDegrees
        Return True
    End Function

    ''' <summary>Latitude, longitude and elevation of the last position as text in the current units.</summary>
    Private Function FormatPosition() As String()
        If Not mbolHavePosition Then Return New String() {"", "", ""}
        Dim strElevation As String = ""
        If mbolHaveElevation Then
            Dim dblElevation As Double = mdblElevation
            If menuLinearUnits = Linear_Units.luFeet Then dblElevation *= FEET_PER_METER
            strElevation = FormatNumber(dblElevation)
        End If
        Return New String() {FormatAngle(mdblLatitude, "N", "S"), FormatAngle(mdblLongitude, "E", "W"), strElevation}
    End Function

    ''' <summary>
    ''' Decimal degrees "51.51250°", degrees minutes seconds "51° 30' 45.00000""" or degrees and
    ''' decimal minutes "51° 30.75000'", signed "+"/"-" or followed by the hemisphere letter.
    ''' </summary>
    Private Function FormatAngle(ByVal dblDegrees As Double, ByVal strPositive As String, ByVal strNegative As String) As String
        Dim dblAbs As Double = Math.Abs(dblDegrees)
        Dim strAngle As String
        Select Case menuAngularUnits
            Case Angular_Units.auDMS
                ' Rounded as a whole first, so 59.9999 seconds carry into the next minute.
                Dim dblSeconds As Double = Math.Round(dblAbs * 3600, mintDecimalPlaces)
                Dim dblDeg As Double = Math.Floor(dblSeconds / 3600)
                Dim dblMin As Double = Math.Floor((dblSeconds - dblDeg * 3600) / 60)
                strAngle = dblDeg & "° " & dblMin & "' " & FormatNumber(dblSeconds - dblDeg * 3600 - dblMin * 60) & """"
            Case Angular_Units.auDDMM_MMMMM
                Dim dblMinutes As Double = Math.Round(dblAbs * 60, mintDecimalPlaces)
                Dim dblDeg As Double = Math.Floor(dblMinutes / 60)
                strAngle = dblDeg & "° " & FormatNumber(dblMinutes - dblDeg * 60) & "'"
            Case Else
                strAngle = FormatNumber(dblAbs) & "°"
        End Select
        If menuDirectionalUnits = Directional_Units.duNSEW Then
            Return strAngle & " " & If(dblDegrees < 0, strNegative, strPositive)
        End If
        Return If(dblDegrees < 0, "-", "+") & strAngle
    End Function

    Private Function FormatNumber(ByVal dblValue As Double) As String
        Return dblValue.ToString("F" & mintDecimalPlaces, CultureInfo.InvariantCulture)
    End Function

#End Region

#Region "Stored units"

    Private Shared Function ReadSetting(ByVal strName As String, ByVal intDefault As Integer) As Integer
        Try
            Dim objValue As Object = Registry.GetValue(REGISTRY_KEY, strName, Nothing)
            If objValue IsNot Nothing Then Return CInt(objValue)
        Catch ex As Exception
        End Try
        Return intDefault
    End Function

    ''' <summary>A key that can't be written (no rights) leaves the value on this device only.</summary>
    Private Shared Sub WriteSetting(ByVal strName As String, ByVal intValue As Integer)
        Try
            Registry.SetValue(REGISTRY_KEY, strName, intValue, RegistryValueKind.DWord)
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
