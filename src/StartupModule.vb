Imports System.Management
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports Microsoft.Win32

Module StartupModule
    ''' <summary>
    ''' Standard Win32 message identifiers and the SC_CLOSE system-command code, kept as integers
    ''' for comparison with window-message IDs.
    ''' </summary>
    Public Const WM_SYSCOMMAND As Integer = &H112%
    Public Const SC_CLOSE As Integer = &HF060
    Public Const WM_COMMAND As Integer = &H111%
    Public Const WM_LBUTTONDOWN As Integer = &H201%
    Public Const WM_PARENTNOTIFY As Integer = &H210%

    Public Const WIN2PDF_COMPANY As String = "BriviRex"
    Public Const WIN2PDF_PRODUCT As String = "Win2PDF"
    Public Const MAILHELPER_PRODUCT As String = "Win2PDF Mail Helper"

    ''' <summary>
    ''' Registry value names for the per-printer mail fields. The matching names below with Default
    ''' in them are the product-wide counterparts that MySaveDefaultSetting writes beside the
    ''' per-printer value.
    ''' </summary>
    Public Const REGSTR_MAIL_SUBJECT As String = "PDFMailSubject"
    Public Const REGSTR_MAIL_RECIPIENTS As String = "PDFMailRecipients"
    Public Const REGSTR_MAIL_CCRECIPIENTS As String = "PDFMailCCRecipients"
    Public Const REGSTR_MAIL_BCCRECIPIENTS As String = "PDFMailBCCRecipients"
    Public Const REGSTR_MAIL_NOTE As String = "PDFMailNote"
    Public Const REGSTR_MAIL_HTML As String = "PDFMailHTML"
    Public Const REGSTR_MAIL_SIGNATURE As String = "PDFMailSignature"

    Public Const WIN2PDF_DEFAULT_SUBJECT As String = "PDFMailDefaultSubject"
    Public Const WIN2PDF_DEFAULT_RECIPIENTS As String = "PDFMailDefaultRecipients"
    Public Const WIN2PDF_DEFAULT_CCRECIPIENTS As String = "PDFMailDefaultCCRecipients"
    Public Const WIN2PDF_DEFAULT_BCCRECIPIENTS As String = "PDFMailDefaultBCCRecipients"
    Public Const WIN2PDF_DEFAULT_NOTE As String = "PDFMailDefaultNote"
    Public Const WIN2PDF_DEFAULT_HTML As String = "PDFMailDefaultHTML"
    Public Const WIN2PDF_DEFAULT_SIGNATURE As String = "PDFMailDefaultSignature"
    Public Const SMTP_FROMADDRESS As String = "PDFMailFrom"
    Public Const SMTP_SERVERNAME As String = "PDFMailServerName"
    Public Const SMTP_USERNAME As String = "PDFMailUserName"
    Public Const SMTP_PASSWORD As String = "PDFMailPassword"
    Public Const SMTP_AUTHENTICATION As String = "PDFMailAuthentication"
    Public Const SMTP_PORT As String = "PDFMailPort"
    Public Const SMTP_REQUIRE_SSL As String = "PDFMailRequireSSL"
    Public Const SMTP_DISABLE_AUTO_SEND As String = "PDFMailDisableAutoSend"

    ''' <summary>
    ''' Value names for settings stored in the form produced by Encrypt and read back through
    ''' Decrypt.
    ''' </summary>
    Public Const SMTP_FROMADDRESS_ENCRYPTED As String = "SMTPFromEncrypted"
    Public Const SMTP_SERVERNAME_ENCRYPTED As String = "SMTPServerNameEncrypted"
    Public Const SMTP_USERNAME_ENCRYPTED As String = "SMTPUserNameEncrypted"
    Public Const SMTP_PASSWORD_ENCRYPTED As String = "SMTPPasswordEncrypted"
    Public Const SMTP_AUTHENTICATION_ENCRYPTED As String = "SMTPAuthenticationEncrypted"
    Public Const SMTP_PORT_ENCRYPTED As String = "SMTPPortEncrypted"
    Public Const SMTP_REQUIRE_SSL_ENCRYPTED As String = "PDFMailRequireSSLEncrypted"

    Public Const SMTP_DEFAULT_FROMADDRESS_ENCRYPTED As String = "SMTPDefaultFromEncrypted"
    Public Const SMTP_DEFAULT_SERVERNAME_ENCRYPTED As String = "SMTPDefaultServerNameEncrypted"
    Public Const SMTP_DEFAULT_USERNAME_ENCRYPTED As String = "SMTPDefaultUserNameEncrypted"
    Public Const SMTP_DEFAULT_PASSWORD_ENCRYPTED As String = "SMTPDefaultPasswordEncrypted"
    Public Const SMTP_DEFAULT_AUTHENTICATION_ENCRYPTED As String = "SMTPDefaultAuthenticationEncrypted"
    Public Const SMTP_DEFAULT_PORT_ENCRYPTED As String = "SMTPDefaultPortEncrypted"
    Public Const SMTP_DEFAULT_REQUIRE_SSL_ENCRYPTED As String = "PDFMailDefaultRequireSSLEncrypted"
    Public Const SMTP_DEFAULT_DISABLE_AUTO_SEND As String = "PDFMailDefaultDisableAutoSend"

    Public Const MAILHELPER_PATH As String = "MailHelper path"
    Public Const REGSTR_MAIL_AUTO_SEND As String = "PDFMailAutoSend"
    Public Const SMTP_ATTACHMENT As String = "SMTPAttachment"

    Public Const MAILHELPER_ENABLED As String = "MailHelperEnabled"
    Public Const MAILHELPER_DEFAULT_ENABLED As String = "MailHelperDefaultEnabled"

    ''' <summary>
    ''' Only the first 8 characters of any key given to Encrypt or Decrypt are used.
    ''' </summary>
    Public Const EncryptKey As String = "YOUR_KEY"
    ''' <summary>
    ''' Set by the QUIET and QUIETDELETE arguments, or by an auto-send setting of "1" when auto-send
    ''' is not disabled.
    ''' </summary>
    Public NoInteraction As Boolean = False
    Public AutoSend As Boolean = False
    Public bDisableAutoSend As Boolean = False
    ''' <summary>
    ''' Besides naming the printer, this is the registry section Main reads the mail and SMTP
    ''' settings from. It is replaced by the command line or by the SelectPrinter choice.
    ''' </summary>
    Public PrinterName As String = "Win2PDF"
    ''' <summary>
    ''' These mail fields are filled from the command line only when the argument count matches the
    ''' full positional form in Main.
    ''' </summary>
    Public MailRecipients As String = ""
    Public MailCCAddress As String = ""
    Public MailBCCAddress As String = ""
    Public MailSubject As String = ""
    Public MailNote As String = ""
    Public MailAttachment As String = ""

    ''' <summary>
    ''' MySaveSetting1 and MySaveSettingDword1 use this to decide whether to also write under
    ''' HKEY_LOCAL_MACHINE.
    ''' </summary>
    Friend Function IsRunAsAdmin() As Boolean
        Dim principal As System.Security.Principal.WindowsPrincipal = New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent())
        If Not principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Reports problems by throwing an Exception whose message is meant for the user, rather than
    ''' returning a result. Empty text throws only when checkNull is True.
    ''' </summary>
    Public Sub ValidateEmailAddress(ByVal txt As System.Windows.Forms.TextBox, Optional checkNull As Boolean = True)
        If (txt.TextLength = 0) Then
            If checkNull Then
                Throw New System.Exception("Email address is a required field")
            End If
        Else
            ' Only the presence of a "." and an "@" anywhere in the text is tested, so "a.b@c"
            ' passes.
            If ((txt.Text.IndexOf(".") = -1) Or (txt.Text.IndexOf("@") = -1)) Then
                Throw New System.Exception("E-mail address must be valid e-mail address format." + vbCr + "For example 'someone@microsoft.com'")
            End If
        End If
    End Sub

    ''' <summary>
    ''' DES-encrypts the UTF-8 bytes of strText with the fixed IV and returns Base64. Decrypt
    ''' reverses it only with the same first 8 key characters. If anything throws, the exception
    ''' message is returned in place of ciphertext.
    ''' </summary>
    Public Function Encrypt(ByVal strText As String, ByVal strEncrKey As String) As String
        Dim byKey(7) As Byte
        Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

        Try
            ' DES needs exactly 8 key bytes. A key shorter than 8 characters, or one whose
            ' non-ASCII characters encode to more bytes, makes CreateEncryptor throw, and control
            ' goes to the Catch.
            byKey = System.Text.Encoding.UTF8.GetBytes(Left(strEncrKey, 8))

            Dim des As New DESCryptoServiceProvider()
            Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(strText)

            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(byKey, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' FlushFinalBlock writes the padded last block into ms. Without it, ToArray would lack
            ' the final block and Decrypt would fail.
            cs.FlushFinalBlock()

            Return Convert.ToBase64String(ms.ToArray())
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Empty input is returned unchanged. Any failure (bad Base64, wrong key, bad padding) returns
    ''' "", so a failed decryption looks the same as an empty stored value.
    ''' </summary>
    Public Function Decrypt(ByVal strText As String, ByVal sDecrKey As String) As String
        If (strText <> "") Then
            Dim byKey() As Byte = {}
            Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}
            Dim inputByteArray(strText.Length) As Byte

            Try
                byKey = Text.Encoding.UTF8.GetBytes(Left(sDecrKey, 8))

                Dim des As New DESCryptoServiceProvider()
                inputByteArray = Convert.FromBase64String(strText)

                Dim ms As New MemoryStream()
                Dim cs As New CryptoStream(ms, des.CreateDecryptor(byKey, IV), CryptoStreamMode.Write)
                cs.Write(inputByteArray, 0, inputByteArray.Length)
                cs.FlushFinalBlock()

                ' UTF-8 mirrors the encoding Encrypt used on the plaintext.
                Dim encoding As System.Text.Encoding = System.Text.Encoding.UTF8
                Return encoding.GetString(ms.ToArray)
            Catch ex As Exception
                Return ""
            End Try
        Else
            Return (strText)
        End If
    End Function

    ''' <summary>
    ''' Tries three stores in order, each only while the result is still "". First the VB GetSetting
    ''' store for AppName and section, then HKCU and then HKLM under a fixed vendor folder plus
    ''' section. AppName affects only the first lookup.
    ''' </summary>
    Private Function MyGetSetting1(ByVal AppName As String, ByVal section As String, ByVal KeyName As String) As String
        Dim RetVal As String
        RetVal = GetSetting(AppName, section, KeyName, "")
        If (RetVal = "") Then
            Dim KEY As RegistryKey
            Const KEYLOCATION As String = "Software\BriviRex\"
            KEY = Registry.CurrentUser.OpenSubKey(KEYLOCATION + section, False)
            If Not KEY Is Nothing Then
                ' GetValue gives Nothing for a missing value, and VB's "=" treats Nothing as equal
                ' to "", so the HKLM fallback still runs.
                RetVal = KEY.GetValue(KeyName)
                KEY.Close()
            End If

            If (RetVal = "") Then
                KEY = Registry.LocalMachine.OpenSubKey(KEYLOCATION + section, False)
                If Not KEY Is Nothing Then
                    RetVal = KEY.GetValue(KeyName)
                    KEY.Close()
                End If
            End If
        End If
        Return RetVal

    End Function
    ''' <summary>
    ''' Adds a second pass over the product-wide section, then DefValue. For example,
    ''' MyGetSetting(company, "PrinterA", SMTP_PORT, "25") checks PrinterA in all three stores, then
    ''' WIN2PDF_PRODUCT in all three, then returns "25". The second pass is skipped when section
    ''' already equals WIN2PDF_PRODUCT, ignoring case.
    ''' </summary>
    Public Function MyGetSetting(ByVal AppName As String, ByVal section As String, ByVal KeyName As String, Optional ByVal DefValue As String = "") As String
        Dim RetVal As String
        RetVal = MyGetSetting1(AppName, section, KeyName)
        If RetVal = "" And String.Compare(section, WIN2PDF_PRODUCT, True) <> 0 Then
            RetVal = MyGetSetting1(AppName, WIN2PDF_PRODUCT, KeyName)
        End If
        If RetVal = "" Then
            RetVal = DefValue
        End If
        MyGetSetting = RetVal
    End Function

    ''' <summary>
    ''' Writes to the VB settings store and, when running as administrator, to
    ''' HKLM\Software\CompanyName\ProductName. The HKLM write happens only if that key already
    ''' exists, because OpenSubKey does not create keys. MyGetSetting1 checks the VB store first, so
    ''' that copy wins on reads.
    ''' </summary>
    Public Sub MySaveSetting1(ByVal CompanyName As String, ByVal ProductName As String, ByVal ValueName As String, ByVal Value As String)
        SaveSetting(CompanyName, ProductName, ValueName, Value)
        Dim KEY As RegistryKey
        Dim KEYLOCATION As String = "Software\" + CompanyName + "\" + ProductName
        If IsRunAsAdmin() Then
            KEY = Registry.LocalMachine.OpenSubKey(KEYLOCATION, True)
            If Not KEY Is Nothing Then
                KEY.SetValue(ValueName, Value)
                KEY.Close()
            End If
        End If
        SaveSetting(CompanyName, ProductName, ValueName, Value)
    End Sub

    Public Sub MySaveSetting(ByVal CompanyName As String, ByVal ProductName As String, ByVal ValueName As String, ByVal Value As String)
        MySaveSetting1(CompanyName, ProductName, ValueName, Value)
    End Sub

    ''' <summary>
    ''' Stores the value under the printer's section with its own name and under the product-wide
    ''' section with the Default name that Main's fallback lookups use.
    ''' </summary>
    Public Sub MySaveDefaultSetting(ByVal CompanyName As String, ByVal ProductName As String, ByVal ValueName As String, ByVal ValueNameDefault As String, ByVal Value As String)
        MySaveSetting1(CompanyName, ProductName, ValueName, Value)
        MySaveSetting1(CompanyName, WIN2PDF_PRODUCT, ValueNameDefault, Value)
    End Sub

    ''' <summary>
    ''' Passing an Integer makes SetValue store a DWORD. It skips the VB settings store, writing to
    ''' HKLM when running as administrator and to HKCU, each only if the key already exists.
    ''' </summary>
    Public Sub MySaveSettingDword1(ByVal CompanyName As String, ByVal ProductName As String, ByVal ValueName As String, ByVal Value As Integer)
        Dim KEY As RegistryKey
        Dim KEYLOCATION As String = "Software\" + CompanyName + "\" + ProductName
        If IsRunAsAdmin() Then
            KEY = Registry.LocalMachine.OpenSubKey(KEYLOCATION, True)
            If Not KEY Is Nothing Then
                KEY.SetValue(ValueName, Value)
                KEY.Close()
            End If
        End If

        KEY = Registry.CurrentUser.OpenSubKey(KEYLOCATION, True)
        If Not KEY Is Nothing Then
            KEY.SetValue(ValueName, Value)
            KEY.Close()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the DWORD into the product-wide section as well, unless ProductName already names
    ''' that section, ignoring case.
    ''' </summary>
    Public Sub MySaveSettingDword(ByVal CompanyName As String, ByVal ProductName As String, ByVal ValueName As String, ByVal Value As Integer)
        MySaveSettingDword1(CompanyName, ProductName, ValueName, Value)
        If String.Compare(ProductName, WIN2PDF_PRODUCT, True) <> 0 Then
            MySaveSettingDword1(CompanyName, WIN2PDF_PRODUCT, ValueName, Value)
        End If
    End Sub

    ''' <summary>
    ''' Centers over the parent's client area in screen coordinates, or over the working area of the
    ''' screen that holds the form's current location. For example, a parent client area at
    ''' (100,100) sized 800x600 and a 300x200 form give (100+500\2, 100+400\2) = (350, 300). The "\"
    ''' operator truncates odd remainders.
    ''' </summary>
    Public Sub CenterForm(ByVal frm As Form, Optional ByVal parent As Form = Nothing)
        Dim ScreenRect As Rectangle
        Dim Pleft As Integer
        Dim PTop As Integer
        If Not parent Is Nothing Then
            ScreenRect = parent.RectangleToScreen(parent.ClientRectangle)
        Else
            ScreenRect = Screen.FromPoint(frm.Location).WorkingArea
        End If
        Pleft = ScreenRect.Left + (ScreenRect.Width - frm.Width) \ 2
        PTop = ScreenRect.Top + (ScreenRect.Height - frm.Height) \ 2
        frm.Location = New System.Drawing.Point(Pleft, PTop)
    End Sub

    ''' <summary>
    ''' WinForms dialogs run by Application.Run need a single-threaded apartment.
    ''' </summary>
    <STAThread()> _
    Function Main(ByVal CmdArgs() As String) As Integer
        Dim Configure As Boolean = False
        Dim DeleteFile As Boolean = False
        Dim SelPrinter As Boolean = False
        ' argc is the index of the first positional argument. It stays 1 after a keyword and
        ' becomes 0 when the first argument is itself the printer name.
        Dim argc As Integer = 1
        If (CmdArgs.Length > 0) Then
            Select Case CmdArgs(0).ToUpper
                Case "CONFIG"
                    Configure = True
                    SelPrinter = True
                Case "QUIET"
                    NoInteraction = True
                Case "DELETE"
                    DeleteFile = True
                Case "QUIETDELETE"
                    NoInteraction = True
                    DeleteFile = True
                Case Else
                    PrinterName = CmdArgs(0)
                    argc = 0
            End Select

            ' Exactly two arguments make the second the printer name and suppress the chooser. For
            ' example, "CONFIG PrinterA" opens the settings form for PrinterA directly.
            If (CmdArgs.Length = 2) Then
                PrinterName = CmdArgs(1)
                SelPrinter = False
            ElseIf (CmdArgs.Length = argc + 7) Then
                PrinterName = CmdArgs(argc + 0)
                MailAttachment = CmdArgs(argc + 1)
                MailRecipients = CmdArgs(argc + 2)
                MailCCAddress = CmdArgs(argc + 3)
                MailBCCAddress = CmdArgs(argc + 4)
                MailSubject = CmdArgs(argc + 5)
                MailNote = CmdArgs(argc + 6)
            End If
        End If

        ' Reached only for CONFIG without a printer name. Closing the chooser with no selection
        ' leaves Main's default return value of 0.
        If (SelPrinter) Then
            Dim MyPrinterForm As New SelectPrinter
            Application.Run(MyPrinterForm)
            if (MyPrinterForm.printer.Length = 0) Then Exit Function
            PrinterName = MyPrinterForm.printer
        End If

        ' A per-printer disable flag wins. Only when it is empty is the separately named
        ' product-wide default consulted. MyGetSetting's own fallback searches the product section
        ' under the first name, not this one.
        Dim sDisableAutoSend As String
        sDisableAutoSend = MyGetSetting(WIN2PDF_COMPANY, PrinterName, SMTP_DISABLE_AUTO_SEND, "")
        If (sDisableAutoSend = "") Then
            sDisableAutoSend = MyGetSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, SMTP_DEFAULT_DISABLE_AUTO_SEND, "")
        End If
        ' "1" disables auto-send and prevents the auto-send setting from being read. Otherwise the
        ' printer's auto-send value of "1" switches to unattended sending.
        If (sDisableAutoSend = "1") Then
            bDisableAutoSend = True
        ElseIf (MyGetSetting(WIN2PDF_COMPANY, PrinterName, REGSTR_MAIL_AUTO_SEND, "") = "1") Then
            NoInteraction = True
            AutoSend = True
        End If

        ' "And" binds tighter than "OrElse", so the settings form opens when both the plain and
        ' encrypted server names are empty, or whenever CONFIG was given.
        If ((MyGetSetting(WIN2PDF_COMPANY, PrinterName, SMTP_SERVERNAME, "") = "") _
            And (MyGetSetting(WIN2PDF_COMPANY, PrinterName, SMTP_SERVERNAME_ENCRYPTED, "") = "") OrElse Configure) Then
            Dim MySettingsForm As New mailsettings
            Application.Run(MySettingsForm)
        Else
            Dim MyMailForm As New MailHelper
            MyMailForm.Text = "Win2PDF Mail Helper - " + PrinterName
            Application.Run(MyMailForm)
            ' Runs after the mail form closes. The command-line attachment path is preferred, and
            ' the stored SMTP_ATTACHMENT setting is used only when the path is empty.
            If (DeleteFile) Then
                File.Delete(If(MailAttachment <> "", MailAttachment, MyGetSetting(WIN2PDF_COMPANY, PrinterName, SMTP_ATTACHMENT, "")))
            End If
            Main = 0
        End If
    End Function
End Module
