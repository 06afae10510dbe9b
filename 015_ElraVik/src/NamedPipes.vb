' Provides one-request-per-connection text messaging over a local named pipe, in either server or
' client role, usable from COM. In server mode Initialize starts a background thread that loops:
' it creates a pipe instance, waits for a client, writes "{OK}", reads one line, raises
' DataReceived so a handler can fill the reply, writes that reply, then disconnects and starts
' over. In client mode SendCommand connects with a one-second timeout, waits for "{OK}", sends one
' line and returns the single reply line. Failures are reported through OnError and turned into
' empty results rather than thrown. Because both sides read with ReadLine, only the first line of
' a multi-line message reaches the other end.
Imports System
Imports System.IO
Imports System.IO.Pipes
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Threading

<ComClass(NamedPipes.ClassId, NamedPipes.InterfaceId, NamedPipes.EventsId)> _
Public Class NamedPipes
    Implements IDisposable
    Public Const ClassId As String = "99d08d88-03da-47fe-b263-595d9a37d0b3"
    Public Const InterfaceId As String = "50e45c8c-4dd7-4033-b524-229d1449cb5a"
    Public Const EventsId As String = "ad401e23-2bcb-41c2-abcb-9298c71b4bb9"

    ''' <summary>
    ''' Raised on the background server thread; the handler sets ReturnData, which is written back
    ''' as the reply, and with no handler an empty line is sent.
    ''' </summary>
    Public Event DataReceived(ByVal Data As String, ByRef ReturnData As String)
    Public Event OnError(ByVal Ex As Exception, ByVal ExtraText As String)

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Chooses the role: SendCommand returns an empty string in server mode, and only server mode
    ''' starts the listening thread.
    ''' </summary>
    Private mbolServer As Boolean = False
    Private mstrName As String = ""
    Private mthdWaitForServerConnections As Thread = Nothing
    ''' <summary>
    ''' Its presence also raises the server loop's instance limit from 1 to 2.
    ''' </summary>
    Private mobjListener As NamedPipeServerStream = Nothing ' Mono: keeps the pipe listening between connections

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) below.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Parameterless constructor for COM clients, which must call Initialize before using the
    ''' object.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub Initialize(ByVal Name As String, ByVal Server As Boolean)
        mbolServer = Server
        mstrName = Name
        If Server Then
            ' Off Windows an extra server instance is created up front with a limit of two
            ' instances.
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then mobjListener = New NamedPipeServerStream(Name, PipeDirection.InOut, 2)
            mthdWaitForServerConnections = New Thread(AddressOf WaitForServerConnection)
            ' A background thread does not keep the process alive once foreground threads finish.
            mthdWaitForServerConnections.IsBackground = True
            mthdWaitForServerConnections.Start()
        End If
    End Sub

    Public Sub New(ByVal Name As String, ByVal Server As Boolean)
        Initialize(Name, Server)
    End Sub

    Public Function SendCommand(ByVal Data As String) As String
        Dim NamedPipeClient As NamedPipeClientStream = Nothing
        Dim StreamString As StreamReader = Nothing
        Dim StreamWrite As StreamWriter = Nothing
        Dim ResultString As String
        Try
            If mbolServer = True Then
                Return ""
            End If
            NamedPipeClient = New NamedPipeClientStream(".", mstrName, PipeDirection.InOut)
            If NamedPipeClient Is Nothing = True Then
                Return ""
            End If
            StreamWrite = New StreamWriter(NamedPipeClient)
            StreamString = New StreamReader(NamedPipeClient)
            ' Throws a TimeoutException when no server accepts within 1000 milliseconds; the Catch
            ' reports it through OnError and returns an empty string.
            NamedPipeClient.Connect(1000)
            If NamedPipeClient.IsConnected = False Then
                Return ""
            End If
            ' The server must answer "{OK}" first; any other first line ends the exchange without
            ' sending Data.
            ResultString = StreamString.ReadLine()
            If ResultString = "{OK}" Then
                StreamWrite.WriteLine(Data)
                StreamWrite.Flush()
                ' When the server skips an empty message and closes, ReadLine returns Nothing and
                ' that is what the caller receives.
                ResultString = StreamString.ReadLine()
            Else
                Return ""
            End If
            StreamWrite.Close()
            StreamString.Close()
            Return ResultString
        Catch ex As Exception
            RaiseEvent OnError(ex, "")
            Return ""
        Finally
            ' Each disposal is wrapped separately so a failure closing the writer does not stop
            ' the reader and pipe from being released.
            If StreamWrite Is Nothing = False Then
                Try
                    StreamWrite.Dispose()
                Catch exDispose As Exception
                End Try
            End If
            StreamWrite = Nothing
            If StreamString Is Nothing = False Then
                Try
                    StreamString.Dispose()
                Catch exDispose As Exception
                End Try
            End If
            StreamString = Nothing
            If NamedPipeClient Is Nothing = False Then
                NamedPipeClient.Dispose()
            End If
            NamedPipeClient = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs until the thread is aborted: each pass serves at most one client on a fresh pipe
    ''' instance, and errors in a pass are reported and the loop continues.
    ''' </summary>
    Private Sub WaitForServerConnection()
        Try
            While True
                Try
                    Dim PipeSecurity As PipeSecurity
                    Dim sid As SecurityIdentifier
                    Dim AccessRule As PipeAccessRule
                    PipeSecurity = New PipeSecurity
                    sid = If(Environment.OSVersion.Platform = PlatformID.Win32NT, WindowsIdentity.GetCurrent().User, New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing)) ' only this user; Mono's WindowsIdentity has no User and Mono takes no pipe ACL
                    AccessRule = New PipeAccessRule(sid, PipeAccessRights.ReadWrite, AccessControlType.Allow)
                    sid = Nothing
                    PipeSecurity.AddAccessRule(AccessRule)
                    AccessRule = Nothing

                    Dim NamedPipeServer As NamedPipeServerStream = Nothing
                    If Environment.OSVersion.Platform <> PlatformID.Win32NT Then PipeSecurity = Nothing ' Mono takes no pipe ACL
                    ' The pipe security built above is applied on Windows; off Windows it was set
                    ' to Nothing on the previous line.
                    NamedPipeServer = New NamedPipeServerStream(mstrName, PipeDirection.InOut, If(mobjListener Is Nothing, 1, 2), PipeTransmissionMode.Byte, PipeOptions.None, 0, 0, PipeSecurity)
                    PipeSecurity = Nothing
                    If NamedPipeServer Is Nothing = False Then
                        Try
                            ' Blocks until a client connects; a ThreadAbortException raised here
                            ' by Dispose ends the thread.
                            NamedPipeServer.WaitForConnection()
                        Catch eThreadAbort As ThreadAbortException
                            Return
                        Catch ex As Exception
                            RaiseEvent OnError(ex, "Error on Wait")
                            NamedPipeServer.Close()
                        End Try

                        If NamedPipeServer.IsConnected = True Then
                            Dim strmReader As StreamReader = Nothing
                            Dim strmWriter As StreamWriter = Nothing

                            Try
                                strmReader = New StreamReader(NamedPipeServer)
                                strmWriter = New StreamWriter(NamedPipeServer)
                                ' Handshake line that SendCommand waits for before it writes its
                                ' data.
                                strmWriter.WriteLine("{OK}")
                                strmWriter.Flush()

                                Dim strData As String = strmReader.ReadLine()
                                Dim strReturnData As String = ""
                                ' A client that disconnects without sending leaves strData as
                                ' Nothing, so Length throws and the error goes to OnError; an
                                ' empty line gets no reply.
                                If strData.Length > 0 Then
                                    RaiseEvent DataReceived(strData, strReturnData)
                                    strmWriter.WriteLine(strReturnData)
                                    strmWriter.Flush()
                                End If
                                strmWriter.Close()
                                strmReader.Close()
                            Catch eThreadAbort As ThreadAbortException
                                Return
                            Catch ex As Exception
                                RaiseEvent OnError(ex, "")
                            Finally
                                If strmWriter Is Nothing = False Then
                                    strmWriter.Dispose()
                                End If
                                strmWriter = Nothing
                                If strmReader Is Nothing = False Then
                                    strmReader.Dispose()
                                End If
                                strmReader = Nothing

                                If NamedPipeServer Is Nothing = False Then
                                    If NamedPipeServer.IsConnected = True Then
                                        ' The client is disconnected before Close so the instance
                                        ' is fully torn down before the next pass creates a new
                                        ' one.
                                        NamedPipeServer.Disconnect()
                                    End If
                                    NamedPipeServer.Close()
                                End If
                                NamedPipeServer = Nothing
                            End Try
                        End If
                    End If
                Catch eThreadAbort As ThreadAbortException
                    Return
                Catch ex As Exception
                    RaiseEvent OnError(ex, "")
                    ' The pause keeps the loop from spinning when pipe creation keeps failing.
                    Thread.Sleep(250)
                End Try
            End While
        Catch ex As Exception
            ' Reached only if something escapes the inner handlers, which ends the server thread
            ' for good.
            RaiseEvent OnError(ex, "Main")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Only the managed branch does any work: it aborts the server thread, waits 250 milliseconds
    ''' and disposes the Mono listener, and all errors are swallowed.
    ''' </summary>
    Private Sub FreeResources(ByVal Managed As Boolean)
        ' Private resources
        Try
            If Managed Then
                If mthdWaitForServerConnections Is Nothing = False AndAlso mthdWaitForServerConnections.IsAlive Then
                    mthdWaitForServerConnections.Abort()
                    Thread.Sleep(250)
                End If
                mthdWaitForServerConnections = Nothing
                If mobjListener Is Nothing = False Then mobjListener.Dispose()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Free managed resources when explicitly called
                FreeResources(True)
            End If
            ' Free unmanaged resources
            FreeResources(False)
        End If
        ' Set after the first call so later Dispose calls do nothing.
        Me.disposedValue = True
    End Sub

End Class
