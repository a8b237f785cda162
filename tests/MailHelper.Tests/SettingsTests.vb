Imports Microsoft.Win32

' Job 1: the mail settings, and the settings helpers and encryption it rests on.
Public Class SettingsTests
    Inherits Harness

    ''' <summary>
    ''' The first run saves through OK. The second run reopens the form and cancels, so the only way
    ''' the fields can come back filled is by loading the stored settings.
    ''' </summary>
    <Fact>
    Public Sub SettingsSavedWithOkAreStoredEncryptedPerPrinterAndAsDefaultAndLoadBack()
        ' Run opens the form for the CONFIG argument and this printer, then hands the form to the
        ' callback, which drives its controls.
        Run({"CONFIG", Printer}, Sub(f)
                                     Dim settings As mailsettings = CType(f, mailsettings)
                                     settings.txtSMTPServerName.Text = "mail.example.org"
                                     settings.txtSMTPFrom.Text = "me@example.org"
                                     settings.txtSMTPPort.Text = "2525"
                                     settings.btnOK.PerformClick()
                                 End Sub)

        ' The saved server name must be ciphertext that Decrypt turns back into the text typed,
        ' under the same Key.
        Dim stored As String = Setting(SMTP_SERVERNAME_ENCRYPTED)
        Assert.NotEqual("mail.example.org", stored)
        Assert.Equal("mail.example.org", Decrypt(stored, Key))
        ' The same ciphertext is also expected in the product's shared section under the default
        ' name, so the other printers can pick it up as a default.
        Assert.Equal(stored, MyGetSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, SMTP_DEFAULT_SERVERNAME_ENCRYPTED))
        ' CodeBase is a URI, so LocalPath turns it into a file path. The stored helper path is the
        ' folder of the assembly holding mailsettings, ending in a backslash.
        Assert.Equal(IO.Path.GetDirectoryName(New Uri(GetType(mailsettings).Assembly.CodeBase).LocalPath) & "\", Setting(MAILHELPER_PATH))
        Dim loaded As String() = Nothing
        Run({"CONFIG", Printer}, Sub(f)
                                     Dim settings As mailsettings = CType(f, mailsettings)
                                     loaded = {settings.txtSMTPServerName.Text, settings.txtSMTPFrom.Text, settings.txtSMTPPort.Text}
                                     settings.btnCancel.PerformClick()
                                 End Sub)
        Assert.Equal({"mail.example.org", "me@example.org", "2525"}, loaded)
    End Sub

    <Fact>
    Public Sub PortCheckRefusesANonNumericPortAndCancelSavesNothing()
        ' These start at values the checks below reject, so the test passes only if the callback
        ' really sets them.
        Dim valid As Boolean = True
        Dim mark As String = ""
        Run({"CONFIG", Printer}, Sub(f)
                                     Dim settings As mailsettings = CType(f, mailsettings)
                                     settings.txtSMTPFrom.Text = "me@example.org"
                                     settings.txtSMTPPort.Text = "25x"
                                     ' ValidateChildren runs the controls' Validating handlers and
                                     ' returns False when one of them refuses its input, here the
                                     ' port "25x".
                                     valid = settings.ValidateChildren()
                                     mark = settings.erpPort.GetError(settings.txtSMTPPort)
                                     settings.btnCancel.PerformClick()
                                 End Sub)

        Assert.False(valid)
        Assert.NotEqual("", mark)
        ' Exactly one message box is expected, carrying the numeric-value warning.
        Assert.Equal({"Please enter a numeric value"}, Boxes)
        ' The refused port is never written, so reading the setting gives the empty string.
        Assert.Equal("", Setting(SMTP_PORT_ENCRYPTED))
    End Sub

    <Fact>
    Public Sub TheSettingsOfferToStopAutoSendWhenItIsOn()
        MySaveSetting(WIN2PDF_COMPANY, Printer, REGSTR_MAIL_AUTO_SEND, "1")
        ' The confirmation is answered Yes, so the form is expected to switch auto-send from "1"
        ' to "0" even though Cancel follows.
        BoxAnswer = DialogResult.Yes
        Run({"CONFIG", Printer}, Sub(f) CType(f, mailsettings).btnCancel.PerformClick())

        Assert.Equal({"Auto-send email is enabled. Stop Auto-sending email?"}, Boxes)
        Assert.Equal("0", Setting(REGSTR_MAIL_AUTO_SEND))
    End Sub

    <Fact>
    Public Sub ProviderPresetAndMailMethodSwitchTheFields()
        ' The states are gathered in order and compared in one go: user name off at first, then
        ' port 587, SSL on and user name on after the Gmail host, then server and user name off
        ' once Outlook is chosen.
        Dim seen As New List(Of Object)
        Run({"CONFIG", Printer}, Sub(f)
                                     Dim settings As mailsettings = CType(f, mailsettings)
                                     seen.Add(settings.txtSMTPUserName.Enabled)
                                     settings.txtSMTPServerName.Text = "smtp.gmail.com"
                                     seen.AddRange({settings.txtSMTPPort.Text, settings.chkSSL.Checked, settings.txtSMTPUserName.Enabled})
                                     settings.rboOutlook.Checked = True
                                     seen.AddRange({settings.txtSMTPServerName.Enabled, settings.txtSMTPUserName.Enabled})
                                     settings.btnCancel.PerformClick()
                                 End Sub)
        Assert.Equal(New Object() {False, "587", True, True, False, False}, seen)
    End Sub

    <Fact>
    Public Sub MyGetSettingLooksInThePrinterThenTheSharedSectionThenTheDefault()
        Dim lookup As Func(Of String) = Function() MyGetSetting(WIN2PDF_COMPANY, Printer, "Probe", "default")
        Dim inRegistry As Action(Of String, String) = Sub(section, value)
                                                          ' This writes straight to HKCU
                                                          ' Software\company\section, bypassing MySaveSetting,
                                                          ' to check that lookup reads the registry too.
                                                          Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\" & WIN2PDF_COMPANY & "\" & section)
                                                              key.SetValue("Probe", value)
                                                          End Using
                                                      End Sub
        ' Each step adds a source that should outrank the last. A MySaveSetting value beats a raw
        ' registry value in the same section, and a printer value beats a shared one.
        Assert.Equal("default", lookup())
        inRegistry(WIN2PDF_PRODUCT, "shared registry")
        Assert.Equal("shared registry", lookup())
        MySaveSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, "Probe", "shared")
        Assert.Equal("shared", lookup())
        inRegistry(Printer, "printer registry")
        Assert.Equal("printer registry", lookup())
        MySaveSetting(WIN2PDF_COMPANY, Printer, "Probe", "printer")
        Assert.Equal("printer", lookup())
    End Sub

    <Fact>
    Public Sub EncryptIsDesUnderTheKeyAndDecryptReversesIt()
        ' A fixed expected ciphertext pins down the algorithm, the key and the text encoding
        ' together.
        Assert.Equal("3Y+BM64TWs8=", Encrypt("0", Key))
        Assert.Equal("pässwörd 1", Decrypt(Encrypt("pässwörd 1", Key), Key))
        Assert.Equal("", Decrypt("", Key))
        ' Decrypting under the wrong key must return something other than the plaintext rather
        ' than throw.
        Assert.NotEqual("secret", Decrypt(Encrypt("secret", Key), "other key"))
    End Sub
End Class
