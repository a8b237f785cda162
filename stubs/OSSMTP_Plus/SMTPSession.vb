' Replacement for the OSSMTP_Plus SMTP component, which no registry serves. It holds only the
' members that MailHelper.vb calls, and hands the real sending to the framework's System.Net.Mail.
Imports System.Net
Imports System.Net.Mail
Imports System.Net.Sockets

Public Class SMTPSession
    Public Enum authentication_type
        authentication_none
        authentication_login
    End Enum

    Public Event SendSMTP()
    Public Event ErrorSMTP(ByVal Number As Integer, ByVal Description As String)
    Public Event StatusChanged(ByVal Status As String)
    ' Raised when a message is saved instead of sent; nothing MailHelper.vb calls saves one.
    Public Event MessageSaved()

    Public Property Server As String = ""
    Public Property Port As Integer = 25
    Public Property Username As String = ""
    Public Property Password As String = ""
    ' Kept only: the framework's SmtpClient gives the client's name in EHLO itself.
    Public Property ClientHostName As String = ""
    Public Property ContentTransferEncoding As String = ""
    Public Property AuthenticationType As authentication_type = authentication_type.authentication_none
    Public Property UseSSL As Boolean
    Public Property MailFrom As String = ""
    ' Comma-separated address lists.
    Public Property SendTo As String = ""
    Public Property CC As String = ""
    Public Property BCC As String = ""
    Public Property MessageSubject As String = ""
    Public Property MessageText As String = ""
    Public Property MessageHTML As String = ""
    Public Property TimeStamp As String = ""
    Public ReadOnly Property Attachments As New List(Of Attachment)
    Public ReadOnly Property Status As String = ""

    Private Sub SetStatus(ByVal value As String)
        _Status = value
        RaiseEvent StatusChanged(value)
    End Sub

    ''' <summary>
    ''' Sends the message. Success raises SendSMTP; a failure raises ErrorSMTP with the server's
    ''' reply code, else the socket error, else 1.
    ''' </summary>
    Public Sub SendEmail()
        Try
            Using message As New MailMessage()
                message.From = New MailAddress(MailFrom)
                If SendTo <> "" Then message.To.Add(SendTo)
                If CC <> "" Then message.CC.Add(CC)
                If BCC <> "" Then message.Bcc.Add(BCC)
                message.Subject = MessageSubject
                ' The framework stamps the Date header itself, so TimeStamp is not sent a second time.
                Dim bodyEncoding As Mime.TransferEncoding = Mime.TransferEncoding.Base64
                If ContentTransferEncoding.ToLower() = "quoted-printable" Then bodyEncoding = Mime.TransferEncoding.QuotedPrintable
                ' The text is the body, whose transfer encoding the framework picks, and the HTML its
                ' alternative: Mono writes a broken MIME tree when both are alternative views beside
                ' attachments, and has no BodyTransferEncoding.
                message.Body = MessageText
                message.BodyEncoding = Text.Encoding.UTF8
                Dim htmlView As AlternateView = AlternateView.CreateAlternateViewFromString(MessageHTML, Text.Encoding.UTF8, "text/html")
                htmlView.TransferEncoding = bodyEncoding
                message.AlternateViews.Add(htmlView)
                For Each item As Attachment In Attachments
                    Dim part As New Mail.Attachment(item.FilePath)
                    ' The program passes Windows paths, so the name is what follows the last separator.
                    part.Name = IO.Path.GetFileName(item.FilePath.Replace("\"c, "/"c))
                    message.Attachments.Add(part)
                Next

                Using client As New SmtpClient(Server, Port)
                    client.EnableSsl = UseSSL
                    If AuthenticationType = authentication_type.authentication_login Then
                        client.Credentials = New NetworkCredential(Username, Password)
                    End If
                    SetStatus("Sending to " & Server & ":" & Port)
                    client.Send(message)
                End Using
            End Using
        Catch ex As Exception
            Dim number As Integer = 1
            Dim inner As Exception = ex
            Do While inner IsNot Nothing
                If TypeOf inner Is SocketException Then number = CType(inner, SocketException).ErrorCode
                inner = inner.InnerException
            Loop
            If TypeOf ex Is SmtpException AndAlso CType(ex, SmtpException).StatusCode > 0 Then
                number = CType(ex, SmtpException).StatusCode
            End If
            SetStatus("Failed")
            RaiseEvent ErrorSMTP(number, ex.Message)
            Return
        End Try
        SetStatus("Sent")
        RaiseEvent SendSMTP()
    End Sub
End Class

Public Class Attachment
    Public ReadOnly Property FilePath As String

    Public Sub New(ByVal path As String)
        FilePath = path
    End Sub
End Class
