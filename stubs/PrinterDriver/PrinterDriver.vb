' Stand-in for the PDF printer driver's part, the host that starts the program after printing.
' Usage: PrinterDriver.exe [QUIET|DELETE|QUIETDELETE] <printer> <pdf> [NAME=VALUE ...]
' Like the driver it makes the printer's key under HKEY_CURRENT_USER, writes the PDF's path (in
' Windows form) into its SMTPAttachment, and any NAME=VALUE given, the printer's own mail settings
' such as PDFMailRecipients; then it starts MailHelper.exe with the word and the printer, waits for
' it and prints the MailHelperResult that the program stored.
Imports Microsoft.Win32

Module PrinterDriver
    Function Main(ByVal args() As String) As Integer
        Dim words As New List(Of String)(args)
        Dim start As String = ""
        If words.Count > 0 AndAlso {"QUIET", "DELETE", "QUIETDELETE"}.Contains(words(0).ToUpper()) Then
            start = words(0) & " "
            words.RemoveAt(0)
        End If
        If words.Count < 2 Then
            Console.Error.WriteLine("usage: PrinterDriver.exe [QUIET|DELETE|QUIETDELETE] <printer> <pdf> [NAME=VALUE ...]")
            Return 2
        End If
        Dim printer As String = words(0)
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim program As String = IO.Path.Combine(folder, "MailHelper.exe")
        Dim company As Object = Reflection.Assembly.LoadFrom(program).GetType("MailHelper.StartupModule").GetField("WIN2PDF_COMPANY").GetValue(Nothing)
        Dim keyPath As String = "Software\" & company & "\" & printer
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(keyPath)
            key.SetValue("SMTPAttachment", IO.Path.GetFullPath(words(1)).Replace("/"c, "\"c))
            For Each setting As String In words.Skip(2)
                Dim pair As String() = setting.Split({"="c}, 2)
                key.SetValue(pair(0), pair(1))
            Next
            key.DeleteValue("MailHelperResult", False)
        End Using

        Using p As Process = Process.Start(New ProcessStartInfo(program, start & """" & printer & """") With {.UseShellExecute = False, .WorkingDirectory = folder})
            p.WaitForExit()
        End Using
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(keyPath)
            Console.WriteLine("MailHelperResult: " & CStr(key.GetValue("MailHelperResult", "(none)")))
        End Using
        Return 0
    End Function
End Module
