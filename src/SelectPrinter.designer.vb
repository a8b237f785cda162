<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectPrinter
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cboInstalledPrinters = New System.Windows.Forms.ComboBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblChoosePrinter = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cboInstalledPrinters
        '
        Me.cboInstalledPrinters.FormattingEnabled = True
        Me.cboInstalledPrinters.Location = New System.Drawing.Point(12, 40)
        Me.cboInstalledPrinters.Name = "cboInstalledPrinters"
        Me.cboInstalledPrinters.Size = New System.Drawing.Size(250, 21)
        Me.cboInstalledPrinters.TabIndex = 0
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(187, 82)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblChoosePrinter
        '
        Me.lblChoosePrinter.AutoSize = True
        Me.lblChoosePrinter.Location = New System.Drawing.Point(12, 21)
        Me.lblChoosePrinter.Name = "lblChoosePrinter"
        Me.lblChoosePrinter.Size = New System.Drawing.Size(122, 13)
        Me.lblChoosePrinter.TabIndex = 2
        Me.lblChoosePrinter.Text = "Select Win2PDF Printer:"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(106, 82)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'SelectPrinter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(274, 117)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblChoosePrinter)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.cboInstalledPrinters)
        Me.Name = "SelectPrinter"
        Me.Text = "Choose Printer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboInstalledPrinters As System.Windows.Forms.ComboBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblChoosePrinter As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
