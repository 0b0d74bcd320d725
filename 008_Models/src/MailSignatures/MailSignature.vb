' Holds one mail signature as plain properties: title, type, optional employment link, text or
' SmartDocx bytes, sort order and an optional validity period.
Namespace MailSignatures
Public Class MailSignature
    Public Property SignatureUID As Guid
    Public Property Titel As String
    Public Property Typ As HumanResourcesEnums.SignaturTypen
    Public Property EmploymentUID As Guid?
    Public Property EmploymentName As String
    Public Property Text As String
    Public Property IsSmartDocx As Boolean
    Public Property SmartDocxData As Byte()
    Public Property SortID As Integer
    Public Property ValidFrom As Date?
    Public Property ValidTo As Date?

End Class
End Namespace
