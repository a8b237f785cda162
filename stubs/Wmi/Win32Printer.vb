' Stand-in for WMI, which is part of Windows and can't be had here (Mono's System.Management throws
' NotImplementedException). It answers the one query SelectPrinter.vb makes, Win32_Printer, from this
' machine's CUPS printers: Name is the queue's name and DriverName its make-and-model, which CUPS
' takes from the PPD's NickName.
Imports System.Text.RegularExpressions

Public Class ManagementObjectSearcher
    Private ReadOnly query As String

    Public Sub New(ByVal scope As String, ByVal queryString As String)
        query = queryString
    End Sub

    Public Function [Get]() As List(Of ManagementObject)
        If Not query.EndsWith("Win32_Printer", StringComparison.OrdinalIgnoreCase) Then
            Throw New NotSupportedException("Only Win32_Printer is answered: " & query)
        End If
        Dim printers As New List(Of ManagementObject)
        For Each line As String In Run("lpstat", "-e").Split(ControlChars.Lf)
            Dim name As String = line.Trim()
            If name = "" Then Continue For
            Dim model As Match = Regex.Match(Run("lpoptions", "-p " & name), "printer-make-and-model=(?:'((?:[^'\\]|\\.)*)'|(\S*))")
            Dim driver As String = Regex.Replace(model.Groups(1).Value & model.Groups(2).Value, "\\(.)", "$1")
            printers.Add(New ManagementObject(name, driver))
        Next
        Return printers
    End Function

    ' lpstat -e with no printer at all exits nonzero and prints nothing on standard output.
    Private Shared Function Run(ByVal command As String, ByVal arguments As String) As String
        Dim info As New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function
End Class

Public Class ManagementObject
    Private ReadOnly properties As New Dictionary(Of String, Object)

    Friend Sub New(ByVal name As String, ByVal driverName As String)
        properties("Name") = name
        properties("DriverName") = driverName
    End Sub

    Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
        Get
            Return properties(propertyName)
        End Get
    End Property
End Class
