' xUnit tests of PTSock against a loopback listener on a port the system assigns, run on a task
' that reads one message and answers "OK " plus that message.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading.Tasks

Public Class PTSockTests
    ' Connect to a listener, transmit with a reply, disconnect.
    <Fact>
    Public Sub TransmitGetsTheListenersReply()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim received As String = Nothing
        Dim server = Task.Run(Sub()
                                  Using client = listener.AcceptTcpClient()
                                      Dim buffer(255) As Byte
                                      Dim n = client.GetStream().Read(buffer, 0, buffer.Length)
                                      received = Encoding.ASCII.GetString(buffer, 0, n)
                                      Dim reply = Encoding.ASCII.GetBytes("OK " & received)
                                      client.GetStream().Write(reply, 0, reply.Length)
                                  End Using
                              End Sub)
        Using sock As New PTSock()
            Assert.True(sock.Connect("127.0.0.1", port))
            ' Preset to "stale" so the assert proves that Transmit overwrote it.
            Dim response As String = "stale"
            Assert.True(sock.Transmit("HELLO", True, response))
            Assert.Equal("OK HELLO", response)
            ' received is written on the server task, so the test waits for the task to end before
            ' reading it.
            Assert.True(server.Wait(5000))
            Assert.Equal("HELLO", received)
            Assert.True(sock.Disconnect())
            ' Once disconnected, Transmit returns False.
            Assert.False(sock.Transmit("AGAIN", False, response))
        End Using
        listener.Stop()
    End Sub

    <Fact>
    Public Sub ConnectRefusesEmptyServerOrBadPort()
        Using sock As New PTSock()
            Assert.False(sock.Connect("", 80))
            ' Port 0 is refused as a target.
            Assert.False(sock.Connect("127.0.0.1", 0))
        End Using
    End Sub
End Class
