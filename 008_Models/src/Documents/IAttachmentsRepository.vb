' Declares add, delete and change marking for Document attachments on top of IRepository's
' members. Attachments are looked up by a single id, by a list of ids, or by an AnhangLinkTypen
' link type, a link id and a Sichtbarkeitslevel.
Imports System.Linq.Expressions
Imports HumanResourcesEnums

Namespace Documents

Public Interface IAttachmentsRepository
    Inherits IRepository

    Sub Add(ByVal attachment As Document)

    Sub Delete(ByVal attachment As Document)

    Sub MarkAsChanged(ByVal attachment As Document)

    Function GetAttachment(ByVal id As Guid) As Document

    Function GetAttachments(ByVal linkType As AnhangLinkTypen, ByVal linkUID As Guid, ByVal visibilityLevel As Sichtbarkeitslevel) As IEnumerable(Of Document)

    Function GetAttachments(ByVal ids As IEnumerable(Of Guid)) As IEnumerable(Of Document)
End Interface
End Namespace
