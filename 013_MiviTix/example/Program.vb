''' <summary>
''' A caller's part for 013_MiviTix: a serial exchange with PTSerial on the port COM7 (a stand-in line,
''' stubs/SerialLine, whose far end echoes), a TCP exchange with PTSock and a loopback peer, and a
''' mail with an attachment through MelroTec (its server, from the .config, is stubs/SmtpSink).
''' </summary>
Module Program

    Function Main() As Integer
        Dim intFailures As Integer = 0

        ' PTSerial
        Using objSerial As New PTSerial()
            ' Receive is raised on another thread; the event lets Main wait for it for up to 3000
            ' ms at the WaitOne below.
            Dim objArrived As New ManualResetEvent(False)
            AddHandler objSerial.Receive, Sub() objArrived.Set()
            objSerial.CommPort = "COM7"
            objSerial.Settings = "9600,n,8,1"
            ' Five is the length of "HELLO", so Receive comes once the whole echo is there and not
            ' after a partial read.
            objSerial.RThreshold = 5
            objSerial.PortOpen = True
            Console.WriteLine("PTSerial: " & objSerial.CommPortName & " open=" & objSerial.PortOpen & " settings=" & objSerial.Settings & " CTS=" & objSerial.CTSHolding & " DSR=" & objSerial.DSRHolding)
            objSerial.Output = "HELLO"
            Dim bolReceived As Boolean = objArrived.WaitOne(3000)
            Dim strInput As String = objSerial.Input
            Console.WriteLine("PTSerial: Receive raised=" & bolReceived & ", Input=""" & strInput & """")
            If Not bolReceived OrElse strInput <> "HELLO" Then intFailures += 1
            objSerial.PortOpen = False
        End Using

        ' PTSock with a loopback peer that answers "ACK <text>"
        Dim objListener As New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        ' The peer serves one client with one read of up to 256 bytes and answers "ACK " followed
        ' by what it read.
        Dim objPeer As New Thread(Sub()
                                      Using objClient = objListener.AcceptTcpClient()
                                          Dim bytBuffer(255) As Byte
                                          Dim intRead = objClient.GetStream().Read(bytBuffer, 0, bytBuffer.Length)
                                          Dim bytReply = Encoding.ASCII.GetBytes("ACK " & Encoding.ASCII.GetString(bytBuffer, 0, intRead))
                                          objClient.GetStream().Write(bytReply, 0, bytReply.Length)
                                      End Using
                                  End Sub)
        objPeer.Start()
        Using objSock As New PTSock()
            Dim strResponse As String = ""
            Dim bolConnected = objSock.Connect("127.0.0.1", CType(objListener.LocalEndpoint, IPEndPoint).Port)
            ' True asks Transmit to wait for the reply and store it in strResponse.
            Dim bolSent = objSock.Transmit("STATUS", True, strResponse)
            Console.WriteLine("PTSock: connected=" & bolConnected & " transmitted=" & bolSent & " response=""" & strResponse & """ disconnected=" & objSock.Disconnect())
            If strResponse <> "ACK STATUS" Then intFailures += 1
        End Using
        objListener.Stop()

        ' MelroTec, an HTML mail to two recipients with an attachment
        Dim strAttachment As String = Path.Combine(Path.GetTempPath(), "inspection-report.txt")
        File.WriteAllText(strAttachment, "Pipe MH1-MH2: 3 observations" & Environment.NewLine)
        Dim objMail As New MelroTec()
        AddHandler objMail.Error, Sub(strDescription) Console.WriteLine("MelroTec Error event: " & strDescription)
        ' Recipients are separated by ';'.
        objMail.To = "office@example.com;field@example.com"
        objMail.Subject = "Inspection report"
        objMail.Body = "<html><body><p>The report is attached.</p></body></html>"
        objMail.Attachments = strAttachment
        Dim bolMailed As Boolean = objMail.Send()
        Console.WriteLine("MelroTec: sent=" & bolMailed & " via " & objMail.SMTPHost & ":" & objMail.SMTPPort & If(bolMailed, "", " error: " & objMail.LastErrorInfo))
        If Not bolMailed Then intFailures += 1

        Console.WriteLine(If(intFailures = 0, "All three exchanges worked.", intFailures & " exchange(s) failed."))
        ' The count of failed exchanges is the exit code, so 0 means all three worked.
        Return intFailures
    End Function
End Module
