' Drives a mail form that sends a file as an attachment, either over SMTP through an OSSMTP_Plus
' session or by opening a prefilled Outlook message through NetOffice. On load it fills
' recipients, subject, note and signature from values passed in or from registry settings, and
' resolves server, port, credentials, authentication and SSL from a per-printer plain value, a
' per-printer encrypted value and a shared encrypted default, in that order. OK validates the
' address boxes, starts the send and polls sentState, which the session's success and error events
' set along with sentResult. The result code is then written to the registry before the form
' closes. On close the last-used addresses, note and signature are stored encrypted for the next
' run, and the auto-send choice is saved.
Imports NetOffice
Imports OSSMTP_Plus
Imports Microsoft.Win32

Partial Public Class MailHelper
    ''' <summary>
    ''' The session raises the SendSMTP, ErrorSMTP, StatusChanged and MessageSaved events handled
    ''' below; WithEvents is what lets those Handles clauses attach to it.
    ''' </summary>
    Private WithEvents oSMTP As New OSSMTP_Plus.SMTPSession
    ''' <summary>
    ''' Connection settings filled by MailHelper_Load and read by btnOK_Click; they keep these
    ''' defaults (port 25, no authentication, no SSL) when no setting is found.
    ''' </summary>
    Private smtpserver As String = ""
    Private smtpuser As String = ""
    Private smtppassword As String = ""
    Private smtpMailFrom As String = ""
    Private smtpAuthentication As Boolean = False
    Private smtpAttachment As String = ""
    Private smtpPort As Integer = 25
    Private smtpSSL As Boolean = False
    ''' <summary>
    ''' Shared between btnOK_Click and the session event handlers: sentState ends the wait loop,
    ''' sentResult carries 0 for success or the error number, and sentRetries lets ErrorSMTP show
    ''' its box only on the last attempt.
    ''' </summary>
    Private sentState As Boolean
    Private sentResult As Integer
    Private sentRetries As Integer
    ''' <summary>
    ''' Registry value names for the last-used entries, written encrypted by MailHelper_Closed and
    ''' read back by get_mailsetting as its third fallback.
    ''' </summary>
    Private Const LAST_ADDRESS As String = "LastEmail"
    Private Const LAST_MAILNOTE As String = "LastMailNote"
    Private Const LAST_SIGNATURE As String = "LastMailSignature"
    Private Const LAST_CCADDRESS As String = "LastCCEmail"
    Private Const LAST_BCCADDRESS As String = "LastBCCEmail"

    Public Const APPNAME As String = "Win2PDF Mail Helper"

    ''' <summary>
    ''' With one allowed attempt the retry loop in btnOK_Click runs its body once; the wait inside
    ''' it gives up after SEND_TIMEOUT_MILLISECONDS passes of a 1 ms sleep.
    ''' </summary>
    Private Const MAX_SENT_RETRIES As Integer = 1
    Private Const SEND_TIMEOUT_MILLISECONDS As Integer = 60000
    ''' <summary>
    ''' Stored as the result when the wait ends with neither the success nor the error event having
    ''' fired.
    ''' </summary>
    Private Const WAIT_TIMEOUT As Integer = 258
    ''' <summary>
    ''' File name of the attachment without its folder, set in MailHelper_Load and used for the
    ''' label, the default subject and the Outlook attachment name.
    ''' </summary>
    Private attachmentStripped As String

    'restore focus to existing window-be it visible, on another desktop, or minimized to the taskbar
    Declare Function GetDlgCtrlID Lib "user32" (ByVal hwnd As Long) As Long
    ''' <summary>
    ''' Used by FocusApp to restore a minimized window before bringing it forward.
    ''' </summary>
    Private Declare Function IsIconic Lib "user32" (ByVal handle As Integer) As Integer
    Private Const SW_SHOWNORMAL As Integer = 1
    Private Declare Function ShowWindow Lib "user32" ( _
        ByVal handle As IntPtr, _
        ByVal nCmdShow As Integer) As Integer

    Private Declare Function SetForegroundWindow Lib "user32" ( _
        ByVal handle As IntPtr) As Integer

    ''' <summary>
    ''' Writes the value twice: SaveSetting stores it in the Visual Basic program-settings area, and
    ''' the direct write puts it under Software\company\product in the current user hive, but only
    ''' if that key already exists, since OpenSubKey does not create it.
    ''' </summary>
    Private Sub SaveResult(ByVal CompanyName As String, _
            ByVal ProductName As String, _
            ByVal ValueName As String, _
            ByVal Value As String)
        SaveSetting(CompanyName, ProductName, ValueName, Value)
        Dim keyCurrentUser As Microsoft.Win32.RegistryKey
        Dim keyPath As String
        keyPath = "Software\" + CompanyName + "\" + ProductName
        keyCurrentUser = Registry.CurrentUser.OpenSubKey(keyPath, True)
        If keyCurrentUser IsNot Nothing Then
            keyCurrentUser.SetValue(ValueName, Value)
            keyCurrentUser.Close()
        End If
    End Sub
    ''' <summary>
    ''' Appends the DNS domain unless the host name already contains it: host pc1 with domain
    ''' corp.local gives pc1.corp.local. With no domain, Contains of an empty string is True, so the
    ''' bare host name comes back.
    ''' </summary>
    Private Function GetFQDN() As String
        Dim domainName As String = System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties.DomainName
        Dim hostName As String = System.Net.Dns.GetHostName
        GetFQDN = ""


        If Not hostName.Contains(domainName) Then
            GetFQDN = hostName & "." & domainName
        Else
            GetFQDN = hostName
        End If



    End Function
    ''' <summary>
    ''' Validates the three address boxes, sends through SMTP, records the result and closes the
    ''' form. MailHelper_Load also calls it directly when NoInteraction is set, so it runs without
    ''' any user input in that mode.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim fqdn As String = GetFQDN()


        ' To is checked when filled or when CC and BCC are both empty, so at least one recipient
        ' box must pass; with To blank and CC filled, only CC is checked.
        If txtAddress.Text.Trim <> "" OrElse (txtCCAddress.Text.Trim = "" And txtBCCAddress.Text.Trim = "") Then
            Try
                ValidateEmailAddress(txtAddress, True)

            Catch ex As Exception
                ' Selecting the whole text, setting the error icon and returning leaves the form
                ' open so the entry can be corrected.
                txtAddress.Select(0, txtAddress.Text.Length)
                erpEmailAddresses.SetError(txtAddress, ex.Message)
                Return
            End Try

        End If
        If txtCCAddress.Text.Trim <> "" Then
            Try
                ValidateEmailAddress(txtCCAddress, True)

            Catch ex As Exception
                txtCCAddress.Select(0, txtCCAddress.Text.Length)
                erpCCAddresses.SetError(txtCCAddress, ex.Message)
                Return
            End Try

        End If
        If txtBCCAddress.Text.Trim <> "" Then
            Try
                ValidateEmailAddress(txtBCCAddress, True)
            Catch ex As Exception
                txtBCCAddress.Select(0, txtBCCAddress.Text.Length)
                erpBCCAddresses.SetError(txtBCCAddress, ex.Message)
                Return

            End Try

        End If

        ' Reset before the loop so ErrorSMTP can tell whether the current attempt is the last one.
        sentRetries = 0
        'seem to be having smtp relay issues with the no-reply address
        If txtAddress.Text.ToUpper <> "NOREPLY@MAILSENDER.EXAMPLE" Then
            ' Each pass clears the shared flags, configures the session from the fields loaded in
            ' MailHelper_Load, starts the send and polls until an event sets sentState or the wait
            ' count runs out. The loop stops on success (sentResult 0) or once sentRetries reaches
            ' MAX_SENT_RETRIES.
            Do
                Dim i As Integer = 0

                sentState = False
                sentResult = 0
                sentRetries = sentRetries + 1

                'opportunities for asynchronous save/sent info, but ugh...
                'dispense with the disclaimer & immediate sending message to grab clicks


                Trace.WriteLine("starting SMTP send sequence...")
                Dim toAddresses As String
                Dim ccAddresses As String
                Dim bccAddresses As String
                With oSMTP
                    .Server = smtpserver
                    .Password = smtppassword
                    .Username = smtpuser
                    .Port = smtpPort


                    ' The FQDN computed before validation is presented as the client host name on
                    ' every attempt.
                    .ClientHostName = fqdn


                    .ContentTransferEncoding = "quoted-printable"
                    ' Only a loaded authentication setting of 1 selects login authentication;
                    ' otherwise none is used.
                    If smtpAuthentication Then
                        .AuthenticationType = OSSMTP_Plus.SMTPSession.authentication_type.authentication_login
                    Else
                        .AuthenticationType = OSSMTP_Plus.SMTPSession.authentication_type.authentication_none
                    End If

                    .UseSSL = smtpSSL

                    ' Semicolon-separated lists become comma-separated, so a@x; b@y is sent as
                    ' a@x, b@y, then trimmed on assignment.
                    toAddresses = txtAddress.Text.Replace(";", ",")
                    ccAddresses = txtCCAddress.Text.Replace(";", ",")
                    bccAddresses = txtBCCAddress.Text.Replace(";", ",")
                    'always use default from
                    .MailFrom = smtpMailFrom.Trim
                    .SendTo = toAddresses.Trim
                    .CC = ccAddresses.Trim
                    .BCC = bccAddresses.Trim

                    ' The plain subject is replaced by an RFC 2047 encoded-word on the next
                    ' statement: the UTF-8 bytes are Base64 encoded and wrapped, so Hi becomes
                    ' =?utf-8?B?SGk=?=.
                    .MessageSubject = txtSubject.Text
                    'escape to utf-8 to avoid cyrillic/asian squares for filenames on subject/tooltips for HTML-based browser viewers
                    .MessageSubject = "=?utf-8?B?" & System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(txtSubject.Text)) & "?="
                    'add html tags for multiline formatting

                    .MessageText = txtMailNote.Text & vbCrLf & txtSignature.Text
                    ' A configured HTML body takes precedence; the empty last-location argument
                    ' means no last-used value is consulted for it.
                    .MessageHTML = Me.get_mailsetting("PDFMailHTML", "PDFMailDefaultHTML", "")
                    If .MessageHTML.Length = 0 Then
                        ' CRLF pairs are replaced first so each pair yields one <br>; lone LF and
                        ' CR follow. For a, CR, LF, b the result is a<br>b rather than a<br><br>b.
                        ' Note and signature are then joined by one more <br>.
                        Dim HTMLNote As String = txtMailNote.Text.Replace(vbCrLf, "<br>")
                        Dim HTMLSignature As String = txtSignature.Text.Replace(vbCrLf, "<br>")
                        HTMLNote = HTMLNote.Replace(vbLf, "<br>")
                        HTMLNote = HTMLNote.Replace(vbCr, "<br>")
                        HTMLSignature = HTMLSignature.Replace(vbLf, "<br>")
                        HTMLSignature = HTMLSignature.Replace(vbCr, "<br>")
                        .MessageHTML = HTMLNote & "<br>" & HTMLSignature
                    End If
                    ' The r format gives the RFC 1123 pattern in GMT, the form used for mail Date
                    ' headers.
                    .TimeStamp = DateTimeOffset.Now.ToString("r")
                    ' The attachment is added only when a path was loaded; an empty path sends the
                    ' message without one.
                    If (smtpAttachment.Length > 0) Then .Attachments.Add(New OSSMTP_Plus.Attachment(smtpAttachment))

                    ' SendEmail returns before the outcome is known; the success and error events
                    ' report it by setting sentState and sentResult.
                    .SendEmail()
                    ' Each pass sleeps at least 1 ms, so the wait lasts at least about 60 seconds
                    ' before giving up.
                    While sentState = False And i < SEND_TIMEOUT_MILLISECONDS
                        System.Threading.Thread.Sleep(1)
                        i = i + 1

                    End While
                End With
            Loop Until sentResult = 0 Or sentRetries >= MAX_SENT_RETRIES
        End If

        ' If neither event fired and no error number was recorded, the wait counts as timed out.
        ' This also applies when the send was skipped for the no-reply address while sentResult is
        ' still 0.
        If Not sentState And sentResult = 0 Then
            sentResult = WAIT_TIMEOUT
        End If
        ' Str adds a leading space for non-negative numbers, so success is stored as " 0" and a
        ' timeout as " 258".
        SaveResult("BriviRex", PrinterName, "MailHelperResult", Str(sentResult))
        Me.Close()
    End Sub
    ''' <summary>
    ''' Fires once the server accepts the message; zeroing sentResult stops the retry loop and
    ''' setting sentState ends the wait loop.
    ''' </summary>
    Private Sub oSMTP_SendSMTP() Handles oSMTP.SendSMTP
        If (NoInteraction = False) Then
            MsgBox("Message Sent Successfully")
        End If
        sentResult = 0
        sentState = True

    End Sub
    Private Sub oSMTP_CloseSMTP()
        System.Diagnostics.Trace.WriteLine("SMTP closed")
    End Sub
    Private Sub oSMTP_ConnectSMTP()
        System.Diagnostics.Trace.WriteLine("SMTP connected and authenticated")
    End Sub
    ''' <summary>
    ''' Logs the error to the Application event log with the error number as event ID, shows it only
    ''' in interactive mode on the last allowed attempt, then stores the number and sets sentState
    ''' so the wait loop in btnOK_Click exits.
    ''' </summary>
    Private Sub oSMTP_ErrorSMTP(ByVal Number As Integer, ByVal Description As String) Handles oSMTP.ErrorSMTP
        Dim EventLog As System.Diagnostics.EventLog = New System.Diagnostics.EventLog("Application", System.Environment.MachineName, APPNAME)
        EventLog.WriteEntry(Description, EventLogEntryType.Error, Number)
        EventLog.Close()
        If ((NoInteraction = False) And (sentRetries >= MAX_SENT_RETRIES)) Then
            MsgBox(("Error " & Number & ": " & Description & vbCrLf), MsgBoxStyle.Exclamation)
        End If
        System.Diagnostics.Trace.WriteLine("SMTP error number " & CStr(Number))
        sentResult = Number
        sentState = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Status text goes to the trace output between Indent and Unindent so it nests under the
    ''' send-sequence messages.
    ''' </summary>
    Private Sub oSMTP_StatusChanged(ByVal Status As String) Handles oSMTP.StatusChanged
        System.Diagnostics.Trace.Indent()
        System.Diagnostics.Trace.WriteLine(oSMTP.Status)
        System.Diagnostics.Trace.Unindent()
    End Sub

    Private Sub oSMTP_MessageSaved() Handles oSMTP.MessageSaved
        If ((NoInteraction = False)) Then
            MsgBox("Message Saved Successfully")
        End If
        System.Diagnostics.Trace.WriteLine("SMTP message saved")

    End Sub

    ''' <summary>
    ''' Looks up a value under the printer's key in three steps: the SDK name, then the default
    ''' name, then the encrypted last-used value. The last step runs only when LastLocation is not
    ''' empty and the form is interactive or AutoSend is on, and its stored text passes through
    ''' Decrypt before being returned.
    ''' </summary>
    Private Function get_mailsetting(ByVal SDKLocation As String, ByVal DefaultLocation As String, ByVal LastLocation As String) As String
        get_mailsetting = MyGetSetting("BriviRex", PrinterName, SDKLocation, "")
        If get_mailsetting = "" Then
            get_mailsetting = MyGetSetting("BriviRex", PrinterName, DefaultLocation, "")
            If get_mailsetting = "" And (NoInteraction = False OrElse AutoSend = True) And (LastLocation <> "") Then
                get_mailsetting = Decrypt(MyGetSetting("BriviRex", PrinterName, LastLocation, ""), ",:*&%#@?")
            End If
        End If
    End Function
    ''' <summary>
    ''' Starts the program by name when no process of that name runs; otherwise restores the first
    ''' matching process's main window if minimized and brings it to the foreground.
    ''' </summary>
    Private Sub FocusApp(ByVal ExeName As String)
        Dim p As Process() = System.Diagnostics.Process.GetProcessesByName(ExeName)
        If p.Length = 0 Then
            Process.Start(ExeName)
        Else
            If IsIconic(p(0).MainWindowHandle) Then
                ShowWindow(p(0).MainWindowHandle, SW_SHOWNORMAL)
            End If
            SetForegroundWindow(p(0).MainWindowHandle)
        End If
    End Sub
    ''' <summary>
    ''' Opens a new Outlook message with only the subject, the To line and the attachment set, and
    ''' shows it. Exceptions are written to the Application event log instead of propagating, and
    ''' the no-reply address skips the whole step.
    ''' </summary>
    Public Sub SendOutlookMail()
        'seem to be having smtp relay issues with the no-reply address
        If txtAddress.Text.ToUpper <> "NOREPLY@MAILSENDER.EXAMPLE" Then
            Try

                ' Brings a running Outlook forward, or starts it, before the Application object is
                ' created.
                FocusApp("Outlook")
                Dim newApp As NetOffice.OutlookApi._Application = New NetOffice.OutlookApi.Application
                Dim newEmail As NetOffice.OutlookApi._MailItem
                newEmail = newApp.CreateItem(NetOffice.OutlookApi.Enums.OlItemType.olMailItem)
                Dim attachments As NetOffice.OutlookApi.Attachments
                Dim attachment As NetOffice.OutlookApi.Attachment

                With newEmail
                    .Subject = txtSubject.Text
                    .To = txtAddress.Text
                    'verify these boundaries on attachment collection indexing
                    attachments = .Attachments
                    ' The display name is the file name without its folder.
                    attachment = attachments.Add(smtpAttachment, NetOffice.OutlookApi.Enums.OlAttachmentType.olByValue, 1, attachmentStripped)

                    ' Display(True) shows the message modally, so the call returns once the
                    ' message window is closed.
                    .Display(True)
                End With

                newApp = Nothing
                newEmail = Nothing
                attachment = Nothing
                attachments = Nothing

            Catch ex As System.Exception
                Dim EventLog As System.Diagnostics.EventLog = New System.Diagnostics.EventLog("Application", System.Environment.MachineName, APPNAME)
                EventLog.WriteEntry(Err.Number & " ," & ex.Message & " ," & ex.StackTrace, EventLogEntryType.Error, 0)
                EventLog.Close()
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Fills the form and the SMTP fields before the form is shown. A value passed in through
    ''' MailSubject, MailRecipients and the like wins over registry settings; the signature always
    ''' comes from get_mailsetting.
    ''' </summary>
    Private Sub MailHelper_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Call CenterForm(Me, Me.ParentForm)
        If MailSubject = "" Then
            Me.txtSubject.Text = Me.get_mailsetting("PDFMailSubject", "PDFMailDefaultSubject", "")

        Else
            Me.txtSubject.Text = MailSubject
        End If
        If MailRecipients = "" Then
            Me.txtAddress.Text = Me.get_mailsetting("PDFMailRecipients", "PDFMailDefaultRecipients", LAST_ADDRESS)
        Else
            Me.txtAddress.Text = MailRecipients
        End If
        If MailNote = "" Then
            Me.txtMailNote.Text = Me.get_mailsetting("PDFMailNote", "PDFMailDefaultNote", LAST_MAILNOTE)
        Else
            Me.txtMailNote.Text = MailNote

        End If
        Me.txtSignature.Text = Me.get_mailsetting("PDFMailSignature", "PDFMailDefaultSignature", LAST_SIGNATURE)

        If MailCCAddress = "" Then
            Me.txtCCAddress.Text = Me.get_mailsetting("PDFMailCCRecipients", "PDFMailDefaultCCRecipients", LAST_CCADDRESS)
        Else
            Me.txtCCAddress.Text = MailCCAddress
        End If
        If MailBCCAddress = "" Then
            Me.txtBCCAddress.Text = Me.get_mailsetting("PDFMailBCCRecipients", "PDFMailDefaultBCCRecipients", LAST_BCCADDRESS)
        Else
            Me.txtBCCAddress.Text = MailBCCAddress
        End If
        ' The attachment path comes from MailAttachment when set, otherwise from the
        ' SMTPAttachment setting.
        If MailAttachment = "" Then
            smtpAttachment = MyGetSetting("BriviRex", PrinterName, "SMTPAttachment", "")
        Else
            smtpAttachment = MailAttachment
        End If

        ' InStrRev is 1-based while Substring is 0-based, so passing the slash position skips the
        ' slash itself: for C:\out\doc.pdf the slash is at 7 and Substring(7) gives doc.pdf.
        ' Without any slash the whole trimmed path is used.
        Dim lastSlash As Integer = InStrRev(smtpAttachment.Trim, "\")
        If lastSlash = 0 Then
            attachmentStripped = smtpAttachment.Trim
        Else
            attachmentStripped = smtpAttachment.Trim.Substring(lastSlash)
        End If

        lblAttachment.Text = attachmentStripped

        ' A subject still empty after all lookups becomes the file name followed by attached.
        If Me.txtSubject.Text = "" Then
            Me.txtSubject.Text = attachmentStripped & " attached"
        End If

        ' Each SMTP setting below follows the same order: a plain per-printer value, then an
        ' encrypted per-printer value, then an encrypted default under a fixed product key; the
        ' first non-empty result wins.
        smtpMailFrom = MyGetSetting("BriviRex", PrinterName, "PDFMailFrom", "")
        If smtpMailFrom = "" Then
            smtpMailFrom = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPFromEncrypted", ""), ",:*&%#@?")
            If smtpMailFrom = "" Then
                smtpMailFrom = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultFromEncrypted", ""), ",:*&%#@?")
            End If
        End If

        smtpserver = MyGetSetting("BriviRex", PrinterName, "PDFMailServerName", "")

        If smtpserver = "" Then
            smtpserver = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPServerNameEncrypted", ""), ",:*&%#@?")
            If smtpserver = "" Then
                smtpserver = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultServerNameEncrypted", ""), ",:*&%#@?")
            End If
        End If

        smtpuser = MyGetSetting("BriviRex", PrinterName, "PDFMailUserName", "")

        If smtpuser = "" Then
            smtpuser = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPUserNameEncrypted", ""), ",:*&%#@?")
            If smtpuser = "" Then
                smtpuser = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultUserNameEncrypted", ""), ",:*&%#@?")
            End If
        End If


        Dim portSetting As String = MyGetSetting("BriviRex", PrinterName, "PDFMailPort", "")
        If portSetting = "" Then
            portSetting = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPPortEncrypted", ""), ",:*&%#@?")
            If portSetting = "" Then
                portSetting = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultPortEncrypted", ""), ",:*&%#@?")
            End If
        End If

        ' An empty port after all three lookups falls back to 25; otherwise the text is converted,
        ' so 587 gives port 587.
        If portSetting = "" Then
            smtpPort = 25
        Else
            smtpPort = CType(portSetting, Integer)
        End If

        smtppassword = MyGetSetting("BriviRex", PrinterName, "PDFMailPassword", "")

        If smtppassword = "" Then
            smtppassword = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPPasswordEncrypted", ""), ",:*&%#@?")
            If smtppassword = "" Then
                smtppassword = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultPasswordEncrypted", ""), ",:*&%#@?")
            End If
        End If


        Dim useAuthentication As String = MyGetSetting("BriviRex", PrinterName, "PDFMailAuthentication", "")
        If useAuthentication = "" Then
            useAuthentication = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPAuthenticationEncrypted", ""), ",:*&%#@?")
            If useAuthentication = "" Then
                useAuthentication = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultAuthenticationEncrypted", ""), ",:*&%#@?")
            End If
        End If
        ' Only the exact text 1 turns authentication on; any other value leaves the field at its
        ' False default.
        If useAuthentication = "1" Then
            smtpAuthentication = True
        End If

        Dim requireSSL As String = MyGetSetting("BriviRex", PrinterName, "PDFMailRequireSSL", "")
        If requireSSL = "" Then
            requireSSL = Decrypt(MyGetSetting("BriviRex", PrinterName, "PDFMailRequireSSLEncrypted", ""), ",:*&%#@?")
            If requireSSL = "" Then
                requireSSL = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "PDFMailDefaultRequireSSLEncrypted", ""), ",:*&%#@?")
            End If
        End If
        ' SSL follows the same rule: only 1 enables it.
        If requireSSL = "1" Then
            smtpSSL = True
        End If
        ' Setting Checked here raises chkAutoSend_CheckedChanged, so in interactive mode with
        ' AutoSend on, the confirmation prompt appears while the form loads.
        Me.chkAutoSend.Checked = AutoSend
        If bDisableAutoSend Then Me.chkAutoSend.Visible = False
        ' With NoInteraction the send runs straight from Load, and btnOK_Click closes the form
        ' afterwards; otherwise a MailHelperEnabled value of 2 hands the message to Outlook and
        ' closes the form without using SMTP.
        If NoInteraction Then
            btnOK_Click(sender, e)
        Else
            Dim useOutlook As String = MyGetSetting("BriviRex", PrinterName, "MailHelperEnabled", "")
            If (Not (IsNothing(useOutlook)) And useOutlook.Length >= 1) Then
                If CInt(useOutlook) = 2 Then
                    Me.SendOutlookMail()
                    Me.Close()
                End If
            End If


        End If
    End Sub

    'error provider eval on validation 

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' Turning off validation on the address boxes lets the form close even when one of them
        ' holds an invalid address, since a cancelled Validating event would otherwise keep focus
        ' there.
        txtAddress.CausesValidation = False
        txtCCAddress.CausesValidation = False
        txtBCCAddress.CausesValidation = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' Stores the value encrypted under the given name, or removes the name when the value is
    ''' empty; DeleteSetting raises an error when the setting does not exist, which is ignored here.
    ''' </summary>
    Private Sub SaveOrDeleteSetting(ByVal company As String, ByVal PrinterName As String, ByVal last_value As String, ByVal encrypt_val As String)
        If encrypt_val <> "" Then
            MySaveSetting(company, PrinterName, last_value, Encrypt(encrypt_val, ",:*&%#@?"))
        Else
            Try
                DeleteSetting(company, PrinterName, last_value)
            Catch ex As Exception

            End Try
        End If

    End Sub
    ''' <summary>
    ''' Persists the current box contents as the last-used values that get_mailsetting reads back,
    ''' so clearing a box deletes its saved value; the auto-send choice is saved as 1 or 0.
    ''' </summary>
    Private Sub MailHelper_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        SaveOrDeleteSetting("BriviRex", PrinterName, LAST_ADDRESS, txtAddress.Text)
        SaveOrDeleteSetting("BriviRex", PrinterName, LAST_MAILNOTE, txtMailNote.Text)
        SaveOrDeleteSetting("BriviRex", PrinterName, LAST_SIGNATURE, txtSignature.Text)
        SaveOrDeleteSetting("BriviRex", PrinterName, LAST_CCADDRESS, txtCCAddress.Text)
        SaveOrDeleteSetting("BriviRex", PrinterName, LAST_BCCADDRESS, txtBCCAddress.Text)

        If chkAutoSend.Checked = True Then
            MySaveSetting("BriviRex", PrinterName, "PDFMailAutoSend", "1")
        Else
            MySaveSetting("BriviRex", PrinterName, "PDFMailAutoSend", "0")
        End If

    End Sub
    ''' <summary>
    ''' A close from the window's system menu or title-bar button arrives as WM_SYSCOMMAND with
    ''' SC_CLOSE; validation on the address boxes is switched off first, as in btnCancel_Click, so
    ''' an invalid entry cannot block the close.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef M As Message)
        If M.Msg = WM_SYSCOMMAND Then
            Select Case M.WParam.ToInt32
                Case SC_CLOSE
                    txtAddress.CausesValidation = False
                    txtCCAddress.CausesValidation = False
                    txtBCCAddress.CausesValidation = False
            End Select
        End If
        MyBase.WndProc(M)
    End Sub

    ''' <summary>
    ''' Clears the error icon once the box passes validation.
    ''' </summary>
    Private Sub txtAddress_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtAddress.Validated
        erpEmailAddresses.SetError(CType(sender, TextBox), "")
    End Sub

    Private Sub txtCCAddress_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtCCAddress.Validated
        erpCCAddresses.SetError(CType(sender, TextBox), "")
    End Sub

    Private Sub txtBCCAddress_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtBCCAddress.Validated
        erpBCCAddresses.SetError(CType(sender, TextBox), "")
    End Sub

    'invalid and blank addresses
    Private Sub txtAddress_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtAddress.Validating
        ' Unlike the CC and BCC handlers, this calls ValidateEmailAddress even when the box is
        ' blank.
        Dim t As TextBox = CType(sender, TextBox)
        Try
            ValidateEmailAddress(t, False)


        Catch ex As Exception
            ' Cancelling keeps focus in the box until the address passes or validation is switched
            ' off by a close.
            e.Cancel = True
            t.Select(0, t.Text.Length)
            erpEmailAddresses.SetError(t, ex.Message)

        End Try

    End Sub

    'invalid addresses; blank is OK
    Private Sub txtCCAddress_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtCCAddress.Validating
        Dim t As TextBox = CType(sender, TextBox)
        ' A blank CC box skips the check entirely.
        If txtCCAddress.Text.Trim <> "" Then
            Try
                ValidateEmailAddress(t, False)


            Catch ex As Exception
                e.Cancel = True
                t.Select(0, t.Text.Length)
                erpCCAddresses.SetError(t, ex.Message)

            End Try
        End If
    End Sub

    'invalid addresses; blank is OK
    Private Sub txtBCCAddress_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBCCAddress.Validating
        Dim t As TextBox = CType(sender, TextBox)
        If txtBCCAddress.Text.Trim <> "" Then
            Try
                ValidateEmailAddress(t, False)


            Catch ex As Exception
                e.Cancel = True
                t.Select(0, t.Text.Length)
                erpBCCAddresses.SetError(t, ex.Message)

            End Try
        End If
    End Sub

    Private Sub MailHelper_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated

    End Sub
    ''' <summary>
    ''' Shows the address picker on the address list whose contacts folder matches the default
    ''' Contacts folder, then writes the chosen recipients into the To, CC and BCC boxes by type,
    ''' joined with commas. A box is replaced only when at least one recipient of its type was
    ''' picked: the counters i, j and k make the first address of each type overwrite the box and
    ''' later ones append.
    ''' </summary>
    Private Sub Outlook_Address()
        Try
            Dim oApp As NetOffice.OutlookApi._Application = New NetOffice.OutlookApi.Application
            Dim oNS As NetOffice.OutlookApi._NameSpace = oApp.Session

            Dim oFCs As NetOffice.OutlookApi.Folder = DirectCast(oNS.GetDefaultFolder(NetOffice.OutlookApi.Enums.OlDefaultFolders.olFolderContacts), NetOffice.OutlookApi.Folder)
            Dim oALs As NetOffice.OutlookApi.AddressLists = oNS.AddressLists


            For Each oAL As NetOffice.OutlookApi.AddressList In oALs

                Dim oFC As NetOffice.OutlookApi.Folder = DirectCast(oAL.GetContactsFolder(), NetOffice.OutlookApi.Folder)

                If Not oFC Is Nothing Then

                    ' Entry IDs are compared through the session, since two IDs for the same
                    ' folder need not match as strings.
                    If oNS.CompareEntryIDs(oFCs.EntryID, oFC.EntryID) Then

                        Dim oSND As NetOffice.OutlookApi.SelectNamesDialog = oNS.GetSelectNamesDialog
                        oSND.InitialAddressList = oAL
                        oSND.Display()
                        If oSND.Recipients.Count > 0 Then
                            Dim i As Integer = 0
                            Dim j As Integer = 0
                            Dim k As Integer = 0
                            For Each oRecipient As NetOffice.OutlookApi.Recipient In oSND.Recipients
                                Dim sID As String = oRecipient.EntryID
                                ' Each recipient is resolved to its address entry so the plain
                                ' address, not the display name, goes into the box.
                                Dim oAE As NetOffice.OutlookApi.AddressEntry = oNS.GetAddressEntryFromID(sID)
                                If oRecipient.Type = NetOffice.OutlookApi.Enums.OlMailRecipientType.olTo Then
                                    If i = 0 Then
                                        txtAddress.Text = ""
                                    Else
                                        txtAddress.Text = txtAddress.Text & ","
                                    End If
                                    i = i + 1
                                    txtAddress.Text = txtAddress.Text + oAE.Address

                                ElseIf oRecipient.Type = NetOffice.OutlookApi.Enums.OlMailRecipientType.olCC Then
                                    If j = 0 Then
                                        txtCCAddress.Text = ""
                                    Else
                                        txtCCAddress.Text = txtCCAddress.Text & ","
                                    End If
                                    j = j + 1
                                    txtCCAddress.Text = txtCCAddress.Text + oAE.Address

                                ElseIf oRecipient.Type = NetOffice.OutlookApi.Enums.OlMailRecipientType.olBCC Then
                                    If k = 0 Then
                                        txtBCCAddress.Text = ""
                                    Else
                                        txtBCCAddress.Text = txtBCCAddress.Text & ","
                                    End If
                                    k = k + 1
                                    txtBCCAddress.Text = txtBCCAddress.Text + oAE.Address

                                End If

                            Next
                        End If

                    End If
                End If
            Next
        Catch ex As Exception
            Dim EventLog As System.Diagnostics.EventLog = New System.Diagnostics.EventLog("Application", System.Environment.MachineName, APPNAME)
            EventLog.WriteEntry(Err.Number & " ," & ex.Message & " ," & ex.StackTrace, EventLogEntryType.Error, 0)
            EventLog.Close()
            ' Error number 287 gets its own message to the user; any other failure is only logged.
            If (Err.Number = 287) Then

                MsgBox("Access to the Outlook address book was denied.")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The To, CC and BCC buttons all open the same picker, which fills all three boxes from the
    ''' types chosen in the dialog; any exception it lets through is logged and reported as a
    ''' missing address book.
    ''' </summary>
    Private Sub btnAddressBook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddressBook.Click
        Try

            Outlook_Address()
        Catch ex As Exception


            Dim EventLog As System.Diagnostics.EventLog = New System.Diagnostics.EventLog("Application", System.Environment.MachineName, APPNAME)
            EventLog.WriteEntry(Err.Number & " ," & ex.Message & " ," & ex.StackTrace, EventLogEntryType.Error, 0)
            EventLog.Close()
            MsgBox("Could not locate address book. This feature requires Outlook 2007 or above.")

        End Try
    End Sub

    ''' <summary>
    ''' Same picker as btnAddressBook_Click; the button pressed does not change which box is filled.
    ''' </summary>
    Private Sub btnCC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCC.Click


        Try
            Outlook_Address()

        Catch ex As Exception


            Dim EventLog As System.Diagnostics.EventLog = New System.Diagnostics.EventLog("Application", System.Environment.MachineName, APPNAME)
            EventLog.WriteEntry(Err.Number & " ," & ex.Message & " ," & ex.StackTrace, EventLogEntryType.Error, 0)
            EventLog.Close()
            MsgBox("Could not locate address book. This feature requires Outlook 2007 or above.")

        End Try
    End Sub

    Private Sub btnBCC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBCC.Click
        Try
            Outlook_Address()

        Catch ex As Exception

            Dim EventLog As System.Diagnostics.EventLog = New System.Diagnostics.EventLog("Application", System.Environment.MachineName, APPNAME)
            EventLog.WriteEntry(Err.Number & " ," & ex.Message & " ," & ex.StackTrace, EventLogEntryType.Error, 0)
            EventLog.Close()
            MsgBox("Could not locate address book. This feature requires Outlook 2007 or above.")

        End Try

    End Sub

    ''' <summary>
    ''' Only in interactive mode: checking the box asks for confirmation and Cancel unchecks it
    ''' again, which raises this handler once more but skips the prompt since the box is then
    ''' unchecked.
    ''' </summary>
    Private Sub chkAutoSend_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoSend.CheckedChanged

        If (NoInteraction = False) Then
            If (chkAutoSend.CheckState() = CheckState.Checked) Then
                Dim result As DialogResult = MessageBox.Show("Future e-mail will be sent automatically using these settings with no prompts. Run ""Configure Win2PDF Mail Helper"" from the Start menu to cancel.", APPNAME, MessageBoxButtons.OKCancel, MessageBoxIcon.Information)
                If result = DialogResult.Cancel Then
                    chkAutoSend.Checked = False
                End If

            End If
        End If
    End Sub
End Class
