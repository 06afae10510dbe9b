''' <summary>
''' Wraps System.Net.Mail for COM callers: recipients, sender, subject, body and attachment paths
''' are set through properties, then Send builds a MailMessage and delivers it over SMTP. Recipient
''' and attachment lists are held as arrays that the To and Attachments properties split from and
''' join back to semicolon-separated strings. Send first tries the public SMTPHost, SMTPPort and
''' credentials, and if that send throws, it retries once with the private Default values set in the
''' constructor. Failures make Send return False and store details in LastErrorInfo, while the Error
''' event fires only for attachments that cannot be added.
''' </summary>
<Global.Microsoft.VisualBasic.ComClass("2ac4adab-112b-4cb9-a467-0e9718853589", "c9ebf84a-4b06-416a-a0ca-2e608b3b6871", "ce273448-c3d4-4c07-83f4-15e955c6bf4f")> _
Public Class MelroTec

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "2ac4adab-112b-4cb9-a467-0e9718853589"
    Public Const InterfaceId As String = "c9ebf84a-4b06-416a-a0ca-2e608b3b6871"
    Public Const EventsId As String = "ce273448-c3d4-4c07-83f4-15e955c6bf4f"
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised only from Send when an existing attachment file cannot be attached, after which the
    ''' message is still sent without it.
    ''' </summary>
    Public Event [Error](ByVal Description As String)
#End Region

#Region "Private Members"
    ''' <summary>
    ''' Filled only by the To setter, and Send returns False while it has no elements.
    ''' </summary>
    Private mastrTo() As String = New String() {}
    Private mstrFrom As String = "mailer@example.com"
    Private mstrSubject As String = ""
    Private mstrBody As String = ""
    Private mastrAttachments() As String = New String() {}
    Private mstrErrorInfo As String = ""
#End Region

#Region "Class Constructor"
    ''' <summary>
    ''' The private fallback values and the public connection values start from the same settings,
    ''' so until a caller changes SMTPHost or SMTPPort the retry in Send goes to the same server and
    ''' port; authentication starts on, SSL off and bodies as HTML.
    ''' </summary>
    Public Sub New()
        ' The server comes from the settings (My.Settings, the host's .config).
        DefaultSMTPHost = My.Settings.SMTPHost
        DefaultUsername = "mailer@example.com"
        DefaultPassword = "YOUR_SMTP_PASSWORD"
        DefaultSMTPPort = My.Settings.SMTPPort
        FromDisplayName = ""
        SMTPHost = My.Settings.SMTPHost
        Username = "mailer@example.com"
        Password = "YOUR_SMTP_PASSWORD"
        SMTPPort = My.Settings.SMTPPort
        SMTPServerRequiresAuthentication = True
        EnableSSL = False
        PlainText = False
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Set only here in the class and read only by the retry path in Send, so they keep their
    ''' constructed values whatever the caller assigns to the public properties.
    ''' </summary>
    Private Property DefaultSMTPHost() As String
    Private Property DefaultUsername() As String
    Private Property DefaultPassword() As String
    Private Property DefaultSMTPPort() As Integer

    Public Property FromDisplayName As String
    Public Property SMTPHost As String
    Public Property Username As String
    Public Property Password As String
    Public Property SMTPPort As Integer
    Public Property SMTPServerRequiresAuthentication As Boolean
    Public Property EnableSSL As Boolean
    Public Property PlainText As Boolean

    ''' <summary>
    ''' Combining with an empty segment returns the system temp path as it stands.
    ''' </summary>
    Public ReadOnly Property TempFolderPath As String
        Get
            Return IO.Path.Combine(IO.Path.GetTempPath(), "")
        End Get
    End Property
    Public ReadOnly Property LastErrorInfo As String
        Get
            Return mstrErrorInfo
        End Get
    End Property
