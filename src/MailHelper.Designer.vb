<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MailHelper
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnAddressBook As System.Windows.Forms.Button
    Friend WithEvents btnCC As System.Windows.Forms.Button
    Friend WithEvents btnBCC As System.Windows.Forms.Button
    Friend WithEvents chkAutoSend As System.Windows.Forms.CheckBox
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents lblSubject As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtMailNote As System.Windows.Forms.TextBox
    Friend WithEvents lblAttachment As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents erpEmailAddresses As System.Windows.Forms.ErrorProvider
    Friend WithEvents txtCCAddress As System.Windows.Forms.TextBox
    Friend WithEvents erpCCAddresses As System.Windows.Forms.ErrorProvider
    Friend WithEvents txtSignature As System.Windows.Forms.TextBox
    Friend WithEvents lblSignature As System.Windows.Forms.Label
    Friend WithEvents txtBCCAddress As System.Windows.Forms.TextBox
    Friend WithEvents erpBCCAddresses As System.Windows.Forms.ErrorProvider

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MailHelper))
        Me.txtAddress = New System.Windows.Forms.TextBox
        Me.txtMailNote = New System.Windows.Forms.TextBox
        Me.txtSubject = New System.Windows.Forms.TextBox
        Me.lblSubject = New System.Windows.Forms.Label
        Me.lblAttachment = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.erpEmailAddresses = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.txtCCAddress = New System.Windows.Forms.TextBox
        Me.erpCCAddresses = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.txtSignature = New System.Windows.Forms.TextBox
        Me.lblSignature = New System.Windows.Forms.Label
        Me.txtBCCAddress = New System.Windows.Forms.TextBox
        Me.erpBCCAddresses = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnAddressBook = New System.Windows.Forms.Button
        Me.btnCC = New System.Windows.Forms.Button
        Me.btnBCC = New System.Windows.Forms.Button
        Me.chkAutoSend = New System.Windows.Forms.CheckBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpEmailAddresses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpCCAddresses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpBCCAddresses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(96, 20)
        Me.txtAddress.Multiline = True
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAddress.Size = New System.Drawing.Size(928, 31)
        Me.txtAddress.TabIndex = 1
        '
        'txtMailNote
        '
        Me.txtMailNote.Location = New System.Drawing.Point(21, 172)
        Me.txtMailNote.Multiline = True
        Me.txtMailNote.Name = "txtMailNote"
        Me.txtMailNote.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMailNote.Size = New System.Drawing.Size(1003, 204)
        Me.txtMailNote.TabIndex = 9
        '
        'txtSubject
        '
        Me.txtSubject.Location = New System.Drawing.Point(96, 101)
        Me.txtSubject.Multiline = True
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(928, 31)
        Me.txtSubject.TabIndex = 7
        '
        'lblSubject
        '
        Me.lblSubject.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSubject.Location = New System.Drawing.Point(21, 101)
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Size = New System.Drawing.Size(75, 31)
        Me.lblSubject.TabIndex = 6
        Me.lblSubject.Text = "S&ubject:"
        Me.lblSubject.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAttachment
        '
        Me.lblAttachment.Location = New System.Drawing.Point(96, 142)
        Me.lblAttachment.Name = "lblAttachment"
        Me.lblAttachment.Size = New System.Drawing.Size(917, 20)
        Me.lblAttachment.TabIndex = 8
        Me.lblAttachment.Text = "attached"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(715, 476)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(138, 41)
        Me.btnOK.TabIndex = 12
        Me.btnOK.Text = "&Send"
        '
        'btnCancel
        '
        Me.btnCancel.CausesValidation = False
        Me.btnCancel.Location = New System.Drawing.Point(885, 476)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(139, 41)
        Me.btnCancel.TabIndex = 13
        Me.btnCancel.Text = "&Cancel"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(53, 142)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 20)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 8
        Me.PictureBox1.TabStop = False
        '
        'erpEmailAddresses
        '
        Me.erpEmailAddresses.ContainerControl = Me
        '
        'txtCCAddress
        '
        Me.txtCCAddress.Location = New System.Drawing.Point(96, 61)
        Me.txtCCAddress.Multiline = True
        Me.txtCCAddress.Name = "txtCCAddress"
        Me.txtCCAddress.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtCCAddress.Size = New System.Drawing.Size(448, 30)
        Me.txtCCAddress.TabIndex = 3
        '
        'erpCCAddresses
        '
        Me.erpCCAddresses.ContainerControl = Me
        '
        'txtSignature
        '
        Me.txtSignature.Location = New System.Drawing.Point(21, 395)
        Me.txtSignature.Multiline = True
        Me.txtSignature.Name = "txtSignature"
        Me.txtSignature.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSignature.Size = New System.Drawing.Size(1003, 71)
        Me.txtSignature.TabIndex = 11
        '
        'lblSignature
        '
        Me.lblSignature.Location = New System.Drawing.Point(21, 376)
        Me.lblSignature.Name = "lblSignature"
        Me.lblSignature.Size = New System.Drawing.Size(139, 19)
        Me.lblSignature.TabIndex = 10
        Me.lblSignature.Text = "Signature"
        '
        'txtBCCAddress
        '
        Me.txtBCCAddress.Location = New System.Drawing.Point(635, 61)
        Me.txtBCCAddress.Multiline = True
        Me.txtBCCAddress.Name = "txtBCCAddress"
        Me.txtBCCAddress.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtBCCAddress.Size = New System.Drawing.Size(389, 30)
        Me.txtBCCAddress.TabIndex = 5
        '
        'erpBCCAddresses
        '
        Me.erpBCCAddresses.ContainerControl = Me
        '
        'btnAddressBook
        '
        Me.btnAddressBook.Location = New System.Drawing.Point(29, 20)
        Me.btnAddressBook.Name = "btnAddressBook"
        Me.btnAddressBook.Size = New System.Drawing.Size(57, 31)
        Me.btnAddressBook.TabIndex = 14
        Me.btnAddressBook.Text = "To:"
        Me.btnAddressBook.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddressBook.UseVisualStyleBackColor = True
        '
        'btnCC
        '
        Me.btnCC.Location = New System.Drawing.Point(29, 60)
        Me.btnCC.Name = "btnCC"
        Me.btnCC.Size = New System.Drawing.Size(57, 31)
        Me.btnCC.TabIndex = 15
        Me.btnCC.Text = "Cc:"
        Me.btnCC.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCC.UseVisualStyleBackColor = True
        '
        'btnBCC
        '
        Me.btnBCC.Location = New System.Drawing.Point(552, 61)
        Me.btnBCC.Name = "btnBCC"
        Me.btnBCC.Size = New System.Drawing.Size(74, 31)
        Me.btnBCC.TabIndex = 16
        Me.btnBCC.Text = "Bcc:"
        Me.btnBCC.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnBCC.UseVisualStyleBackColor = True
        '
        'chkAutoSend
        '
        Me.chkAutoSend.AutoSize = True
        Me.chkAutoSend.Location = New System.Drawing.Point(21, 476)
        Me.chkAutoSend.Name = "chkAutoSend"
        Me.chkAutoSend.Size = New System.Drawing.Size(150, 24)
        Me.chkAutoSend.TabIndex = 17
        Me.chkAutoSend.Text = "Auto-send email"
        Me.chkAutoSend.UseVisualStyleBackColor = True
        '
        'MailHelper
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 19)
        Me.ClientSize = New System.Drawing.Size(1046, 544)
        Me.Controls.Add(Me.chkAutoSend)
        Me.Controls.Add(Me.btnBCC)
        Me.Controls.Add(Me.btnCC)
        Me.Controls.Add(Me.btnAddressBook)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtBCCAddress)
        Me.Controls.Add(Me.lblSignature)
        Me.Controls.Add(Me.txtSignature)
        Me.Controls.Add(Me.txtCCAddress)
        Me.Controls.Add(Me.txtSubject)
        Me.Controls.Add(Me.txtMailNote)
        Me.Controls.Add(Me.txtAddress)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblAttachment)
        Me.Controls.Add(Me.lblSubject)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MailHelper"
        Me.Text = APPNAME
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpEmailAddresses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpCCAddresses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpBCCAddresses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
