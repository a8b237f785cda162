' Stand-in for Outlook as MailHelper.vb sees it through NetOffice.OutlookApi; there is no COM and
' no Outlook here. A mail item's Display prints the draft on standard output in place of Outlook's
' compose window. The address book is the text file named by the environment variable
' OUTLOOK_ADDRESS_BOOK: one address entry a line, "name;address;type", where type (To, Cc or Bcc) is
' what was picked for it in the select-names dialog; the name is the entry's display name, and a
' line with none is an address typed into the dialog. Without that file the address book calls fail.
Namespace Enums
    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Enum OlAttachmentType
        olByValue = 1
    End Enum

    Public Enum OlDefaultFolders
        olFolderContacts = 10
    End Enum

    Public Enum OlMailRecipientType
        olTo = 1
        olCC = 2
        olBCC = 3
    End Enum
End Namespace

' Stands for Outlook's start: FocusApp starts a program named Outlook when none runs.
Module OutlookProgram
    Sub Main()
    End Sub
End Module

Public Class _Application
    Public Function CreateItem(ByVal ItemType As Enums.OlItemType) As _MailItem
        Return New _MailItem
    End Function

    Public ReadOnly Property Session As _NameSpace
        Get
            Return New _NameSpace
        End Get
    End Property
End Class

Public Class Application
    Inherits _Application
End Class

Public Class _MailItem
    Public Property Subject As String = ""
    Public Property [To] As String = ""
    Public ReadOnly Property Attachments As New Attachments

    Public Sub Display(Optional ByVal Modal As Object = Nothing)
        Console.WriteLine("Outlook draft")
        Console.WriteLine("To: " & [To])
        Console.WriteLine("Subject: " & Subject)
        For Each item As Attachment In Attachments
            Console.WriteLine("Attachment: " & item.DisplayName & " (" & item.Source & ")")
        Next
    End Sub
End Class

Public Class Attachments
    Inherits List(Of Attachment)

    Public Overloads Function Add(ByVal Source As Object, ByVal Type As Object, ByVal Position As Object, ByVal DisplayName As Object) As Attachment
        Dim item As New Attachment With {.Source = CStr(Source), .DisplayName = CStr(DisplayName)}
        Add(item)
        Return item
    End Function
End Class

Public Class Attachment
    Friend Property Source As String
    Friend Property DisplayName As String
End Class

Public Class _NameSpace
    Private Const ContactsEntryID As String = "Contacts"
    Private ReadOnly entries As New List(Of AddressEntry)

    Friend Sub New()
        Dim path As String = Environment.GetEnvironmentVariable("OUTLOOK_ADDRESS_BOOK")
        If String.IsNullOrEmpty(path) OrElse Not IO.File.Exists(path) Then
            Throw New InvalidOperationException("The Outlook address book could not be opened.")
        End If
        For Each line As String In IO.File.ReadAllLines(path)
            Dim fields As String() = line.Split(";"c)
            If fields.Length = 3 Then
                entries.Add(New AddressEntry With {.EntryID = CStr(entries.Count), .Address = fields(1).Trim,
                    .Type = [Enum].Parse(GetType(Enums.OlMailRecipientType), "ol" & fields(2).Trim, True)})
            End If
        Next
    End Sub

    Public Function GetDefaultFolder(ByVal FolderType As Enums.OlDefaultFolders) As Folder
        Return New Folder With {.EntryID = ContactsEntryID}
    End Function

    ' The one address list is the one that the contacts folder backs.
    Public ReadOnly Property AddressLists As AddressLists
        Get
            Return New AddressLists From {New AddressList With {.ContactsFolder = GetDefaultFolder(Enums.OlDefaultFolders.olFolderContacts)}}
        End Get
    End Property

    Public Function CompareEntryIDs(ByVal FirstEntryID As String, ByVal SecondEntryID As String) As Boolean
        Return FirstEntryID = SecondEntryID
    End Function

    Public Function GetSelectNamesDialog() As SelectNamesDialog
        Return New SelectNamesDialog(entries)
    End Function

    Public Function GetAddressEntryFromID(ByVal ID As String) As AddressEntry
        Return entries(CInt(ID))
    End Function
End Class

Public Class Folder
    Public Property EntryID As String
End Class

Public Class AddressLists
    Inherits List(Of AddressList)
End Class

Public Class AddressList
    Friend Property ContactsFolder As Folder

    Public Function GetContactsFolder() As Folder
        Return ContactsFolder
    End Function
End Class

Public Class SelectNamesDialog
    Private ReadOnly entries As List(Of AddressEntry)

    Friend Sub New(ByVal book As List(Of AddressEntry))
        entries = book
    End Sub

    Public Property InitialAddressList As AddressList
    Public ReadOnly Property Recipients As New List(Of Recipient)

    ' Takes the picks that the address book file holds.
    Public Sub Display()
        Recipients.Clear()
        For Each entry As AddressEntry In entries
            Recipients.Add(New Recipient With {.EntryID = entry.EntryID, .Type = entry.Type})
        Next
    End Sub
End Class

Public Class Recipient
    Public Property EntryID As String
    Public Property Type As Integer
End Class

Public Class AddressEntry
    Friend Property EntryID As String
    Public Property Address As String
    Friend Property Type As Integer
End Class
