Imports System.IO.Ports
Imports System.Reflection
Imports System.Threading

''' <summary>
''' The drivers' serial port. Mono's System.IO.Ports.SerialPort throws NotImplementedException when
''' ReceivedBytesThreshold or DiscardNull is set and never raises DataReceived; this keeps both
''' settings and raises DataReceived, as Windows does, once at least ReceivedBytesThreshold bytes
''' wait to be read and more have arrived since the last event. The drivers name SerialPort under
''' Imports System.IO.Ports, so they bind to this class without a change. Mono's ReadExisting also
''' waits out ReadTimeout and throws when nothing is buffered, where Windows returns "", and its
''' Read into a Char array waits for all count characters, where Windows returns those that have come.
''' Mono never raises PinChanged either; the watch raises it, with CDChanged, when carrier detect changes.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class SerialPort
    Inherits System.IO.Ports.SerialPort

    Public Shadows Event DataReceived As SerialDataReceivedEventHandler
    Public Shadows Event PinChanged As SerialPinChangedEventHandler

    Private mintThreshold As Integer = 1
    Private mbolDiscardNull As Boolean = False
    Private mobjWatch As Thread = Nothing

    Public Shadows Property ReceivedBytesThreshold() As Integer
        Get
            Return mintThreshold
        End Get
        Set(ByVal value As Integer)
            If value <= 0 Then Throw New ArgumentOutOfRangeException("ReceivedBytesThreshold")
            mintThreshold = value
        End Set
    End Property

    Public Shadows Property DiscardNull() As Boolean
        Get
            Return mbolDiscardNull
        End Get
        Set(ByVal value As Boolean)
            mbolDiscardNull = value
        End Set
    End Property

    Public Shadows Sub Open()
        MyBase.Open()
        If IsNothing(mobjWatch) OrElse Not mobjWatch.IsAlive Then
            mobjWatch = New Thread(AddressOf Watch)
            mobjWatch.IsBackground = True
            mobjWatch.Start()
        End If
    End Sub

    Public Shadows Function ReadExisting() As String
        If BytesToRead = 0 Then Return ""
        Return MyBase.ReadExisting()
    End Function

    Public Overloads Function Read(ByVal buffer As Char(), ByVal offset As Integer, ByVal count As Integer) As Integer
        If count <= 0 Then Return 0
        Dim bytes(Math.Min(count, Math.Max(BytesToRead, 1)) - 1) As Byte
        Dim chars As Char() = Encoding.GetChars(bytes, 0, BaseStream.Read(bytes, 0, bytes.Length))
        Array.Copy(chars, 0, buffer, offset, chars.Length)
        Return chars.Length
    End Function

    Private Sub Watch()
        Dim intSeen As Integer = 0
        Dim intWaiting As Integer = 0
        Dim objArgs As SerialDataReceivedEventArgs = CType(Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), _
            BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, New Object() {SerialData.Chars}, Nothing), SerialDataReceivedEventArgs)
        Try
            Dim bolCD As Boolean = CDHolding
            While IsOpen
                If CDHolding <> bolCD Then
                    bolCD = Not bolCD
                    RaiseEvent PinChanged(Me, CType(Activator.CreateInstance(GetType(SerialPinChangedEventArgs), _
                        BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, New Object() {SerialPinChange.CDChanged}, Nothing), SerialPinChangedEventArgs))
                End If
                intWaiting = BytesToRead
                If intWaiting < intSeen Then intSeen = intWaiting
                If intWaiting >= mintThreshold And intWaiting > intSeen Then
                    RaiseEvent DataReceived(Me, objArgs)
                    intSeen = BytesToRead
                End If
                Thread.Sleep(5)
            End While
        Catch ex As Exception
            ' The port was closed or disposed under the watch.
        End Try
    End Sub

End Class
