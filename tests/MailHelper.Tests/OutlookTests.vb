Imports Microsoft.Win32

' Jobs 7 and 8: handing the mail to Outlook and picking recipients from its address book, through
' the Outlook stand-in.
Public Class OutlookTests
    Inherits Harness

    ''' <summary>
    ''' With MAILHELPER_ENABLED stored as 2, the run is expected to end in an Outlook draft instead
    ''' of an SMTP send: the server is started and configured here, yet Mails() must stay empty
    ''' afterwards.
    ''' </summary>
    <Fact>
    Public Sub TheOutlookMailMethodHandsTheRecipientSubjectAndPdfToOutlook()
        Configure(SmtpPort())
        ' Makes the printer's own key, as the driver does, before the DWORD value is stored in it.
        Registry.CurrentUser.CreateSubKey("Software\" & WIN2PDF_COMPANY & "\" & Printer).Close()
        MySaveSettingDword(WIN2PDF_COMPANY, Printer, MAILHELPER_ENABLED, 2)
        ' FocusApp starts the Outlook stand-in, which the build puts beside the tests.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim draft As New IO.StringWriter
        Dim standardOutput As IO.TextWriter = Console.Out
        Console.SetOut(draft)
        Dim pdf As String = MakePdf("report.pdf")
        Try
            Run({Printer, pdf, "to@example.org", "", "", "For Outlook", "Note"})
        Finally
            ' Restored in Finally so that a failing run leaves later tests writing to the real
            ' output.
            Console.SetOut(standardOutput)
        End Try

        ' The attachment line is "DisplayName (Source)": the display name is the PDF's file name
        ' and the source the Windows-form path MakePdf returned.
        Assert.Contains("To: to@example.org" & vbLf & "Subject: For Outlook" & vbLf & "Attachment: report.pdf (" & pdf & ")", draft.ToString().Replace(vbCr, ""))
        Assert.Empty(Mails())
    End Sub

    <Fact>
    Public Sub AddressBookPicksFillEachFieldByTypeAndAMissingBookChangesNothing()
        ' Nothing listens on this port; the test only edits fields and cancels.
        Configure(FreePort())
        Dim book As String = IO.Path.Combine(Work, "contacts.txt")
        ' Ann Lee's second address, and an address typed into the dialog, which has no contact.
        IO.File.WriteAllLines(book, {"Ann Lee;ann@example.org;To", ";bo@example.org;To", "Ann Lee;ann@home.example;Bcc"})
        ' Holds To, CC and BCC after each click: first with the book missing, then with it
        ' present.
        Dim fields As New List(Of String)
        Run({Printer, MakePdf("a.pdf"), "old@example.org", "keep@example.org", "", "Subject", "Note"},
            Sub(f)
                Dim form As MailHelper.MailHelper = CType(f, MailHelper.MailHelper)
                Environment.SetEnvironmentVariable("OUTLOOK_ADDRESS_BOOK", book & ".missing")
                form.btnAddressBook.PerformClick()
                fields.AddRange({form.txtAddress.Text, form.txtCCAddress.Text, form.txtBCCAddress.Text})
                Environment.SetEnvironmentVariable("OUTLOOK_ADDRESS_BOOK", book)
                form.btnBCC.PerformClick()
                fields.AddRange({form.txtAddress.Text, form.txtCCAddress.Text, form.txtBCCAddress.Text})
                form.btnCancel.PerformClick()
            End Sub)

        Assert.Equal({"old@example.org", "keep@example.org", "", "ann@example.org,bo@example.org", "keep@example.org", "ann@home.example"}, fields)
        Assert.Contains("The Outlook address book could not be opened.", EventLogText())
        Assert.Empty(Boxes)
    End Sub
End Class