#End Region

    Public Function Send() As Boolean
        Dim SMTPMessage As Net.Mail.MailMessage = Nothing
        Dim SMTPClient As Net.Mail.SmtpClient = Nothing
        Dim strTo As String = ""
        Dim strAttachment As String = ""

        Try
            ' A From of Nothing makes the Length check below throw, which the outer Catch turns
            ' into False with the exception text in LastErrorInfo.
            If mastrTo Is Nothing Then
                Return False
            ElseIf mastrTo.GetLength(0) <= 0 Then
                Return False
            ElseIf mstrFrom.Length <= 0 Then
                Return False
            End If

            SMTPMessage = New Net.Mail.MailMessage
            With SMTPMessage
                .From = New Net.Mail.MailAddress(mstrFrom, FromDisplayName)
                ' Each entry must parse as an address, so an empty entry, as Split yields for To =
                ' "" or for a trailing semicolon, throws here and Send returns False.
                For Each strTo In mastrTo
                    .To.Add(New Net.Mail.MailAddress(strTo))
                Next strTo
                ' PlainText starts False, so bodies go out as HTML unless the caller sets it.
                .IsBodyHtml = Not PlainText
                .Subject = mstrSubject
                .Body = mstrBody
                If Not mastrAttachments Is Nothing Then
                    If mastrAttachments.GetLength(0) > 0 Then
                        For Each strAttachment In mastrAttachments
                            ' Paths that do not exist, including the single empty entry from
                            ' Attachments = "", are skipped without raising Error.
                            If IO.File.Exists(strAttachment) Then
                                Try
                                    .Attachments.Add(New Net.Mail.Attachment(strAttachment))
                                Catch ex As Exception
                                    mstrErrorInfo = "Error adding attachments:" & vbNewLine & ex.ToString
                                    RaiseEvent [Error](ex.ToString)
                                End Try
                            End If
                        Next strAttachment
                    End If
                End If
            End With

            SMTPClient = New Net.Mail.SmtpClient(SMTPHost, SMTPPort)
            SMTPClient.EnableSsl = EnableSSL
            If SMTPServerRequiresAuthentication Then
                SMTPClient.Credentials = New Net.NetworkCredential(Username, Password)
            End If

            Try
                SMTPClient.Send(SMTPMessage)
            Catch ex As Exception 'Try to use default SMTP server if the configured SMTP server doesn't work
                SMTPClient.Dispose()
                SMTPClient = New Net.Mail.SmtpClient(DefaultSMTPHost, DefaultSMTPPort)
                SMTPClient.EnableSsl = EnableSSL
                If SMTPServerRequiresAuthentication Then
                    SMTPClient.Credentials = New Net.NetworkCredential(DefaultUsername, DefaultPassword)
                End If
                SMTPClient.Send(SMTPMessage)
            End Try

            ' Disposing and clearing here means the Finally block finds Nothing and does not
            ' dispose these objects a second time.
            SMTPMessage.Dispose()
            SMTPMessage = Nothing

            SMTPClient.Dispose()
            SMTPClient = Nothing

            Return True
        Catch ex As Exception
            mstrErrorInfo = ex.ToString
            Return False
        Finally
            ' Runs on every exit, including the early Return False paths where both objects are
            ' still Nothing.
            If Not SMTPMessage Is Nothing Then
                SMTPMessage.Dispose()
            End If

            SMTPMessage = Nothing
            If Not SMTPClient Is Nothing Then
                SMTPClient.Dispose()
            End If
            SMTPClient = Nothing
        End Try
    End Function

    Public Property [To] As String
        Get
            ' Joins with the same separator the setter splits on, so setting "x;y" stores two
            ' recipients and reads back as "x;y".
            Return Join(mastrTo, ";")
        End Get
        Set(ByVal dst As String)
            mastrTo = Split(dst, ";")
        End Set
    End Property
    Public Property From As String
        Get
            Return mstrFrom
        End Get
        Set(ByVal value As String)
            mstrFrom = value
        End Set
    End Property
    Public Property Subject As String
        Get
            Return mstrSubject
        End Get
        Set(ByVal value As String)
            mstrSubject = value
        End Set
    End Property
    Public Property Body As String
        Get
            Return mstrBody
        End Get
        Set(ByVal value As String)
            mstrBody = value
        End Set
    End Property
    Public Property Attachments As String
        Get
            Return Join(mastrAttachments, ";")
        End Get
        Set(ByVal value As String)
            ' Send treats each part as a file path.
            mastrAttachments = Split(value, ";")
        End Set
    End Property

End Class
