<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mailsettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtSMTPServerName As System.Windows.Forms.TextBox
    Friend WithEvents txtSMTPUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtSMTPPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtSMTPFrom As System.Windows.Forms.TextBox
    Friend WithEvents chkAuthentication As System.Windows.Forms.CheckBox
    Friend WithEvents erpEmailAddresses As System.Windows.Forms.ErrorProvider
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblSMTPUserName As System.Windows.Forms.Label
    Friend WithEvents lblSMTPPassword As System.Windows.Forms.Label
    Friend WithEvents rboMailHelper As System.Windows.Forms.RadioButton
    Friend WithEvents rboMAPI As System.Windows.Forms.RadioButton
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents txtSMTPPort As System.Windows.Forms.TextBox
    Friend WithEvents erpPort As System.Windows.Forms.ErrorProvider
    Friend WithEvents chkSSL As System.Windows.Forms.CheckBox
    Friend WithEvents rboOutlook As System.Windows.Forms.RadioButton
    Friend WithEvents lblPrinterName As System.Windows.Forms.Label
    Friend WithEvents chkDisableAutoSend As System.Windows.Forms.CheckBox
    Friend WithEvents lblSMTPPort As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mailsettings))
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.lblSMTPUserName = New System.Windows.Forms.Label()
        Me.lblSMTPPassword = New System.Windows.Forms.Label()
        Me.txtSMTPServerName = New System.Windows.Forms.TextBox()
        Me.txtSMTPUserName = New System.Windows.Forms.TextBox()
        Me.txtSMTPPassword = New System.Windows.Forms.TextBox()
        Me.txtSMTPFrom = New System.Windows.Forms.TextBox()
        Me.chkAuthentication = New System.Windows.Forms.CheckBox()
        Me.erpEmailAddresses = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.rboMailHelper = New System.Windows.Forms.RadioButton()
        Me.rboMAPI = New System.Windows.Forms.RadioButton()
        Me.txtSMTPPort = New System.Windows.Forms.TextBox()
        Me.lblSMTPPort = New System.Windows.Forms.Label()
        Me.erpPort = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.chkSSL = New System.Windows.Forms.CheckBox()
        Me.rboOutlook = New System.Windows.Forms.RadioButton()
        Me.lblPrinterName = New System.Windows.Forms.Label()
        Me.chkDisableAutoSend = New System.Windows.Forms.CheckBox()
        CType(Me.erpEmailAddresses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblServerName
        '
        Me.lblServerName.Location = New System.Drawing.Point(51, 167)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.Size = New System.Drawing.Size(256, 20)
        Me.lblServerName.TabIndex = 0
        Me.lblServerName.Text = "SMTP Mail Server Name"
        '
        'lblFrom
        '
        Me.lblFrom.Location = New System.Drawing.Point(51, 208)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(247, 20)
        Me.lblFrom.TabIndex = 2
        Me.lblFrom.Text = "Email Address (From:)"
        '
        'lblSMTPUserName
        '
        Me.lblSMTPUserName.Enabled = False
        Me.lblSMTPUserName.Location = New System.Drawing.Point(74, 289)
        Me.lblSMTPUserName.Name = "lblSMTPUserName"
        Me.lblSMTPUserName.Size = New System.Drawing.Size(212, 19)
        Me.lblSMTPUserName.TabIndex = 5
        Me.lblSMTPUserName.Text = "Mail Server User Name"
        '
        'lblSMTPPassword
        '
        Me.lblSMTPPassword.Enabled = False
        Me.lblSMTPPassword.Location = New System.Drawing.Point(74, 329)
        Me.lblSMTPPassword.Name = "lblSMTPPassword"
        Me.lblSMTPPassword.Size = New System.Drawing.Size(212, 29)
        Me.lblSMTPPassword.TabIndex = 7
        Me.lblSMTPPassword.Text = "Mail Server Password"
        '
        'txtSMTPServerName
        '
        Me.txtSMTPServerName.Location = New System.Drawing.Point(275, 167)
        Me.txtSMTPServerName.Name = "txtSMTPServerName"
        Me.txtSMTPServerName.Size = New System.Drawing.Size(343, 26)
        Me.txtSMTPServerName.TabIndex = 1
        '
        'txtSMTPUserName
        '
        Me.txtSMTPUserName.Enabled = False
        Me.txtSMTPUserName.Location = New System.Drawing.Point(275, 289)
        Me.txtSMTPUserName.Name = "txtSMTPUserName"
        Me.txtSMTPUserName.Size = New System.Drawing.Size(343, 26)
        Me.txtSMTPUserName.TabIndex = 6
        '
        'txtSMTPPassword
        '
        Me.txtSMTPPassword.Enabled = False
        Me.txtSMTPPassword.Location = New System.Drawing.Point(275, 329)
        Me.txtSMTPPassword.Name = "txtSMTPPassword"
        Me.txtSMTPPassword.PasswordChar = "*"c
        Me.txtSMTPPassword.Size = New System.Drawing.Size(343, 26)
        Me.txtSMTPPassword.TabIndex = 8
        '
        'txtSMTPFrom
        '
        Me.txtSMTPFrom.Location = New System.Drawing.Point(275, 208)
        Me.txtSMTPFrom.Name = "txtSMTPFrom"
        Me.txtSMTPFrom.Size = New System.Drawing.Size(343, 26)
        Me.txtSMTPFrom.TabIndex = 3
        '
        'chkAuthentication
        '
        Me.chkAuthentication.Location = New System.Drawing.Point(51, 248)
        Me.chkAuthentication.Name = "chkAuthentication"
        Me.chkAuthentication.Size = New System.Drawing.Size(279, 33)
        Me.chkAuthentication.TabIndex = 4
        Me.chkAuthentication.Text = "Use SMTP authentication"
        '
        'erpEmailAddresses
        '
        Me.erpEmailAddresses.ContainerControl = Me
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(410, 512)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(116, 39)
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.CausesValidation = False
        Me.btnCancel.Location = New System.Drawing.Point(547, 512)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(119, 39)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "Cancel"
        '
        'rboMailHelper
        '
        Me.rboMailHelper.Checked = True
        Me.rboMailHelper.Location = New System.Drawing.Point(19, 117)
        Me.rboMailHelper.Name = "rboMailHelper"
        Me.rboMailHelper.Size = New System.Drawing.Size(311, 29)
        Me.rboMailHelper.TabIndex = 11
        Me.rboMailHelper.TabStop = True
        Me.rboMailHelper.Text = "Use the Win2PDF Mail Helper"
        '
        'rboMAPI
        '
        Me.rboMAPI.Location = New System.Drawing.Point(19, 38)
        Me.rboMAPI.Name = "rboMAPI"
        Me.rboMAPI.Size = New System.Drawing.Size(311, 31)
        Me.rboMAPI.TabIndex = 12
        Me.rboMAPI.Text = "Use the default MAPI client"
        '
        'txtSMTPPort
        '
        Me.txtSMTPPort.Location = New System.Drawing.Point(275, 370)
        Me.txtSMTPPort.MaxLength = 4
        Me.txtSMTPPort.Name = "txtSMTPPort"
        Me.txtSMTPPort.Size = New System.Drawing.Size(55, 26)
        Me.txtSMTPPort.TabIndex = 14
        '
        'lblSMTPPort
        '
        Me.lblSMTPPort.Location = New System.Drawing.Point(51, 374)
        Me.lblSMTPPort.Name = "lblSMTPPort"
        Me.lblSMTPPort.Size = New System.Drawing.Size(215, 19)
        Me.lblSMTPPort.TabIndex = 15
        Me.lblSMTPPort.Text = "SMTP Port (default 25)"
        '
        'erpPort
        '
        Me.erpPort.ContainerControl = Me
        '
        'chkSSL
        '
        Me.chkSSL.Location = New System.Drawing.Point(51, 412)
        Me.chkSSL.Name = "chkSSL"
        Me.chkSSL.Size = New System.Drawing.Size(496, 31)
        Me.chkSSL.TabIndex = 16
        Me.chkSSL.Text = "This server requires a secure connection (SSL/TLS)"
        '
        'rboOutlook
        '
        Me.rboOutlook.Location = New System.Drawing.Point(19, 77)
        Me.rboOutlook.Name = "rboOutlook"
        Me.rboOutlook.Size = New System.Drawing.Size(311, 31)
        Me.rboOutlook.TabIndex = 17
        Me.rboOutlook.Text = "Use Microsoft Outlook"
        '
        'lblPrinterName
        '
        Me.lblPrinterName.AutoSize = True
        Me.lblPrinterName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrinterName.Location = New System.Drawing.Point(19, 10)
        Me.lblPrinterName.Name = "lblPrinterName"
        Me.lblPrinterName.Size = New System.Drawing.Size(157, 20)
        Me.lblPrinterName.TabIndex = 18
        Me.lblPrinterName.Text = "Printer: Win2PDF"
        '
        'chkDisableAutoSend
        '
        Me.chkDisableAutoSend.Location = New System.Drawing.Point(51, 447)
        Me.chkDisableAutoSend.Name = "chkDisableAutoSend"
        Me.chkDisableAutoSend.Size = New System.Drawing.Size(256, 31)
        Me.chkDisableAutoSend.TabIndex = 19
        Me.chkDisableAutoSend.Text = "Hide Auto-send"
        '
        'mailsettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 19)
        Me.ClientSize = New System.Drawing.Size(703, 578)
        Me.Controls.Add(Me.chkDisableAutoSend)
        Me.Controls.Add(Me.lblPrinterName)
        Me.Controls.Add(Me.rboOutlook)
        Me.Controls.Add(Me.chkSSL)
        Me.Controls.Add(Me.lblSMTPPort)
        Me.Controls.Add(Me.txtSMTPPort)
        Me.Controls.Add(Me.rboMAPI)
        Me.Controls.Add(Me.rboMailHelper)
        Me.Controls.Add(Me.txtSMTPFrom)
        Me.Controls.Add(Me.txtSMTPPassword)
        Me.Controls.Add(Me.txtSMTPUserName)
        Me.Controls.Add(Me.txtSMTPServerName)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.chkAuthentication)
        Me.Controls.Add(Me.lblSMTPUserName)
        Me.Controls.Add(Me.lblFrom)
        Me.Controls.Add(Me.lblServerName)
        Me.Controls.Add(Me.lblSMTPPassword)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "mailsettings"
        Me.Text = "SMTP Server Settings - Win2PDF Mail Helper 1.33"
        CType(Me.erpEmailAddresses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
