' Job 6: deleting the PDF after mailing, started as the printer driver starts the program.
Public Class DriverTests
    Inherits Harness

    <Fact>
    Public Sub QuietDeleteMailsTheGivenPdfAndDeletesItAlone()
        Configure(SmtpPort())
        Dim older As String = MakePdf("older.pdf")
        MySaveSetting(WIN2PDF_COMPANY, Printer, SMTP_ATTACHMENT, older)
        Dim pdf As String = MakePdf("new.pdf")
        Dim content As Byte() = IO.File.ReadAllBytes(pdf)
        Run({"QUIETDELETE", Printer, pdf, "to@example.org", "", "", "Deleted", "Note"})

        Assert.Contains(Convert.ToBase64String(content), Mails().Single())
        Assert.False(IO.File.Exists(pdf))
        Assert.True(IO.File.Exists(older))
    End Sub
End Class
