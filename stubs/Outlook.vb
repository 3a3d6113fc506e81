' Stand-in for NetOffice.OutlookApi, the automation library through which Win2PDF Mail hands a
' message to Microsoft Outlook (over COM, not to be had here) when MailHelperEnabled is 2. It
' opens nothing: it records what the program hands it, one line for each call, appended to the
' file named by the environment variable WIN2PDF_OUTLOOK_RECORD, or else to
' win2pdf-outlook.record.txt in the temp folder. The lines are
'     CreateItem olMailItem
'     Subject=<text>
'     To=<text>
'     Attachment=<source>|<display name>
'     Display modal=<True/False>
' The address book holds no contacts: AddressLists is empty, so the Select Names dialog is never
' reached, and its members return empty results.
Imports System.IO

Namespace NetOffice.OutlookApi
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

    ''' <summary>Where the stand-in writes what it is handed.</summary>
    Friend Module OutlookRecord
        Public Function RecordPath() As String
            Dim file = Environment.GetEnvironmentVariable("WIN2PDF_OUTLOOK_RECORD")
            If String.IsNullOrEmpty(file) Then file = Path.Combine(Path.GetTempPath(), "win2pdf-outlook.record.txt")
            Return file
        End Function

        Public Sub Record(line As String)
            IO.File.AppendAllText(RecordPath(), line & Environment.NewLine)
        End Sub
    End Module

    Public Class Application
        Public Function CreateItem(type As Enums.OlItemType) As Object
            Record("CreateItem " & type.ToString())
            Return New _MailItem
        End Function
        Public ReadOnly Property Session As New _NameSpace
    End Class

    Public Class _MailItem
        Private _subject As String = ""
        Private _to As String = ""
        Public Property Subject As String
            Get
                Return _subject
            End Get
            Set(value As String)
                _subject = value
                Record("Subject=" & value)
            End Set
        End Property
        Public Property [To] As String
            Get
                Return _to
            End Get
            Set(value As String)
                _to = value
                Record("To=" & value)
            End Set
        End Property
        Public ReadOnly Property Attachments As New Attachments
        Public Sub Display(modal As Object)
            Record("Display modal=" & Convert.ToString(modal))
        End Sub
    End Class

    Public Class Attachments
        Public Function Add(source As Object, type As Object, position As Object, displayName As Object) As Object
            Record("Attachment=" & Convert.ToString(source) & "|" & Convert.ToString(displayName))
            Return Nothing
        End Function
    End Class

    Public Class _NameSpace
        Public ReadOnly Property AddressLists As New AddressLists
        Public Function GetDefaultFolder(folder As Enums.OlDefaultFolders) As Folder
            Return New Folder With {.EntryID = folder.ToString()}
        End Function
        Public Function CompareEntryIDs(first As String, second As String) As Boolean
            Return String.Equals(first, second)
        End Function
        Public Function GetSelectNamesDialog() As SelectNamesDialog
            Return New SelectNamesDialog
        End Function
        Public Function GetAddressEntryFromID(id As String) As AddressEntry
            Return New AddressEntry
        End Function
    End Class

    Public Class AddressLists
        Inherits List(Of AddressList)
    End Class

    Public Class AddressList
        Public Function GetContactsFolder() As Folder
            Return Nothing
        End Function
    End Class

    Public Class Folder
        Public Property EntryID As String
    End Class

    Public Class SelectNamesDialog
        Public Property InitialAddressList As AddressList
        Public ReadOnly Property Recipients As New List(Of Recipient)
        Public Sub Display()
        End Sub
    End Class

    Public Class Recipient
        Public Property EntryID As String
        Public Property Type As Integer
    End Class

    Public Class AddressEntry
        Public Function GetContact() As ContactItem
            Return New ContactItem With {.Email1Address = ""}
        End Function
    End Class

    Public Class ContactItem
        Public Property Email1Address As String
    End Class
End Namespace
