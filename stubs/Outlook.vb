' Stand-in for the mail program's automation library (NetOffice.OutlookApi): the members the
' program calls. Its behaviour comes with the issue "Mail".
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

    Public Class Application
        Public Sub New()
            Throw New NotImplementedException("Mail")
        End Sub
        Public Function CreateItem(type As Enums.OlItemType) As Object
            Throw New NotImplementedException("Mail")
        End Function
        Public ReadOnly Property Session As _NameSpace
    End Class

    Public Class _MailItem
        Public Property Subject As String
        Public Property [To] As String
        Public ReadOnly Property Attachments As New Attachments
        Public Sub Display(modal As Object)
            Throw New NotImplementedException("Mail")
        End Sub
    End Class

    Public Class Attachments
        Public Function Add(source As Object, type As Object, position As Object, displayName As Object) As Object
            Throw New NotImplementedException("Mail")
        End Function
    End Class

    Public Class _NameSpace
        Public ReadOnly Property AddressLists As AddressLists
        Public Function GetDefaultFolder(folder As Enums.OlDefaultFolders) As Folder
            Throw New NotImplementedException("Mail")
        End Function
        Public Function CompareEntryIDs(first As String, second As String) As Boolean
            Throw New NotImplementedException("Mail")
        End Function
        Public Function GetSelectNamesDialog() As SelectNamesDialog
            Throw New NotImplementedException("Mail")
        End Function
        Public Function GetAddressEntryFromID(id As String) As AddressEntry
            Throw New NotImplementedException("Mail")
        End Function
    End Class

    Public Class AddressLists
        Inherits List(Of AddressList)
    End Class

    Public Class AddressList
        Public Function GetContactsFolder() As Folder
            Throw New NotImplementedException("Mail")
        End Function
    End Class

    Public Class Folder
        Public Property EntryID As String
    End Class

    Public Class SelectNamesDialog
        Public Property InitialAddressList As AddressList
        Public ReadOnly Property Recipients As New List(Of Recipient)
        Public Sub Display()
            Throw New NotImplementedException("Mail")
        End Sub
    End Class

    Public Class Recipient
        Public Property EntryID As String
        Public Property Type As Integer
    End Class

    Public Class AddressEntry
        Public Function GetContact() As ContactItem
            Throw New NotImplementedException("Mail")
        End Function
    End Class

    Public Class ContactItem
        Public Property Email1Address As String
    End Class
End Namespace
