Imports System.ComponentModel

Public Class mailsettings

   ' don't validate the text fields when the window is closed
   ' from its system menu or title bar
   Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
      If m.Msg = WM_SYSCOMMAND Then
         If m.WParam.ToInt32 = SC_CLOSE Then
            Me.txtSMTPFrom.CausesValidation = False
            Me.txtSMTPPort.CausesValidation = False
         End If
      End If
      MyBase.WndProc(m)
   End Sub

   Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
      Me.txtSMTPFrom.CausesValidation = False
      Me.txtSMTPPort.CausesValidation = False
      Me.Close()
   End Sub

   Private Sub mailsettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' CenterToParent doesn't work,
      ' so I'm using the code from StartupModule
      CenterForm(Me, Me.ParentForm)

      If IsRunAsAdmin() Then
         ' Include the username in the label.
         Me.lblPrinterName.Text = "Settings for ALL USERS and printer """ & PrinterName & """"
      Else
         ' Include the username in the label.
         Me.lblPrinterName.Text = "Settings for user """ & System.Windows.Forms.SystemInformation.UserName & """ and printer """ & PrinterName & """"
      End If

      ' Use defaults for db-wide values, to
      ' conform with the Win2PDF Options window
      ' ------------------------------------------------------
      ' retrieve the user/printer value. Validate it.
      Me.txtSMTPFrom.Text = MyGetSetting("BriviRex", PrinterName, "PDFMailFrom", "")
      If Me.txtSMTPFrom.Text = "" Then
         ' retrieve the Encrypted db-wide value.
         Me.txtSMTPFrom.Text = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPFromEncrypted", ""), ",:*&%#@?")
         ' validate the db-wide value, or if it failed, use the admin's default.
         If Me.txtSMTPFrom.Text = "" Then Me.txtSMTPFrom.Text = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultFromEncrypted", ""), ",:*&%#@?")
      End If

      ' retrieve the user/printer value. Validate it.
      Me.txtSMTPServerName.Text = MyGetSetting("BriviRex", PrinterName, "PDFMailServerName", "")
      If Me.txtSMTPServerName.Text = "" Then
         ' retrieve the Encrypted db-wide value.
         Me.txtSMTPServerName.Text = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPServerNameEncrypted", ""), ",:*&%#@?")
         ' validate the db-wide value, or if it failed, use the admin's default.
         If Me.txtSMTPServerName.Text = "" Then Me.txtSMTPServerName.Text = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultServerNameEncrypted", ""), ",:*&%#@?")
      End If

      ' retrieve the user/printer value. Validate it.
      Me.txtSMTPUserName.Text = MyGetSetting("BriviRex", PrinterName, "PDFMailUserName", "")
      If Me.txtSMTPUserName.Text = "" Then
         ' retrieve the Encrypted db-wide value.
         Me.txtSMTPUserName.Text = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPUserNameEncrypted", ""), ",:*&%#@?")
         ' validate the db-wide value, or if it failed, use the admin's default.
         If Me.txtSMTPUserName.Text = "" Then Me.txtSMTPUserName.Text = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultUserNameEncrypted", ""), ",:*&%#@?")
      End If

      ' retrieve the user/printer value. Validate it.
      Me.txtSMTPPassword.Text = MyGetSetting("BriviRex", PrinterName, "PDFMailPassword", "")
      If Me.txtSMTPPassword.Text = "" Then
         ' retrieve the Encrypted db-wide value.
         Me.txtSMTPPassword.Text = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPPasswordEncrypted", ""), ",:*&%#@?")
         ' validate the db-wide value, or if it failed, use the admin's default.
         If Me.txtSMTPPassword.Text = "" Then Me.txtSMTPPassword.Text = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultPasswordEncrypted", ""), ",:*&%#@?")
      End If

      ' retrieve the user/printer value. Validate it.
      Me.txtSMTPPort.Text = MyGetSetting("BriviRex", PrinterName, "PDFMailPort", "")
      If Me.txtSMTPPort.Text = "" Then
         ' retrieve the Encrypted db-wide value.
         Me.txtSMTPPort.Text = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPPortEncrypted", ""), ",:*&%#@?")
         ' validate the db-wide value, or if it failed, use the admin's default.
         If Me.txtSMTPPort.Text = "" Then
            Me.txtSMTPPort.Text = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultPortEncrypted", ""), ",:*&%#@?")
            ' validate the admin default value, or if it failed, use the system's default.
            If Me.txtSMTPPort.Text = "" Then Me.txtSMTPPort.Text = "25"
         End If
      End If

      ' retrieve the user/printer value. Validate it.
      Dim sGetAuthentication As String = MyGetSetting("BriviRex", PrinterName, "PDFMailAuthentication", "")
      If sGetAuthentication = "" Then
         ' retrieve the Encrypted db-wide value.
         sGetAuthentication = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPAuthenticationEncrypted", ""), ",:*&%#@?")
         ' validate the db-wide value, or if it failed, use the admin's default.
         If sGetAuthentication = "" Then sGetAuthentication = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultAuthenticationEncrypted", ""), ",:*&%#@?")
      End If
      ' OK to use or, if still blank, the presets will apply.
      If sGetAuthentication <> "" Then
         Me.chkAuthentication.Checked = (sGetAuthentication = "1")
      End If

      ' retrieve the user/printer value. Validate it.
      Dim sGetSSL As String = MyGetSetting("BriviRex", PrinterName, "PDFMailRequireSSL", "")
      If sGetSSL = "" Then
         ' retrieve the Encrypted db-wide value.
         sGetSSL = Decrypt(MyGetSetting("BriviRex", PrinterName, "PDFMailRequireSSLEncrypted", ""), ",:*&%#@?")
         ' validate the db-wide value, or if it failed, use the admin's default.
         If sGetSSL = "" Then sGetSSL = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "PDFMailDefaultRequireSSLEncrypted", ""), ",:*&%#@?")
      End If
      ' Use if set: 1 is on, any other value off.
      If sGetSSL <> "" Then
         Me.chkSSL.Checked = (sGetSSL = "1")
      End If
      ' OK to use or, if still blank, the presets will apply.

      chkDisableAutoSend.Checked = bDisableAutoSend

      Me.lblSMTPPassword.Enabled = Me.chkAuthentication.Checked
      Me.lblSMTPUserName.Enabled = Me.chkAuthentication.Checked
      Me.txtSMTPPassword.Enabled = Me.chkAuthentication.Checked
      Me.txtSMTPUserName.Enabled = Me.chkAuthentication.Checked

      ' Switch to the registry to store Outlook vs MailHelper selection. Try user/printer.
      Dim sGetMailHelperEnabled As String = MyGetSetting("BriviRex", PrinterName, "MailHelperEnabled", "")
      If sGetMailHelperEnabled = "" Then
         ' change from SOFTWARE/Win2Pdf to SOFTWARE/BriviRex/Win2PDF
         sGetMailHelperEnabled = MyGetSetting("BriviRex", "Win2PDF", "MailHelperDefaultEnabled", "1")
      End If

      ' 1=Mail Helper, 2=Outlook, other values = MAPI
      If CInt(sGetMailHelperEnabled) = 1 Then
         Me.rboMailHelper.Checked = True
         Me.rboOutlook.Checked = False
         Me.rboMAPI.Checked = False
      ElseIf CInt(sGetMailHelperEnabled) = 2 Then
         Me.rboMailHelper.Checked = False
         Me.rboOutlook.Checked = True
         Me.rboMAPI.Checked = False
      Else
         Me.rboMailHelper.Checked = False
         Me.rboOutlook.Checked = False
         Me.rboMAPI.Checked = True
      End If

      ' turn off the auto-send -- copied from
      ' MAPIModule.ShowAutoSendMsg, removed calls to getmailsettings
      ' by assigning outside variables.

      Dim sAutoSend As String = MyGetSetting("BriviRex", PrinterName, "PDFMailAutoSend", "0")
      If sAutoSend.Equals("1") Then
         If System.Windows.Forms.MessageBox.Show("Auto-send email is enabled. Stop Auto-sending email?", _
                                            "Win2PDF Mail Helper", System.Windows.Forms.MessageBoxButtons.YesNo, _
                                            System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
            ' clear the setting
            MySaveSetting("BriviRex", PrinterName, "PDFMailAutoSend", "0")
         End If
      End If
   End Sub

   ' Validate events occur when the control loses focus.
   Private Sub txtSMTPFrom_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _
     txtSMTPFrom.Validating
      Dim txb As TextBox = DirectCast(sender, TextBox)

      Try
         ValidateEmailAddress(txb, True)
      Catch ex As Exception
         e.Cancel = True
         txb.Select(0, txb.Text.Length)
         ' Provide a notification 
         erpEmailAddresses.SetError(txb, ex.Message)
      End Try
   End Sub

   ' Remove the notification when user successfully validates the control.
   Private Sub txtSMTPFrom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
     txtSMTPFrom.Validated
      erpEmailAddresses.SetError(DirectCast(sender, TextBox), "")
   End Sub

   Private Sub txtSMTPPort_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _
     txtSMTPPort.Validating
      Try
         If Not IsNumeric(txtSMTPPort.Text) Then
            e.Cancel = True
            txtSMTPPort.Select(0, txtSMTPPort.Text.Length)
            ' Provide a notification 
            erpPort.SetError(txtSMTPPort, "Please Enter a Numeric Value.")
            Throw New Exception("Please enter a numeric value")
         End If

      Catch ex2 As Exception
         MsgBox(ex2.Message)
      End Try
   End Sub

   ' Remove the notification when user successfully validates the control.
   Private Sub txtSMTPPort_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSMTPPort.Validated
      erpPort.SetError(DirectCast(sender, TextBox), "")
   End Sub

   Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
      ' Save the PDFMail_Path registry key value. That way, we still have it after the program has been installed if the user needs to use the bypass.
      Dim sMailHelperDir As String = (New System.Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)).LocalPath
      sMailHelperDir = IO.Path.GetDirectoryName(sMailHelperDir) & "\"
      MySaveSetting1("BriviRex", PrinterName, "MailHelper path", sMailHelperDir)

      ' Use defaults for db-wide values, to
      ' conform with the Win2PDF Options window
      ' ------------------------------------------------------
      ' save to the user/printer value. save the db-wide value. Use the user/printer value.
      MySaveDefaultSetting("BriviRex", PrinterName, "SMTPFromEncrypted", "SMTPDefaultFromEncrypted", Encrypt(Me.txtSMTPFrom.Text, ",:*&%#@?"))
      ' save to the user/printer value. save the db-wide value. Use the user/printer value.
      MySaveDefaultSetting("BriviRex", PrinterName, "SMTPServerNameEncrypted", "SMTPDefaultServerNameEncrypted", Encrypt(Me.txtSMTPServerName.Text, ",:*&%#@?"))
      ' save to the user/printer value. save the db-wide value. Use the user/printer value.
      MySaveDefaultSetting("BriviRex", PrinterName, "SMTPUserNameEncrypted", "SMTPDefaultUserNameEncrypted", Encrypt(Me.txtSMTPUserName.Text, ",:*&%#@?"))
      ' save to the user/printer value. save the db-wide value. Use the user/printer value.
      MySaveDefaultSetting("BriviRex", PrinterName, "SMTPPasswordEncrypted", "SMTPDefaultPasswordEncrypted", Encrypt(Me.txtSMTPPassword.Text, ",:*&%#@?"))
      ' save to the user/printer value. save the db-wide value. Use the user/printer value.
      MySaveDefaultSetting("BriviRex", PrinterName, "SMTPPortEncrypted", "SMTPDefaultPortEncrypted", Encrypt(Me.txtSMTPPort.Text, ",:*&%#@?"))

      ' save to the user/printer value. save the db-wide value. Use the user/printer value.
      If Me.chkAuthentication.Checked Then
         MySaveDefaultSetting("BriviRex", PrinterName, "SMTPAuthenticationEncrypted", "SMTPDefaultAuthenticationEncrypted", Encrypt("1", ",:*&%#@?"))
      Else
         MySaveDefaultSetting("BriviRex", PrinterName, "SMTPAuthenticationEncrypted", "SMTPDefaultAuthenticationEncrypted", Encrypt("0", ",:*&%#@?"))
      End If

      ' save to the user/printer value. save the db-wide value. Use the user/printer value.
      If Me.chkSSL.Checked Then
         MySaveDefaultSetting("BriviRex", PrinterName, "PDFMailRequireSSLEncrypted", "PDFMailDefaultRequireSSLEncrypted", Encrypt("1", ",:*&%#@?"))
      Else
         MySaveDefaultSetting("BriviRex", PrinterName, "PDFMailRequireSSLEncrypted", "PDFMailDefaultRequireSSLEncrypted", Encrypt("0", ",:*&%#@?"))
      End If

      ' save to the user/printer value. save the db-wide value. Use the user/printer value.
      If Me.chkDisableAutoSend.Checked Then
         MySaveDefaultSetting("BriviRex", PrinterName, "PDFMailDisableAutoSend", "PDFMailDefaultDisableAutoSend", "1")
      Else
         MySaveDefaultSetting("BriviRex", PrinterName, "PDFMailDisableAutoSend", "PDFMailDefaultDisableAutoSend", "0")
      End If

      ' if Mail Helper is enabled, save 1
      ' if Outlook is enabled, save 2
      ' if MAPI is enabled, save 0
      If Me.rboMailHelper.Checked Then
         ' save both the system setting and the default even if it's a custom printer
         MySaveSettingDword("BriviRex", PrinterName, "MailHelperEnabled", 1)
         MySaveSettingDword("BriviRex", "Win2PDF", "MailHelperDefaultEnabled", 1)
      ElseIf Me.rboOutlook.Checked Then
         ' save both the system setting and the default even if it's a custom printer
         MySaveSettingDword("BriviRex", PrinterName, "MailHelperEnabled", 2)
         MySaveSettingDword("BriviRex", "Win2PDF", "MailHelperDefaultEnabled", 2)
      Else
         ' save both the system setting and the default even if it's a custom printer
         MySaveSettingDword("BriviRex", PrinterName, "MailHelperEnabled", 0)
         MySaveSettingDword("BriviRex", "Win2PDF", "MailHelperDefaultEnabled", 0)
      End If

      Me.Close()
   End Sub

   Private Sub chkAuthentication_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAuthentication.CheckedChanged
      Me.lblSMTPPassword.Enabled = Me.chkAuthentication.Checked
      Me.lblSMTPUserName.Enabled = Me.chkAuthentication.Checked
      Me.txtSMTPPassword.Enabled = Me.chkAuthentication.Checked
      Me.txtSMTPUserName.Enabled = Me.chkAuthentication.Checked
   End Sub

   Private Sub rboMAPI_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rboMAPI.CheckedChanged
      Me.lblSMTPPassword.Enabled = Me.rboMailHelper.Checked And Me.chkAuthentication.Checked
      Me.lblSMTPUserName.Enabled = Me.rboMailHelper.Checked And Me.chkAuthentication.Checked
      Me.txtSMTPPassword.Enabled = Me.rboMailHelper.Checked And Me.chkAuthentication.Checked
      Me.txtSMTPUserName.Enabled = Me.rboMailHelper.Checked And Me.chkAuthentication.Checked
      Me.txtSMTPPort.Enabled = Me.rboMailHelper.Checked
      Me.chkAuthentication.Enabled = Me.rboMailHelper.Checked
      Me.txtSMTPServerName.Enabled = Me.rboMailHelper.Checked
      Me.txtSMTPFrom.Enabled = Me.rboMailHelper.Checked
      Me.lblServerName.Enabled = Me.rboMailHelper.Checked
      Me.lblFrom.Enabled = Me.rboMailHelper.Checked
      Me.lblSMTPPort.Enabled = Me.rboMailHelper.Checked
      Me.chkSSL.Enabled = Me.rboMailHelper.Checked
      ' Auto-Send option
      Me.chkDisableAutoSend.Enabled = Me.rboMailHelper.Checked
   End Sub


   Private Sub txtSMTPServerName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSMTPServerName.TextChanged
      If Me.txtSMTPServerName.Text.ToUpper = "SMTP.GMAIL.COM" Or Me.txtSMTPServerName.Text.ToUpper = "SMTP.LIVE.COM" Then
         Me.txtSMTPPort.Text = "587"
         Me.chkAuthentication.Checked = True
         Me.chkSSL.Checked = True
      End If
   End Sub

   Private Sub rboOutlook_CheckedChanged(sender As Object, e As EventArgs) Handles rboOutlook.CheckedChanged
      Call rboMAPI_CheckedChanged(sender, e)
   End Sub

   Private Sub lblPrinterName_Click(sender As Object, e As EventArgs) Handles lblPrinterName.Click

   End Sub
End Class
