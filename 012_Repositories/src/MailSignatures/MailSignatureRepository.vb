' Implements the mail signature repository contract without keeping any state: the add, delete,
' mark-changed, clear and save calls return without doing anything, and queries yield no
' signatures, so callers may make these calls in any order.
Imports Models.MailSignatures

Namespace MailSignatures
Public Class MailSignatureRepository
    Implements IMailSignaturesRepository

    Public Sub Add(entry As MailSignature) Implements IMailSignaturesRepository.Add
    End Sub

    Public Sub Delete(entry As MailSignature) Implements IMailSignaturesRepository.Delete
    End Sub

    Public Sub MarkAsChanged(entry As MailSignature) Implements IMailSignaturesRepository.MarkAsChanged
    End Sub

    Public Sub ClearChanges() Implements IMailSignaturesRepository.ClearChanges
    End Sub

    Public Sub SaveChanges() Implements IMailSignaturesRepository.SaveChanges
    End Sub

    Public Function GetMailSignatures(query As Models.Repositories.IQuery(Of MailSignature)) As IEnumerable(Of MailSignature) Implements IMailSignaturesRepository.GetMailSignatures
        ' The query argument is never read; each call builds a new empty list, so enumerating the
        ' result always gives zero items.
        Return New List(Of MailSignature)
    End Function
End Class
End Namespace
