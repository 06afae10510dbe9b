Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' MelroTec against the SMTP sink stand-in (stubs/SmtpSink). Its server comes from the settings,
''' which a host program's .config gives (013_MiviTix/example/App.config); Mono reads those from
''' the entry program's .config only, so here they are set as that file would.
''' </summary>
Public Class MelroTecTests
    Implements IDisposable

    Shared Sub New()
        Global.MiviTix.My.MySettings.Default("SMTPHost") = "127.0.0.1"
        Global.MiviTix.My.MySettings.Default("SMTPPort") = 2526
    End Sub

    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "melrotec-" & Guid.NewGuid().ToString("N"))
    Private mobjSink As SmtpSink

    Private Function StartSink() As SmtpSink
        mobjSink = New SmtpSink(2526, Path.Combine(mstrDir, "mail"))
        Return mobjSink
    End Function

    Private Function Attachment(ByVal strName As String) As String
        Directory.CreateDirectory(mstrDir)
        Dim strPath = Path.Combine(mstrDir, strName)
        File.WriteAllText(strPath, "Pipe MH1-MH2")
        Return strPath
    End Function

    Private Shared Function ClosedPort() As Integer
        Dim objListener As New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        Dim intPort = CType(objListener.LocalEndpoint, IPEndPoint).Port
        objListener.Stop()
        Return intPort
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If mobjSink IsNot Nothing Then mobjSink.Dispose()
        If Directory.Exists(mstrDir) Then Directory.Delete(mstrDir, True)
    End Sub

    ' An HTML mail to ';'-separated recipients with an attachment, through the set server.
    <Fact>
    Public Sub SendsHtmlMailToEveryRecipientWithTheAttachment()
        Dim objSink = StartSink()
        Dim objMail As New MelroTec()
        Assert.Equal("127.0.0.1", objMail.SMTPHost)
        objMail.To = "office@example.com;field@example.com"
        objMail.Subject = "Inspection report"
        objMail.Body = "<p>Attached.</p>"
        objMail.Attachments = Attachment("report.txt")

        Assert.True(objMail.Send(), objMail.LastErrorInfo)

        Dim strMessage = File.ReadAllText(objSink.Messages.Single())
        Assert.Contains("X-Sink-To: office@example.com, field@example.com", strMessage)
        Assert.Contains("Subject: Inspection report", strMessage)
        Assert.Contains("text/html", strMessage)
        Assert.Contains("filename=report.txt", strMessage)
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("Pipe MH1-MH2")), strMessage)
    End Sub

    ' Plain text; an attachment path that does not exist is left out and the mail still goes.
    <Fact>
    Public Sub PlainTextMailLeavesOutMissingAttachments()
        Dim objSink = StartSink()
        Dim objMail As New MelroTec() With {.To = "office@example.com", .Subject = "Note", .Body = "No video today.", .PlainText = True}
        objMail.Attachments = Attachment("a.txt") & ";" & Path.Combine(mstrDir, "missing.txt")

        Assert.True(objMail.Send(), objMail.LastErrorInfo)

        Dim strMessage = File.ReadAllText(objSink.Messages.Single())
        Assert.Contains("text/plain", strMessage)
        Assert.Contains("filename=a.txt", strMessage)
        Assert.DoesNotContain("missing.txt", strMessage)
        Assert.Equal("", objMail.LastErrorInfo)
    End Sub

    ' A server that does not answer: the mail goes through the settings' server instead.
    <Fact>
    Public Sub FallsBackToTheSettingsServer()
        Dim objSink = StartSink()
        Dim objMail As New MelroTec() With {.To = "office@example.com", .Subject = "Fallback", .SMTPPort = ClosedPort()}

        Assert.True(objMail.Send(), objMail.LastErrorInfo)
        Assert.Single(objSink.Messages)
    End Sub

    ' No server at all: False with the error in LastErrorInfo; no recipient: False at once.
    <Fact>
    Public Sub FailureReturnsFalseWithLastErrorInfo()
        Dim objMail As New MelroTec() With {.To = "office@example.com", .Subject = "Lost"}
        Assert.False(objMail.Send())
        Assert.Contains("SmtpException", objMail.LastErrorInfo)

        Dim objEmpty As New MelroTec() With {.To = ""}
        Assert.False(objEmpty.Send())
        Assert.NotEqual("", objEmpty.LastErrorInfo)
    End Sub
End Class
