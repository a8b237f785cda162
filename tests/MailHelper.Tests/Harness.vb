Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a fresh start of the program's module state and settings, a real SMTP
''' server on 127.0.0.1 that stores each mail in a maildir, and a watcher that works the program's
''' forms and answers its message boxes while Main runs.
''' </summary>
Public MustInherit Class Harness
    Protected Const Printer As String = "Mail Test Printer"
    Protected Const Key As String = ",:*&%#@?"
    Protected Shared ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "mailhelper-tests-work")
    Private Shared ReadOnly MailDir As String = Path.Combine(Path.GetTempPath(), "mailhelper-tests-maildir")
    Private Shared server As Process
    Private Shared serverPort As Integer
    Protected ReadOnly Boxes As New List(Of String)
    Protected BoxAnswer As DialogResult = DialogResult.OK

    Protected Sub New()
        NoInteraction = False
        AutoSend = False
        bDisableAutoSend = False
        PrinterName = WIN2PDF_PRODUCT
        MailRecipients = ""
        MailCCAddress = ""
        MailBCCAddress = ""
        MailSubject = ""
        MailNote = ""
        MailAttachment = ""
        Registry.CurrentUser.DeleteSubKeyTree("Software\VB and VBA Program Settings\" & WIN2PDF_COMPANY, False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\" & WIN2PDF_COMPANY, False)
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        Directory.CreateDirectory(Work)
        If Directory.Exists(EventLogFolder) Then Directory.Delete(EventLogFolder, True)
    End Sub

    ''' <summary>The SMTP server's port; it is started on first use and ended with the test run.</summary>
    Protected Shared Function SmtpPort() As Integer
        If server Is Nothing Then
            serverPort = FreePort()
            server = Process.Start(New ProcessStartInfo("/usr/bin/python3",
                "-m aiosmtpd -n -l 127.0.0.1:" & serverPort & " -c aiosmtpd.handlers.Mailbox " & MailDir) With {.UseShellExecute = False})
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() server.Kill()
            For i As Integer = 1 To 100
                Try
                    Using client As New TcpClient("127.0.0.1", serverPort)
                    End Using
                    Exit For
                Catch ex As SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
        End If
        For Each mail As String In Directory.GetFiles(Path.Combine(MailDir, "new"))
            File.Delete(mail)
        Next
        Return serverPort
    End Function

    ''' <summary>A port on 127.0.0.1 that nothing listens on.</summary>
    Protected Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>The mails the SMTP server received, each as it was stored, with LF line ends.</summary>
    Protected Shared Function Mails() As String()
        Return Directory.GetFiles(Path.Combine(MailDir, "new")).Select(Function(f) File.ReadAllText(f).Replace(vbCr, "")).ToArray()
    End Function

    Protected Shared Function DecodedSubject(ByVal mail As String) As String
        Dim subject As String = Regex.Match(mail, "^Subject: (.*)$", RegexOptions.Multiline).Groups(1).Value.Trim()
        Return Regex.Replace(subject, "=\?utf-8\?B\?([^?]*)\?=", Function(m) Text.Encoding.UTF8.GetString(Convert.FromBase64String(m.Groups(1).Value)), RegexOptions.IgnoreCase)
    End Function

    ''' <summary>Stores the server settings as job 1's OK does, encrypted for the printer and as the shared default.</summary>
    Protected Shared Sub Configure(ByVal port As Integer)
        MySaveDefaultSetting(WIN2PDF_COMPANY, Printer, SMTP_SERVERNAME_ENCRYPTED, SMTP_DEFAULT_SERVERNAME_ENCRYPTED, Encrypt("127.0.0.1", Key))
        MySaveDefaultSetting(WIN2PDF_COMPANY, Printer, SMTP_FROMADDRESS_ENCRYPTED, SMTP_DEFAULT_FROMADDRESS_ENCRYPTED, Encrypt("printer@example.org", Key))
        MySaveDefaultSetting(WIN2PDF_COMPANY, Printer, SMTP_PORT_ENCRYPTED, SMTP_DEFAULT_PORT_ENCRYPTED, Encrypt(CStr(port), Key))
    End Sub

    ''' <summary>A small PDF in the work folder; the path returned is in Windows form, as the driver writes it.</summary>
    Protected Shared Function MakePdf(ByVal name As String) As String
        Dim pdf As String = Path.Combine(Work, name)
        File.WriteAllText(pdf, "%PDF-1.4" & vbLf & "% " & name & vbLf & "%%EOF" & vbLf)
        Return pdf.Replace("/", "\")
    End Function

    Protected Shared Function Setting(ByVal name As String) As String
        Return MyGetSetting(WIN2PDF_COMPANY, Printer, name)
    End Function

    Protected Shared ReadOnly Property EventLogFolder As String
        Get
            Return Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE").Substring("local:".Length)
        End Get
    End Property

    Protected Shared Function EventLogText() As String
        If Not Directory.Exists(EventLogFolder) Then Return ""
        Return String.Join(vbLf, Directory.GetFiles(EventLogFolder, "*.log", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
    End Function

    ''' <summary>
    ''' Starts the program as the user does, through Main. Each form that opens is handed once to
    ''' onForm; each message box is recorded in Boxes and answered with BoxAnswer. A form that onForm
    ''' fails on, or that is still open after 30 seconds, is disposed, so that a test fails instead
    ''' of hanging.
    ''' </summary>
    Protected Function Run(ByVal args As String(), Optional ByVal onForm As Action(Of Form) = Nothing) As Integer
        Dim seen As New HashSet(Of Form)
        Dim failure As Exception = Nothing
        Dim started As DateTime = DateTime.Now
        Using watcher As New Timer With {.Interval = 50}
            AddHandler watcher.Tick,
                Sub()
                    Dim forms As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList()
                    ' A form is handed on only once no box is open: a box can open in its Load.
                    Dim boxOpen As Boolean = forms.Any(Function(f) IsBox(f))
                    For Each f As Form In forms
                        If DateTime.Now - started > TimeSpan.FromSeconds(30) Then
                            failure = New TimeoutException(f.GetType().Name & " was still open")
                            f.Dispose()
                        ElseIf Not f.Visible OrElse (boxOpen And Not IsBox(f)) OrElse Not seen.Add(f) Then
                        ElseIf IsBox(f) Then
                            Boxes.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                            f.DialogResult = BoxAnswer
                        ElseIf onForm IsNot Nothing Then
                            ' Posted, not called: Mono holds a timer's ticks while its handler runs.
                            f.BeginInvoke(New Action(Sub()
                                                         Try
                                                             onForm(f)
                                                         Catch ex As Exception
                                                             failure = ex
                                                             f.Dispose()
                                                         End Try
                                                     End Sub))
                        End If
                    Next
                End Sub
            watcher.Start()
            Run = StartupModule.Main(args)
        End Using
        If failure IsNot Nothing Then Throw New Exception("While the program ran: " & failure.Message, failure)
    End Function

    Private Shared Function IsBox(ByVal f As Form) As Boolean
        Return f.GetType().Name = "MessageBoxForm"
    End Function
End Class
