Imports System.Management
Public Class SelectPrinter
    ''' <summary>
    ''' Stays empty unless a printer is chosen; Main reads it after Application.Run returns and
    ''' exits without further work when it is still empty.
    ''' </summary>
    Public printer As String = ""

    Private Sub SelectPrinter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Lists every printer known to WMI and keeps only those whose DriverName exactly matches
        ' the fixed driver string, using a case-sensitive Equals.
        Dim objSearcher As New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_Printer")
        Dim printerCount As Integer = 0
        CenterForm(Me, Me.ParentForm)
        For Each objReturn As ManagementObject In objSearcher.Get()
            If (objReturn.Item("DriverName").ToString.Equals("Win2PDF-A")) Then
                cboInstalledPrinters.Items.Add(objReturn.Item("Name"))
                printerCount += 1
            End If
        Next
        ' Selecting index 0 whenever anything is listed lets btnOK_Click read SelectedItem without
        ' checking for Nothing.
        If (printerCount > 0) Then cboInstalledPrinters.SelectedIndex = 0
        ' No match shows an error and closes, leaving printer empty. Exactly one match is taken
        ' automatically and the dialog closes at once. Two or more keep the form open for OK or
        ' Cancel.
        if (printerCount = 0) then
            MessageBox.Show("Win2PDF is not installed", "Win2PDF Mail Helper", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Close
        ElseIf (printerCount = 1) then
            printer = cboInstalledPrinters.SelectedItem.ToString
            Close
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        printer = cboInstalledPrinters.SelectedItem.ToString
        Close
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Close
    End Sub
End Class
