' Keeps attachment documents in a database table and holds pending edits in memory until they are
' saved. Add, Delete and MarkAsChanged only record work in three sets: new documents, changed
' documents and the ids of deleted ones. The read methods merge stored rows with these pending
' sets, so callers see their unsaved edits. SaveChanges writes the changed, deleted and new sets
' into an Entities context in that order and clears them only after the context saves.
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Documents
Imports Models.Documents.IO
Imports ExtensionMethods
Imports System.Runtime.CompilerServices

Namespace Documents

<RepositoryComponent>
Partial Public Class AttachmentsRepository
    Implements IAttachmentsRepository, IDataComponent

    ''' <summary>
    ''' A new context is created from the factory for each read or save, and disposed afterwards.
    ''' </summary>
    Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    Private ReadOnly _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    ''' <summary>
    ''' Changed and new documents are matched by the set's equality for Document; deletions are
    ''' tracked by Id alone.
    ''' </summary>
    Private ReadOnly _changedAttachments As New HashSet(Of Models.Documents.Document)
    Private ReadOnly _deletedAttachments As New HashSet(Of Guid)
    Private ReadOnly _newAttachments As New HashSet(Of Models.Documents.Document)

    Public Sub Add(attachment As Models.Documents.Document) Implements IAttachmentsRepository.Add
        If attachment Is Nothing OrElse _newAttachments.Contains(attachment) Then Exit Sub
        _newAttachments.Add(attachment)
    End Sub

    ''' <summary>
    ''' Deleting a document that is still only pending as new just drops it, so no row is ever
    ''' written or removed for it.
    ''' </summary>
    Public Sub Delete(attachment As Models.Documents.Document) Implements IAttachmentsRepository.Delete
        If attachment Is Nothing Then Exit Sub
        If _newAttachments.Contains(attachment) Then
            _newAttachments.Remove(attachment)
        Else
            _deletedAttachments.Add(attachment.Id)
        End If
        ' Dropping it from the changed set keeps SaveChangedAttachments from updating a row that
        ' is also being removed.
        _changedAttachments.Remove(attachment)
    End Sub

    Public Sub MarkAsChanged(attachment As Models.Documents.Document) Implements IAttachmentsRepository.MarkAsChanged
        If attachment Is Nothing OrElse _changedAttachments.Contains(attachment) Then Exit Sub
        _changedAttachments.Add(attachment)
    End Sub

    Public Function GetAttachment(id As Guid) As Models.Documents.Document Implements IAttachmentsRepository.GetAttachment
        ' Pending versions come first, so an unsaved edit hides the stored row with the same Id.
        Dim attachment = _changedAttachments.Union(_newAttachments).Where(Function(x) x.Id = id).FirstOrDefault()
        ' A pending deletion yields Nothing without touching the database.
        If attachment Is Nothing AndAlso Not _deletedAttachments.Contains(id) Then
            Using entities = _contextFactory()
                ' FirstOrDefault runs the query before the Using block disposes the context.
                attachment = GetAttachments(entities).FirstOrDefault(Function(x) x.Id = id)
            End Using
        End If
        Return attachment
    End Function

    Public Function GetAttachments(linkType As AnhangLinkTypen, linkUID As Guid,
                                   visibilityLevel As Sichtbarkeitslevel) As IEnumerable(Of Models.Documents.Document) Implements IAttachmentsRepository.GetAttachments
        Dim unchanged As IEnumerable(Of Models.Documents.Document) = Nothing
        Dim added As IEnumerable(Of Models.Documents.Document) = Nothing
        Using entities = _contextFactory()
            entities.SetAsReadOnly()
            ' Changed ids are excluded from the stored rows because their current version comes
            ' from memory below.
            Dim excludedIds = _changedAttachments.Select(Function(y) y.Id).Union(_deletedAttachments)
            ' Visibility is an upper bound: a request for level 2 includes rows whose level value
            ' is 0, 1 or 2. ToList loads the rows while the context is still open.
            unchanged = GetAttachments(entities).Where(Function(x) Not excludedIds.Contains(
                x.Id) AndAlso CInt(x.LinkType) = linkType AndAlso x.LinkUID = linkUID AndAlso CInt(x.Visibility) <= visibilityLevel).ToList()
            ' This query over the in-memory sets is deferred. It runs when the caller enumerates
            ' the result, so it reflects the sets at that moment.
            added = _changedAttachments.Union(_newAttachments).Where(Function(x) _
                x.LinkType = linkType AndAlso x.LinkUID = linkUID AndAlso x.Visibility <= visibilityLevel AndAlso Not _deletedAttachments.Contains(x.Id))
        End Using
        ' Union also removes duplicates according to Document equality.
        Return unchanged.Union(added)
    End Function

    Public Function GetAttachments(ids As IEnumerable(Of Guid)) As IEnumerable(Of Models.Documents.Document) Implements IAttachmentsRepository.GetAttachments
        Dim unchanged As IEnumerable(Of Models.Documents.Document) = Nothing
        Dim added As IEnumerable(Of Models.Documents.Document) = Nothing
        Using entities = _contextFactory()
            entities.SetAsReadOnly()
            Dim excludedIds = _changedAttachments.Select(Function(y) y.Id).Union(_deletedAttachments)
            ' The same merge as the link-based overload, filtered by the given ids. The ids
            ' sequence is enumerated by the database query and again by the in-memory filter.
            unchanged = GetAttachments(entities).Where(Function(x) Not excludedIds.Contains(
                x.Id) AndAlso ids.Contains(x.Id)).ToList()
            added = _changedAttachments.Union(_newAttachments).Where(Function(x) _
                ids.Contains(x.Id) AndAlso Not _deletedAttachments.Contains(x.Id))
        End Using
        Return unchanged.Union(added)
    End Function

    ''' <summary>
    ''' The stored attachments as documents, the reverse of SaveNewAttachments; the query runs when
    ''' the caller enumerates it.
    ''' </summary>
    Private Shared Function GetAttachments(context As Entities) As IQueryable(Of Models.Documents.Document)
        ' The integer columns for link type, document type and visibility are cast to their enums,
        ' so callers filter on the enums.
        Return context.AnhängeSet.Select(Function(x) New Models.Documents.Document With {
                                             .Id = x.AnhangUID, .BasefolderUID = x.BasisordnerUID, .Comment = x.Bemerkung,
                                             .Filename = x.Datei, .DocumentType = CType(x.DokumentTyp, Dokumenttypen),
                                             .CreatorUID = x.ErstellerUID, .CreatedAt = x.ErstelltAm, .GroupUID = x.GruppeUID,
                                             .ValidTo = x.GültigBis, .ValidFrom = x.GültigVon, .CategoryUID = x.KategorieUID,
                                             .LinkType = CType(x.LinkTyp, AnhangLinkTypen), .LinkUID = x.LinkUID, .Note = x.Notiz,
                                             .ObjectUID = x.ObjektUID, .Password = x.Passwort,
                                             .Visibility = CType(x.SichtbarkeitsLevel, Sichtbarkeitslevel), .Name = x.Titel,
                                             .Subfolder = x.Unterordner})
    End Function

    Public Sub ClearChanges() Implements IAttachmentsRepository.ClearChanges
        _changedAttachments.Clear()
        _deletedAttachments.Clear()
        _newAttachments.Clear()
    End Sub

    Public Sub SaveChanges() Implements IAttachmentsRepository.SaveChanges
        Using entities = _contextFactory()
            ' Opening the connection here keeps one connection for the lookups in
            ' SaveChanges(context) and for the final save, instead of one per query.
            entities.Database.Connection.Open()
            SaveChanges(entities)
            entities.SaveChanges()
            ' ClearChanges runs only after the save succeeds. If the save throws, the pending sets
            ' remain and the save can be repeated.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' This overload only stages changes in a shared context. It does not save that context or
    ''' clear the pending sets; the caller does both.
    ''' </summary>
    Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
        SaveChanges(context.EntitiesContext)
    End Sub

    ''' <summary>
    ''' Only the non-empty sets are staged, each with at most one query. Nothing is written until
    ''' the context itself is saved.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedAttachments.Count > 0 Then SaveChangedAttachments(context)
        If _deletedAttachments.Count > 0 Then SaveDeletedAttachments(context)
        If _newAttachments.Count > 0 Then SaveNewAttachments(context)
    End Sub

    Private Sub SaveChangedAttachments(context As Entities)
        Dim changedIds = _changedAttachments.Select(Function(x) x.Id)
        ' All target rows are loaded in one query and indexed by their UID for the loop below.
        Dim changedEntries = (From entry In context.AnhängeSet
            Where changedIds.Contains(entry.AnhangUID)).ToDictionary(Function(x) x.AnhangUID, Function(x) x)
        Dim storedEntry As Anhänge = Nothing
        For Each attachment In _changedAttachments
            ' A changed document without a stored row is skipped. If it is also pending as new,
            ' SaveNewAttachments inserts it instead.
            If changedEntries.TryGetValue(attachment.Id, storedEntry) Then
                ' Every column except the key is overwritten, mirroring the read projection in
                ' reverse.
                storedEntry.BasisordnerUID = attachment.BasefolderUID
                storedEntry.Bemerkung = attachment.Comment
                storedEntry.Datei = attachment.Filename
                storedEntry.DokumentTyp = attachment.DocumentType
                storedEntry.ErstellerUID = attachment.CreatorUID
                storedEntry.ErstelltAm = attachment.CreatedAt
                storedEntry.GruppeUID = attachment.GroupUID
                storedEntry.GültigBis = attachment.ValidTo
                storedEntry.GültigVon = attachment.ValidFrom
                storedEntry.KategorieUID = attachment.CategoryUID
                storedEntry.LinkTyp = attachment.LinkType
                storedEntry.LinkUID = attachment.LinkUID
                storedEntry.Notiz = attachment.Note
                storedEntry.ObjektUID = attachment.ObjectUID
                storedEntry.Passwort = attachment.Password
                storedEntry.SichtbarkeitsLevel = attachment.Visibility
                storedEntry.Titel = attachment.Name
                storedEntry.Unterordner = attachment.Subfolder
            End If
        Next
    End Sub

    Private Sub SaveDeletedAttachments(context As Entities)
        ' The matching rows are loaded and then removed. Ids with no stored row are ignored.
        context.AnhängeSet.RemoveRange((From entry In context.AnhängeSet
            Where _deletedAttachments.Contains(entry.AnhangUID)).ToList())
    End Sub

    Private Sub SaveNewAttachments(context As Entities)
        ' The projection is lazy; AddRange enumerates it once and creates one new row per pending
        ' document, keyed by its Id.
        Dim newEntries = _newAttachments.Select(Function(x) New Anhänge With {
                                                    .AnhangUID = x.Id,
                                                    .BasisordnerUID = x.BasefolderUID,
                                                    .Bemerkung = x.Comment,
                                                    .Datei = x.Filename,
                                                    .DokumentTyp = x.DocumentType,
                                                    .ErstellerUID = x.CreatorUID,
                                                    .ErstelltAm = x.CreatedAt,
                                                    .GruppeUID = x.GroupUID,
                                                    .GültigBis = x.ValidTo,
                                                    .GültigVon = x.ValidFrom,
                                                    .KategorieUID = x.CategoryUID,
                                                    .LinkTyp = x.LinkType,
                                                    .LinkUID = x.LinkUID,
                                                    .Notiz = x.Note,
                                                    .ObjektUID = x.ObjectUID,
                                                    .Passwort = x.Password,
                                                    .SichtbarkeitsLevel = x.Visibility,
                                                    .Titel = x.Name,
                                                    .Unterordner = x.Subfolder
                                                    })
        context.AnhängeSet.AddRange(newEntries)
    End Sub
End Class

End Namespace
