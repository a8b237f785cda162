Imports System.Reflection
Imports System.Text.RegularExpressions

' Jobs 3, 4, 5 and 9: composing and sending by SMTP to a real server on 127.0.0.1, and the rules
' they rest on.
Public Class SendTests
    Inherits Harness

    ''' <summary>
    ''' Handler for Run's onForm that presses the compose form's OK, which sends; passed with
    ''' AddressOf when nothing else is needed.
    ''' </summary>
    Private Shared Sub ClickSend(ByVal f As Form)
        CType(f, MailHelper.MailHelper).btnOK.PerformClick()
    End Sub

    <Fact>
    Public Sub SendMailsTheComposedMessageWithThePdf()
        Configure(SmtpPort())
        ' A non-ASCII name checks that it reaches the subject intact through the UTF-8 encoded
        ' word that DecodedSubject undoes.
        Dim pdf As String = MakePdf("résumé.pdf")
        ' Arguments run printer, PDF, To, CC, BCC, subject, note. CC holds two addresses split by
        ' a semicolon, and the subject is empty, so it is expected to become the PDF's name plus "
        ' attached".
        Run({Printer, pdf, "to@example.org", "cc@example.org;cc2@example.org", "bcc@example.org", "", "Line one" & vbCrLf & "Line two"},
            Sub(f)
                CType(f, MailHelper.MailHelper).txtSignature.Text = "Regards"
                ClickSend(f)
            End Sub)

        Dim mail As String = Mails().Single()
        ' The Mailbox handler writes X-RcptTo from the SMTP envelope, so BCC shows here and the
        ' semicolon list comes out as two recipients.
        Assert.Contains("X-RcptTo: to@example.org, cc@example.org, cc2@example.org, bcc@example.org", mail)
        Assert.Equal("résumé.pdf attached", DecodedSubject(mail))
        ' The note's CRLF becomes separate lines of the text part, with the signature as the last
        ' line; the HTML part joins the same lines with <br>.
        Assert.Matches("text/plain(.+\n)+\nLine one\nLine two\nRegards\n", mail)
        Assert.Contains("Line one<br>Line two<br>Regards", mail)
        Assert.Contains(Convert.ToBase64String(IO.File.ReadAllBytes(pdf)), mail)
        Assert.Equal({"Message Sent Successfully"}, Boxes)
        ' The stored result is the error number after a space: " 0" on success.
        Assert.Equal(" 0", Setting("MailHelperResult"))
        ' LastEmail is stored encrypted with the test key, so its raw value must differ from the
        ' address and decrypt back to it.
        Assert.NotEqual("to@example.org", Setting("LastEmail"))
        Assert.Equal("to@example.org", Decrypt(Setting("LastEmail"), Key))
    End Sub

    <Fact>
    Public Sub AFailedSendShowsTheErrorLogsItAndStoresItsNumber()
        ' With no server on the port the send fails. The number is not pinned: it need only match
        ' across the box, the stored result and the event log's InstanceID.
        Configure(FreePort())
        Run({Printer, MakePdf("a.pdf"), "to@example.org", "", "", "Subject", "Note"}, AddressOf ClickSend)

        Dim box As String = Boxes.Single()
        ' The box is expected to begin "Error <number>: "; an empty capture means no number was
        ' shown.
        Dim number As String = Regex.Match(box, "^Error (\d+): ").Groups(1).Value
        Assert.NotEqual("", number)
        Assert.Equal(" " & number, Setting("MailHelperResult"))
        Assert.Contains("InstanceID: " & number, EventLogText())
    End Sub

    <Fact>
    Public Sub QuietSendsWithNoWindowOrBoxAndAStoredHtmlBodyIsUsed()
        Configure(SmtpPort())
        ' A stored PDFMailHTML is expected to be sent as the HTML body in place of one built from
        ' the note.
        MySaveSetting(WIN2PDF_COMPANY, Printer, "PDFMailHTML", "<p>stored</p>")
        Dim windows As Integer = 0
        ' The counter stays 0 only if QUIET opens no form at all.
        Run({"QUIET", Printer, MakePdf("a.pdf"), "to@example.org", "", "", "Quiet", "Note"}, Sub(f) windows += 1)

        Dim mail As String = Mails().Single()
        Assert.Equal("Quiet", DecodedSubject(mail))
        Assert.Contains("<p>stored</p>", mail)
        Assert.Equal(0, windows)
        Assert.Empty(Boxes)
        Assert.Equal(" 0", Setting("MailHelperResult"))
    End Sub

    <Fact>
    Public Sub AutoSendSendsUnattendedToTheLastUsedAddress()
        Configure(SmtpPort())
        MySaveSetting(WIN2PDF_COMPANY, Printer, "LastEmail", Encrypt("last@example.org", Key))
        MySaveSetting(WIN2PDF_COMPANY, Printer, REGSTR_MAIL_AUTO_SEND, "1")
        ' The PDF path is stored as the driver stores it, so Main with only the printer has all it
        ' needs to send unattended to the decrypted LastEmail.
        MySaveSetting(WIN2PDF_COMPANY, Printer, SMTP_ATTACHMENT, MakePdf("auto.pdf"))
        Run({Printer})

        Dim mail As String = Mails().Single()
        Assert.Contains("X-RcptTo: last@example.org", mail)
        ' The subject again defaults to the PDF's file name plus " attached".
        Assert.Equal("auto.pdf attached", DecodedSubject(mail))
        Assert.Empty(Boxes)
    End Sub

    <Fact>
    Public Sub TickingAutoSendAsksFirstAndHideAutoSendHidesIt()
        Configure(FreePort())
        ' Cancel answers the confirmation box that ticking auto-send opens, so the tick is
        ' expected to be undone and "0" stored.
        BoxAnswer = DialogResult.Cancel
        ' Starts True so that an onForm that never runs fails the assertion below.
        Dim ticked As Boolean = True
        Run({Printer}, Sub(f)
                           Dim form As MailHelper.MailHelper = CType(f, MailHelper.MailHelper)
                           form.chkAutoSend.Checked = True
                           ticked = form.chkAutoSend.Checked
                           form.btnCancel.PerformClick()
                       End Sub)
        Assert.False(ticked)
        Assert.StartsWith("Future e-mail will be sent automatically", Boxes.Single())
        Assert.Equal("0", Setting(REGSTR_MAIL_AUTO_SEND))

        ' The second run reads this stored setting, which is expected to hide the checkbox.
        MySaveSetting(WIN2PDF_COMPANY, Printer, SMTP_DISABLE_AUTO_SEND, "1")
        Dim visible As Boolean = True
        Run({Printer}, Sub(f)
                           Dim form As MailHelper.MailHelper = CType(f, MailHelper.MailHelper)
                           visible = form.chkAutoSend.Visible
                           form.btnCancel.PerformClick()
                       End Sub)
        Assert.False(visible)
    End Sub

    <Fact>
    Public Sub InvalidAddressesAreMarkedAndRefusedAndABlankToPassesWithACc()
        Configure(SmtpPort())
        Dim marks As New List(Of String)
        ' Starts at -1 so that an unset value fails the check for 0.
        Dim mailsAfterRefusal As Integer = -1
        Run({Printer, MakePdf("a.pdf"), "not-an-address", "", "bcc-without-at.example.org", "Subject", "Note"},
            Sub(f)
                Dim form As MailHelper.MailHelper = CType(f, MailHelper.MailHelper)
                ' First click: the invalid To is marked. Second: To is valid, but the BCC without
                ' "@" is marked and nothing is sent. Third: To and BCC are blank and a valid CC
                ' alone is enough to send.
                ClickSend(form)
                marks.Add(form.erpEmailAddresses.GetError(form.txtAddress))
                form.txtAddress.Text = "to@example.org"
                ClickSend(form)
                marks.Add(form.erpBCCAddresses.GetError(form.txtBCCAddress))
                mailsAfterRefusal = Mails().Length
                form.txtAddress.Text = ""
                form.txtBCCAddress.Text = ""
                form.txtCCAddress.Text = "cc@example.org"
                ClickSend(form)
            End Sub)

        Assert.All(marks, Sub(mark) Assert.StartsWith("E-mail address must be valid", mark))
        Assert.Equal(2, marks.Count)
        Assert.Equal(0, mailsAfterRefusal)
        Assert.Contains("X-RcptTo: cc@example.org" & vbLf, Mails().Single())
    End Sub

    <Fact>
    Public Sub TheNoReplyAddressIsNotSentAndStoresTheTimeoutResult()
        Configure(SmtpPort())
        ' Sending to this address is expected to store " 258" without reaching the server.
        Run({Printer, MakePdf("a.pdf"), "noreply@mailsender.example", "", "", "Subject", "Note"}, AddressOf ClickSend)

        Assert.Empty(Mails())
        Assert.Equal(" 258", Setting("MailHelperResult"))
    End Sub

    <Fact>
    Public Sub LastUsedValuesFillInOnlyWhenInteractiveOrAutoSending()
        ' The form is built but never shown; its private get_mailsetting is called by reflection
        ' with the printer's setting name, the default's name and the last-used name.
        PrinterName = Printer
        MySaveSetting(WIN2PDF_COMPANY, Printer, "LastEmail", Encrypt("last@example.org", Key))
        Dim form As New MailHelper.MailHelper
        Dim lookup As Func(Of String) = Function() CStr(GetType(MailHelper.MailHelper).GetMethod("get_mailsetting", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {"PDFMailRecipients", "PDFMailDefaultRecipients", "LastEmail"}))

        ' With neither PDFMailRecipients nor PDFMailDefaultRecipients stored, an interactive
        ' lookup falls back to the decrypted LastEmail. Under NoInteraction it yields "" unless
        ' AutoSend is also set. A stored default then wins over LastEmail, and the printer's own
        ' value wins over both.
        Assert.Equal("last@example.org", lookup())
        NoInteraction = True
        Assert.Equal("", lookup())
        AutoSend = True
        Assert.Equal("last@example.org", lookup())
        MySaveSetting(WIN2PDF_COMPANY, Printer, "PDFMailDefaultRecipients", "default@example.org")
        Assert.Equal("default@example.org", lookup())
        MySaveSetting(WIN2PDF_COMPANY, Printer, "PDFMailRecipients", "printer@example.org")
        Assert.Equal("printer@example.org", lookup())
    End Sub
End Class
