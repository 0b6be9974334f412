' Stand-in for Microsoft Outlook (a host program that can't be had here): only the types and members
' that F_Start uses. No Outlook runs behind it, so CreateItem fails as it does where none is installed.
Namespace Global.Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Interface _Application
        Function CreateItem(ItemType As OlItemType) As Object
    End Interface

    Public Class Application
        Implements _Application

        Public Function CreateItem(ItemType As OlItemType) As Object Implements _Application.CreateItem
            Throw New System.InvalidOperationException("Outlook is not installed.")
        End Function
    End Class

    Public Interface _MailItem
        Property Subject As String
        Property Body As String
        Property [To] As String
        ReadOnly Property Attachments As Attachments
        Sub Display()
    End Interface

    Public Interface Attachments
        Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Object
    End Interface

End Namespace
