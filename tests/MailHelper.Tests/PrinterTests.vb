' Job 2: choosing the printer from this machine's CUPS printers. .ci/run adds PdfMail, whose driver
' is the one SelectPrinter.vb looks for, and Laser, whose driver is another.
Public Class PrinterTests
    Inherits Harness

    <Fact>
    Public Sub TheOnePrinterWithTheDriverIsChosenWithoutAClick()
        Dim forms As New List(Of String)
        Run({"CONFIG"}, Sub(f)
                            forms.Add(f.GetType().Name)
                            CType(f, mailsettings).btnCancel.PerformClick()
                        End Sub)

        Assert.Equal({"mailsettings"}, forms)
        Assert.Equal("PdfMail", PrinterName)
    End Sub
End Class
