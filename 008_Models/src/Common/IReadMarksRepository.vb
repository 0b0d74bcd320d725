' A read mark is found by the triple of LesevermerkLinkTypen, link id and employment id. It can
' also be found by its own id or through a generic IQuery(Of ReadMark).
Imports Models.Common
Imports Models.Repositories
Imports HumanResourcesEnums

Namespace Common
    Public Interface IReadMarksRepository
        Sub Add(mark As ReadMark)
        Sub Delete(mark As ReadMark)
        Sub MarkAsChanged(mark As ReadMark)
        Function GetItem(id As Guid) As ReadMark
        Function GetItems(query As IQuery(Of ReadMark)) As IEnumerable(Of ReadMark)
        Function GetReadMark(linkType As LesevermerkLinkTypen, linkUID As Guid, employmentUID As Guid) As ReadMark
        Sub ClearChanges()
        Sub SaveChanges()
    End Interface
End Namespace
