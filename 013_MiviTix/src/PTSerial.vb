' Wraps a System.IO.Ports.SerialPort in a COM-visible class with simple properties, enums and two
' events, Receive and ErrorReceived. Most properties pass straight through to the port. RThreshold
' and NullDiscard are kept in fields so they also work on Mono. On .NET, Receive comes from the
' port's DataReceived event; on Mono, a one-shot 50 ms timer polls BytesToRead and re-arms itself
' after each tick. Dispose stops the timer first, then closes and releases the port, so callers
' must open the port through PortOpen and dispose when done.
Imports System.IO.Ports


<ComClass(PTSerial.ClassId, PTSerial.InterfaceId, PTSerial.EventsId)> _
Public Class PTSerial
    Implements IDisposable

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "c5cf8a5c-1e2d-4548-92b9-a766ec675f85"
    Public Const InterfaceId As String = "c8c49e38-07ea-401d-a998-114cd90637ad"
    Public Const EventsId As String = "5b27c314-0d97-46d8-922b-c0ffcc032b78"
#End Region

#Region "Constructor/Destructor"
    ''' <summary>
    ''' The timer starts with a 50 ms due time and an infinite period, so it fires once;
    ''' PollReceived re-arms it at the end of each tick, and ticks never overlap. mbolMono is a
    ''' field initializer, so it is already set when this body runs.
    ''' </summary>
    Public Sub New()
        mobjPort = New SerialPort
        ' Mono's SerialPort never raises DataReceived: a poll raises Receive instead.
        If mbolMono Then mobjPoll = New Threading.Timer(AddressOf PollReceived, Nothing, 50, Threading.Timeout.Infinite)
    End Sub
#End Region

#Region "Private Vars"
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    'Private Vars: Props
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private WithEvents mobjPort As System.IO.Ports.SerialPort = Nothing
    Private disposedValue As Boolean = False        ' To detect redundant calls
    ' Mono's SerialPort has no ReceivedBytesThreshold or DiscardNull (they throw), so both are kept here.
    Private ReadOnly mbolMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
    Private mobjPoll As Threading.Timer = Nothing
    ''' <summary>
    ''' The number of waiting bytes needed before Receive is raised; RThreshold keeps it at 1 or
    ''' more.
    ''' </summary>
    Private mintThreshold As Integer = 1
    ''' <summary>
    ''' BytesToRead as seen at the end of the last poll; a poll raises Receive only when the count
    ''' has grown past this.
    ''' </summary>
    Private mintPolled As Integer = 0
    Private mbolNullDiscard As Boolean = False
#End Region

#Region "Com Props/Methods"

    Public ReadOnly Property CDHolding() As Boolean
        Get
            Return mobjPort.CDHolding()
        End Get
    End Property

    ''' <summary>
    ''' CommPortName and CommPort are aliases for the same PortName.
    ''' </summary>
    Public Property CommPortName() As String
        Get
            Return mobjPort.PortName
        End Get
        Set(ByVal value As String)
            mobjPort.PortName = value
        End Set
    End Property

    Public Property CommPort() As String
        Get
            Return mobjPort.PortName
        End Get
        Set(ByVal value As String)
            mobjPort.PortName = value
        End Set
    End Property

    Public ReadOnly Property CTSHolding() As Boolean
        Get
            Return mobjPort.CtsHolding
        End Get
    End Property

    Public ReadOnly Property DSRHolding() As Boolean
        Get
            Return mobjPort.DsrHolding
        End Get
    End Property

    Public Property DTREnable() As Boolean
        Get
            Return mobjPort.DtrEnable()
        End Get
        Set(ByVal value As Boolean)
            mobjPort.DtrEnable = value
        End Set
    End Property

    ''' <summary>
    ''' HandshakingType values 0 to 3 match the numbers of Handshake None, XOnXOff, RequestToSend
    ''' and RequestToSendXOnXOff, so the conversions both ways keep the meaning.
    ''' </summary>
    Public Property Handshaking() As HandshakingType
        Get
            Return mobjPort.Handshake()
        End Get
        Set(ByVal value As HandshakingType)
            mobjPort.Handshake = value
        End Set
    End Property

    Public Property InBufferSize() As Integer
        Get
            Return mobjPort.ReadBufferSize()
        End Get
        Set(ByVal value As Integer)
            mobjPort.ReadBufferSize = value
        End Set
    End Property

    Public ReadOnly Property Input() As String
        Get
            ' Mono's ReadExisting waits (ReadTimeout, by default for ever) when nothing has arrived.
            If mobjPort.BytesToRead = 0 Then Return ""
            ' NUL characters are removed from the text after it is read, which takes the place of
            ' the port's DiscardNull setting; this holds on both runtimes.
            If mbolNullDiscard Then Return mobjPort.ReadExisting().Replace(vbNullChar, "")
            Return mobjPort.ReadExisting()
        End Get
    End Property

    Public Property NullDiscard() As Boolean
        Get
            Return mbolNullDiscard
        End Get
        Set(ByVal value As Boolean)
            mbolNullDiscard = value
        End Set
    End Property

    Public Property OutBufferSize() As Integer
        Get
            Return mobjPort.WriteBufferSize()
        End Get
        Set(ByVal value As Integer)
            mobjPort.WriteBufferSize = value
        End Set
    End Property

    ''' <summary>
    ''' Sends the string through the port's Write, which uses the port's Encoding; this needs the
    ''' port to be open.
    ''' </summary>
    Public WriteOnly Property Output() As String
        Set(ByVal value As String)
            mobjPort.Write(value)
        End Set
    End Property

    Public Property PortOpen() As Boolean
        Get
            Return mobjPort.IsOpen()
        End Get
        Set(ByVal value As Boolean)
            ' Open and Close are called only when the state actually changes, so setting the same
            ' value twice does nothing. PortName and the line settings must be set before opening.
            If value = True Then
                If Not mobjPort.IsOpen Then
                    mobjPort.Open()
                End If
            Else
                If mobjPort.IsOpen Then
                    mobjPort.Close()
                End If
            End If
        End Set
    End Property

    Public Property RThreshold() As Integer
        Get
            Return mintThreshold
        End Get
        Set(ByVal value As Integer)
            ' Zero or negative values become 1, so for example -5 is stored as 1.
            If value > 0 Then
                mintThreshold = value
            Else
                mintThreshold = 1
            End If
            ' On .NET the value is also passed to the port's own threshold, which controls
            ' DataReceived; on Mono only PollReceived reads it.
            If Not mbolMono Then mobjPort.ReceivedBytesThreshold = mintThreshold
        End Set
    End Property

    Public Property RTSEnable() As Boolean
        Get
            Return mobjPort.RtsEnable
        End Get
        Set(ByVal value As Boolean)
            mobjPort.RtsEnable = value
        End Set
    End Property

    Public Property StopBits() As StopBitsType
        Get
            Return mobjPort.StopBits()
        End Get
        Set(ByVal value As StopBitsType)
            mobjPort.StopBits = value
        End Set
    End Property

    Public Property DataBits() As Integer
        Get
            Return mobjPort.DataBits
        End Get
        Set(ByVal value As Integer)
            mobjPort.DataBits = value
        End Set
    End Property

    Public Property Parity() As ParityType
        Get
            Return mobjPort.Parity
        End Get
        Set(ByVal value As ParityType)
            mobjPort.Parity = value
        End Set
    End Property

    Public Property BaudRate() As Integer
        Get
            Return mobjPort.BaudRate
        End Get
        Set(ByVal value As Integer)
            mobjPort.BaudRate = value
        End Set
    End Property

    ''' <summary>
    ''' Builds text such as "9600,n,8,1" from the port's settings. The parity letter is the first
    ''' letter of the enum name, and the stop bits are the enum's number, so OnePointFive gives "3".
    ''' </summary>
    Public Property Settings() As String
        Get
            Return mobjPort.BaudRate & "," & _
                mobjPort.Parity.ToString().Substring(0, 1).ToLower() & "," & _
                mobjPort.DataBits.ToString() & "," & _
                CInt(mobjPort.StopBits).ToString()
        End Get
        Set(ByVal value As String)
            ' The setter silently ignores a value that is empty or that does not split into
            ' exactly four comma-separated fields.
            If value.Length <= 0 Then Exit Property
            If value.IndexOf(",") < 0 Then Exit Property
            Dim strItem() As String = Nothing
            strItem = value.Split(","c)
            If strItem.Length <> 4 Then Exit Property

            ' CInt throws on a field that is not a number. There is no Try here, so the exception
            ' reaches the caller, and any fields set before it stay changed.
            mobjPort.BaudRate = CInt(strItem(0))

            Select Case strItem(1).ToLower()
                Case "n"
                    mobjPort.Parity = System.IO.Ports.Parity.None

                Case "o"
                    mobjPort.Parity = System.IO.Ports.Parity.Odd

                Case "e"
                    mobjPort.Parity = System.IO.Ports.Parity.Even

                ' Any letter other than n, o or e, including the "m" or "s" that the getter writes
                ' for Mark or Space, is read as None.
                Case Else
                    mobjPort.Parity = System.IO.Ports.Parity.None

            End Select

            mobjPort.DataBits = CInt(strItem(2))
            ' The number is turned into the StopBits value of the same number, matching the
            ' getter, so "1" gives One and "3" gives OnePointFive.
            mobjPort.StopBits = CInt(strItem(3))
        End Set
    End Property

    Public Enum HandshakingType
        None = 0
        Software = 1
        Hardware = 2
        Both = 3
    End Enum

    ''' <summary>
    ''' These values are the same as the SerialError values, so an error type from the port converts
    ''' straight to this enum.
    ''' </summary>
    Public Enum ErrorEvents
        Frame = SerialError.Frame
        RXOver = SerialError.RXOver
        Overrun = SerialError.Overrun
        RXParity = SerialError.RXParity
        TXFull = SerialError.TXFull
    End Enum

    Public Enum StopBitsType
        None = System.IO.Ports.StopBits.None
        One = System.IO.Ports.StopBits.One
        OnePointFive = System.IO.Ports.StopBits.OnePointFive
        Two = System.IO.Ports.StopBits.Two
    End Enum

    Public Enum ParityType
        None = System.IO.Ports.Parity.None
        Even = System.IO.Ports.Parity.Even
        Odd = System.IO.Ports.Parity.Odd
    End Enum

    ' Release all resources used by this object.  
    Private Sub FreeResources(ByVal bolManaged As Boolean)
        ' Exceptions are swallowed so that disposing cannot throw. The timer is disposed before
        ' the port, which stops further polling. There is a 100 ms pause between Close and
        ' Dispose.
        Try
            If bolManaged Then
                If Not mobjPoll Is Nothing Then mobjPoll.Dispose()
                If Not mobjPort Is Nothing Then
                    If mobjPort.IsOpen Then
                        mobjPort.Close()
                        Threading.Thread.Sleep(100)
                    End If
                    Call mobjPort.Dispose()
                    mobjPort = Nothing
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Receive carries no data; handlers read Input. On .NET, DataReceived runs on a thread of its
    ''' own, so handlers run off the caller's thread.
    ''' </summary>
    Private Sub mobjPort_DataReceived(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs) Handles mobjPort.DataReceived
        RaiseEvent Receive()
    End Sub

    ''' <summary>
    ''' On Mono: raises Receive once more bytes are waiting than at the last poll and at least
    ''' RThreshold of them.
    ''' </summary>
    Private Sub PollReceived(ByVal state As Object)
        ' Example with RThreshold 4: a poll that sees 3 bytes raises nothing and stores 3; the
        ' next poll, seeing 5, raises Receive. If the handler reads nothing, later polls still see
        ' 5, which is not more than 5, so no further event is raised until more bytes arrive.
        Try
            Dim intWaiting As Integer = 0
            If Not mobjPort Is Nothing AndAlso mobjPort.IsOpen Then intWaiting = mobjPort.BytesToRead
            ' Since mintThreshold is at least 1, the call only happens when the port was found
            ' open; the handler ignores the Nothing event arguments.
            If intWaiting >= mintThreshold AndAlso intWaiting > mintPolled Then mobjPort_DataReceived(mobjPort, Nothing)
            ' The count is read again after the handler runs, so bytes the handler has already
            ' read are not counted toward the next event.
            If Not mobjPort Is Nothing AndAlso mobjPort.IsOpen Then mintPolled = mobjPort.BytesToRead Else mintPolled = 0
        Catch ex As Exception
        End Try
        Try
            ' After Dispose, Change throws on the disposed timer; the exception is swallowed, and
            ' polling stops for good.
            mobjPoll.Change(50, Threading.Timeout.Infinite)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mobjPort_ErrorReceived(ByVal sender As Object, ByVal e As SerialErrorReceivedEventArgs) Handles mobjPort.ErrorReceived
        Try
            ' The SerialError is passed as ErrorEvents by the implicit conversion of the same
            ' value. Any exception here, including one thrown by a handler, leads to a second
            ' raise through the explicit mapping below, and exceptions from that raise are
            ' dropped.
            RaiseEvent ErrorReceived(e.EventType())
        Catch ex As Exception
            Try
                Select Case e.EventType()
                    Case SerialError.Frame
                        RaiseEvent ErrorReceived(ErrorEvents.Frame)
                    Case SerialError.Overrun
                        RaiseEvent ErrorReceived(ErrorEvents.Overrun)
                    Case SerialError.RXOver
                        RaiseEvent ErrorReceived(ErrorEvents.RXOver)
                    Case SerialError.RXParity
                        RaiseEvent ErrorReceived(ErrorEvents.RXParity)
                    Case SerialError.TXFull
                        RaiseEvent ErrorReceived(ErrorEvents.TXFull)
                End Select
            Catch ex2 As Exception
            End Try
        End Try
    End Sub



#End Region

#Region " IDisposable Support "

    ' Releases the resources used by this code
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes later calls do nothing. FreeResources(False) does no work, because
        ' FreeResources acts only on its managed branch.
        If Not disposedValue Then
            If disposing Then
                Call FreeResources(True)
            End If

            ' Free your own state (unmanaged objects).
            ' Set large fields to null.
            Call FreeResources(False)
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Events"

    ''' <summary>
    ''' Receive has no arguments, so listeners have to read the waiting data through Input.
    ''' </summary>
    Public Delegate Sub ReceiveEventHandler()
    Public Delegate Sub ErrorReceivedEventHandler(e As ErrorEvents)

    Public Event Receive As ReceiveEventHandler
    Public Event ErrorReceived As ErrorReceivedEventHandler
#End Region

End Class
