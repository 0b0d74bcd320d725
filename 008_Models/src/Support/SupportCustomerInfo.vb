' Holds a read-only style snapshot of one customer for support use: the customer key and name plus
' separate collections of contract items, partners, tasks, task actions and mails, each row typed
' by a nested class. The rows carry no logic; related rows are tied together only through matching
' Guid keys.
Imports HumanResourcesEnums
Namespace Support
    Public Class SupportCustomerInfo
        Public Property CustomerUID As Guid
        Public Property Name As String
        ''' <summary>
        ''' The collections have no initializer, so each stays Nothing until a caller assigns it,
        ''' and consumers must check before enumerating.
        ''' </summary>
        Public Property ContractItems As IEnumerable(Of ContractItem)
        Public Property CustomerPartners As IEnumerable(Of CustomerPartner)
        Public Property CustomerTasks As IEnumerable(Of CustomerTask)
        Public Property CustomerTaskActions As IEnumerable(Of CustomerTaskAction)
        Public Property CustomerMails As IEnumerable(Of CustomerMail)
        Public Class ContractItem
            Public Property ItemUID As Guid
            Public Property ArticleUID As Guid
            Public Property ContractUID As Guid
            Public Property ContractName As String
            Public Property ContractState As String
            ''' <summary>
            ''' Brackets are required because Date is a Visual Basic keyword.
            ''' </summary>
            Public Property [Date] As Date
            Public Property ArticleName As String
        End Class
        Public Class CustomerPartner
            Public Property CustomerPartnerUID As Guid
            Public Property Name As String
            Public Property Phone As String
        End Class
        Public Class CustomerTask
            Public Property TaskUID As Guid
            ''' <summary>
            ''' Nullable, so a task may carry no value here, unlike its required TaskUID.
            ''' </summary>
            Public Property ParentTaskUID As Guid?
            Public Property Titel As String
            Public Property StateUID As Guid?
            Public Property StateName As String
            Public Property Icon As Byte()
            Public Property CreationDate As Date
        End Class
        Public Class CustomerTaskAction
            Public Property ActionUID As Guid
            ''' <summary>
            ''' Matches a CustomerTask's TaskUID, letting actions be grouped under their task.
            ''' </summary>
            Public Property TaskUID As Guid
            Public Property Titel As String
            Public Property Icon As Byte()
            ''' <summary>
            ''' TaskActionStatus comes from the imported HumanResourcesEnums namespace; StateName is
            ''' set independently, so nothing here keeps them consistent.
            ''' </summary>
            Public Property State As TaskActionStatus
            Public Property StateName As String
        End Class
        Public Class CustomerMail
            Public Property MailUID As Guid
            Public Property Titel As String
            Public Property Subject As String
            Public Property Text As String
        End Class
    End Class
End Namespace
