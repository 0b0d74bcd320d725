' Keeps an in-memory change set of notes on top of the Entity Framework store. Add, MarkAsChanged
' and Delete record pending inserts, updates and deletions in three lists. The query methods read
' stored rows through a projection and drop rows whose ids are pending update or deletion. They
' then merge in matching local notes, so callers see their unsaved edits. Nothing reaches the
' database until SaveChanges applies updates, deletions and inserts in that order, and the lists
' are cleared only after the context has saved.
Imports Lorvator.DataModels.HumanResources
Imports Models.Notes
Imports HumanResourcesEnums

Namespace Common
    <RepositoryComponent>
    Partial Public Class NotesRepository
        Implements INotesRepository, IDataComponent

        ''' <summary>
        ''' Each read and each save creates its own context from this factory and disposes it when
        ''' done, so no context outlives a single call.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Notes loaded from the store and edited since, keyed by reference. Their stored rows are
        ''' hidden from queries so that the local copy replaces them.
        ''' </summary>
        Private _changedNotes As New List(Of Note)
        ''' <summary>
        ''' Only ids are kept, because a deletion needs nothing but the key both to hide the stored
        ''' row and to remove it on save.
        ''' </summary>
        Private _deletedNotes As New List(Of Guid)
        ''' <summary>
        ''' Notes that exist only locally until SaveChanges inserts them.
        ''' </summary>
        Private _newNotes As New List(Of Note)

        ''' <summary>
        ''' A null factory is rejected here so that later calls can invoke it without checking.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory

        End Sub

        Public Sub Add(note As Note) Implements INotesRepository.Add
            ' The Contains check stops the same note object from being queued twice, which would
            ' otherwise produce two inserts with the same NoteUID.
            If note Is Nothing OrElse _newNotes.Contains(note) Then Exit Sub
            _newNotes.Add(note)
        End Sub

        Public Sub Delete(note As Note) Implements INotesRepository.Delete
            If note Is Nothing Then Exit Sub

            ' A note that was never saved is simply dropped from the insert queue and never
            ' touches the database. A stored note instead has its id queued for removal.
            If _newNotes.Contains(note) Then
                _newNotes.Remove(note)
            Else
                _deletedNotes.Add(note.NoteUID)
            End If
            ' Removing the note from the changed list prevents SaveChangedNotes from updating a
            ' row that is about to be deleted.
            _changedNotes.Remove(note)
        End Sub

        Public Sub MarkAsChanged(note As Note) Implements INotesRepository.MarkAsChanged
            ' New notes are not tracked as changed, because SaveNewNotes copies their current
            ' field values at insert time anyway.
            If note Is Nothing OrElse _changedNotes.Contains(note) OrElse _newNotes.Contains(note) Then Exit Sub
            _changedNotes.Add(note)
        End Sub

        Public Function GetNote(id As Guid) As Note Implements INotesRepository.GetNote
            ' Pending local notes take precedence over the stored copy; the database is queried
            ' only when no local note has this id and it is not pending deletion.
            Dim result As Note = (From x In _newNotes.Union(_changedNotes) Where x.NoteUID = id).FirstOrDefault
            If result Is Nothing AndAlso Not _deletedNotes.Contains(id) Then
                Using context As Entities = _contextFactory.Invoke
                    ' The id filter is composed onto the projected query, so only the matching row
                    ' is read.
                    result = GetNotes(context).FirstOrDefault(Function(x) x.NoteUID = id)
                End Using
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns every NotizStatus value except NichtErledigt. The query methods use this set
        ''' when the caller passes no states.
        ''' </summary>
        Private Function GetDefaultStates() As IEnumerable(Of NotizStatus)
            Dim result As New List(Of NotizStatus)
            Dim s As NotizStatus
            ' Enum.GetValues returns untyped items, so each one is assigned to a NotizStatus
            ' variable before it is compared.
            For Each item In [Enum].GetValues(GetType(NotizStatus))
                s = item
                If s <> NotizStatus.NichtErledigt Then result.Add(s)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Returns notes linked to one item and visible to the given employment. Private notes
        ''' appear only to their creator. A null day means any day; otherwise NoteDay must equal the
        ''' given day, and notes without a NoteDay are then excluded.
        ''' </summary>
        Public Function GetNotes(employmentUID As Guid, linkType As NotizenLinkTypen, linkId As Guid, day As Date?, Optional states As IEnumerable(Of NotizStatus) = Nothing) As IEnumerable(Of Note) Implements INotesRepository.GetNotes
            Dim result As IEnumerable(Of Note)
            Using context As Entities = _contextFactory.Invoke
                context.SetAsReadOnly()
                ' For example, with no states argument a note whose State is NichtErledigt is
                ' filtered out, while every other state passes.
                If states Is Nothing Then states = GetDefaultStates()

                ' Stored rows that are pending update or deletion are excluded from the database
                ' part, so an edited note shows only in its local version and a deleted one not at
                ' all.
                Dim changedIDs = (From x In _changedNotes Select x.NoteUID).Union(_deletedNotes)
                Dim all = GetNotes(context).Where(Function(x) x.LinkType = linkType AndAlso x.LinkUID = linkId AndAlso
                                                      Not changedIDs.Contains(x.NoteUID) AndAlso
                                                      states.Contains(x.State) AndAlso
                                                      (Not x.IsPrivate OrElse x.CreatorUID = employmentUID) AndAlso
                                                      (day Is Nothing OrElse (day IsNot Nothing AndAlso x.NoteDay IsNot Nothing AndAlso x.NoteDay.Value = day.Value))).ToList

                ' This query is materialized with ToList, so it reads the pending lists at call
                ' time and later edits to them do not affect the result.
                Dim changed = (From x In _changedNotes.Union(_newNotes) Where x.LinkType = linkType AndAlso x.LinkUID = linkId AndAlso
                                         Not _deletedNotes.Contains(x.NoteUID) AndAlso
                                         states.Contains(x.State) AndAlso
                                         (Not x.IsPrivate OrElse x.CreatorUID = employmentUID) AndAlso
                                         (day Is Nothing OrElse (day IsNot Nothing AndAlso x.NoteDay IsNot Nothing AndAlso x.NoteDay.Value = day.Value))).ToList
                ' Both parts are materialized with ToList, so the result needs neither the disposed
                ' context nor the pending lists when it is enumerated later.
                result = all.Union(changed)
            End Using
            ' Union removes duplicates using the Note type's equality, and the stored part is
            ' listed before the local part.
            Return result
        End Function

        ''' <summary>
        ''' Unlike the overload with an employment id, this one applies no state or day filter and
        ''' leaves out private notes entirely, even for their creator.
        ''' </summary>
        Public Function GetNotes(linkTyp As NotizenLinkTypen, linkId As Guid) As IEnumerable(Of Note) Implements INotesRepository.GetNotes
            Dim result As IEnumerable(Of Note)
            Using context As Entities = _contextFactory.Invoke
                context.SetAsReadOnly()

                Dim changedIDs = (From x In _changedNotes Select x.NoteUID).Union(_deletedNotes)
                Dim all = GetNotes(context).Where(Function(x) x.LinkType = linkTyp AndAlso x.LinkUID = linkId AndAlso
                                                      Not changedIDs.Contains(x.NoteUID) AndAlso
                                                      Not x.IsPrivate).ToList
                Dim changed = (From x In _changedNotes.Union(_newNotes) Where x.LinkType = linkTyp AndAlso x.LinkUID = linkId AndAlso
                                         Not _deletedNotes.Contains(x.NoteUID) AndAlso
                                         Not x.IsPrivate).ToList
                result = all.Union(changed)
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Discards all pending work without touching the database.
        ''' </summary>
        Public Sub ClearChanges() Implements Models.IRepository.ClearChanges, INotesRepository.ClearChanges
            _changedNotes.Clear()
            _deletedNotes.Clear()
            _newNotes.Clear()
        End Sub

        Public Sub SaveChanges() Implements Models.IRepository.SaveChanges, INotesRepository.SaveChanges
            Using context As Entities = _contextFactory.Invoke
                ' The connection is opened before any pending changes are applied, so the load and
                ' the save in SaveChangedNotes and context.SaveChanges run over the same open
                ' connection.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' The lists are cleared only after context.SaveChanges returns. If that call
                ' throws, the pending changes stay queued and can be saved again.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Writes the pending changes into a context shared with other components. It neither
        ''' commits that context nor clears the lists, so the caller must do both.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        Public Sub SaveChanges(context As Entities)
            ' Updates, deletions and inserts are applied to the context in that order; the
            ' database writes happen later, when the context is saved.
            If _changedNotes.Count > 0 Then SaveChangedNotes(context)
            If _deletedNotes.Count > 0 Then SaveDeletedNotes(context)
            If _newNotes.Count > 0 Then SaveNewNotes(context)
        End Sub

        Private Sub SaveChangedNotes(context As Entities)
            Dim ids = From x In _changedNotes Select x.NoteUID
            ' Loads the tracked rows for all changed notes in one query. The dictionary lets each
            ' local note find its row by id.
            Dim changed = (From x In context.NotizenSet Where ids.Contains(x.NotizUID)).ToDictionary(Function(x) x.NotizUID, Function(x) x)
            Dim t As Notizen = Nothing
            For Each Item In _changedNotes
                ' A changed note with no stored row, for example one that was deleted elsewhere,
                ' is skipped rather than inserted.
                If changed.TryGetValue(Item.NoteUID, t) Then
                    t.Betrag = Item.Amount
                    t.Datum = Item.NoteDay
                    t.ErstellerUID = Item.CreatorUID
                    t.ErstelltDatum = Item.CreationDay
                    t.LinkTyp = Item.LinkType
                    t.LinkUID = Item.LinkUID
                    t.Notiz = Item.Text
                    t.NotizRTF = Item.RtfText
                    t.NotizUID = Item.NoteUID
                    t.Privat = Item.IsPrivate
                    t.Sichtbarkeitslevel = Item.VisibilityLevel
                    t.Titel = Item.Title
                    t.Wert = Item.Value
                    t.BearbeitbarDurch = Item.EditFrom
                    t.ParentUID = Item.ParentNoteUID
                    t.RootUID = Item.RootNoteUID
                    t.SortId = Item.SortID
                    t.Status = Item.State
                    t.MyDayDatum = Item.MyDayDate
                    t.AnzeigenIn = Item.ShowIn
                End If
            Next
        End Sub

        Private Sub SaveDeletedNotes(context As Entities)
            ' Ids with no stored row match nothing in this query and are ignored.
            context.NotizenSet.RemoveRange(From x In context.NotizenSet Where _deletedNotes.Contains(x.NotizUID))
        End Sub

        Private Sub SaveNewNotes(context As Entities)
            ' The projection is deferred and runs when AddRange enumerates it, so it reads
            ' _newNotes as they are at save time.
            Dim notes = From x In _newNotes
                        Select New Notizen With
                        {
                            .Betrag = x.Amount,
                            .Datum = x.NoteDay,
                            .ErstellerUID = x.CreatorUID,
                            .ErstelltDatum = x.CreationDay,
                            .LinkTyp = x.LinkType,
                            .LinkUID = x.LinkUID,
                            .Notiz = x.Text,
                            .NotizRTF = x.RtfText,
                            .NotizUID = x.NoteUID,
                            .Privat = x.IsPrivate,
                            .Sichtbarkeitslevel = x.VisibilityLevel,
                            .Titel = x.Title,
                            .Wert = x.Value,
                            .BearbeitbarDurch = x.EditFrom,
                            .ParentUID = x.ParentNoteUID,
                            .RootUID = x.RootNoteUID,
                            .Status = x.State,
                            .SortId = x.SortID,
                            .MyDayDatum = x.MyDayDate,
                            .AnzeigenIn = x.ShowIn
                        }
            context.NotizenSet.AddRange(notes)
        End Sub

        ''' <summary>
        ''' The stored rows as Note items; the query runs when the caller enumerates it.
        ''' </summary>
        Private Function GetNotes(context As Entities) As IQueryable(Of Note)
            ' The projection stays an IQueryable, so the filters that callers add are composed
            ' into the database query before it runs.
            Return context.NotizenSet.Select(Function(x) New Note With {
                .Amount = x.Betrag,
                .NoteDay = x.Datum,
                .CreatorUID = x.ErstellerUID,
                .CreationDay = x.ErstelltDatum,
                .LinkType = x.LinkTyp,
                .LinkUID = x.LinkUID,
                .Text = x.Notiz,
                .RtfText = x.NotizRTF,
                .NoteUID = x.NotizUID,
                .IsPrivate = x.Privat,
                .VisibilityLevel = x.Sichtbarkeitslevel,
                .Title = x.Titel,
                .Value = x.Wert,
                .EditFrom = x.BearbeitbarDurch,
                .ParentNoteUID = x.ParentUID,
                .RootNoteUID = x.RootUID,
                .State = x.Status,
                .SortID = x.SortId,
                .MyDayDate = x.MyDayDatum,
                .ShowIn = x.AnzeigenIn})
        End Function

        ''' <summary>
        ''' Returns the notes of one creator shown in MyDay in the given states. Notes without a
        ''' MyDayDate always qualify. Notes with one qualify only when it lies in the inclusive
        ''' range, so a note dated exactly MyDayEndDate is included.
        ''' </summary>
        Public Function GetNotes(employmentUID As Guid, MyDayStartDate As Date, MyDayEndDate As Date, Optional states As IEnumerable(Of NotizStatus) = Nothing) As IEnumerable(Of Note) Implements INotesRepository.GetNotes
            Dim result As IEnumerable(Of Note)
            Using context As Entities = _contextFactory.Invoke
                context.SetAsReadOnly()
                If states Is Nothing Then states = GetDefaultStates()

                Dim changedIDs = (From x In _changedNotes Select x.NoteUID).Union(_deletedNotes)
                Dim all = GetNotes(context).Where(Function(x) x.CreatorUID = employmentUID AndAlso
                                                      Not changedIDs.Contains(x.NoteUID) AndAlso
                                                      states.Contains(x.State) AndAlso
                                                      ((Not x.MyDayDate.HasValue AndAlso x.ShowIn = NotizAnzeigenIn.MyDay) OrElse
                                                       (x.MyDayDate.HasValue AndAlso x.MyDayDate.Value >= MyDayStartDate AndAlso x.MyDayDate.Value <= MyDayEndDate AndAlso x.ShowIn = NotizAnzeigenIn.MyDay))).ToList

                ' This local part filters on creator, state and MyDay placement only; unlike the
                ' database part, it does not check the pending deletion ids.
                Dim changed = (From x In _changedNotes.Union(_newNotes) Where x.CreatorUID = employmentUID AndAlso states.Contains(x.State) AndAlso
                                                        ((Not x.MyDayDate.HasValue AndAlso x.ShowIn = NotizAnzeigenIn.MyDay) OrElse
                                                         (x.MyDayDate.HasValue AndAlso x.MyDayDate.Value >= MyDayStartDate AndAlso x.MyDayDate.Value <= MyDayEndDate AndAlso x.ShowIn = NotizAnzeigenIn.MyDay))).ToList

                ' Stored and local matches are merged. Both are already materialized, so the
                ' result does not depend on the disposed context.
                result = (all.Union(changed))
            End Using
            Return result
        End Function
    End Class
End Namespace
