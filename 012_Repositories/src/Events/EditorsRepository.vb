Option Strict On
Option Explicit On

Imports Lorvator.DataModels.HumanResources
Imports Models.Events

Namespace Events
''' <summary>
''' Verwaltet die bearbeitenden Personen für Veranstaltungen. Die Änderungen an
''' den Entities werden erst wirksam, wenn die Methode <see cref="SaveChanges"/>
''' aufgerufen wird.
''' </summary>
Partial Public Class EditorsRepository : Implements IEditorsRepository

    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Pending changes are held until SaveChanges; deletions are tracked by AssignmentUID only,
    ''' because nothing else is needed to remove the row.
    ''' </summary>
    Private _changedEditors As New HashSet(Of EventEditor)()
    Private _deletedEditors As New HashSet(Of Guid)()
    Private _newEditors As New HashSet(Of EventEditor)()

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Markiert die angegebene Entity als neu.
    ''' </summary>
    ''' <param name="editor">Bearbeiter, der hinzugefügt wird.</param>
    Public Sub Add(editor As EventEditor) Implements IEditorsRepository.Add
        ' Adding the same editor twice has no effect.
        If editor Is Nothing OrElse _newEditors.Contains(editor) Then Return

        _newEditors.Add(editor)
    End Sub

    ''' <summary>
    ''' Markiert die angegebene Entity als zu löschen.
    ''' </summary>
    ''' <param name="editor">Bearbeiter, der gelöscht wird.</param>
    Public Sub Delete(editor As EventEditor) Implements IEditorsRepository.Delete
        ' Deleting an editor twice has no effect.
        If editor Is Nothing OrElse _deletedEditors.Contains(editor.AssignmentUID) Then Return

        ' An editor that was never saved only leaves the pending set, so no database delete is
        ' staged for it.
        If _newEditors.Contains(editor) Then
            _newEditors.Remove(editor)
        Else
            _deletedEditors.Add(editor.AssignmentUID)
        End If
        ' A deleted editor must not still be written as an update.
        _changedEditors.Remove(editor)
    End Sub

    ''' <summary>
    ''' Informiert das Repository, dass sich die angegebene Entity geändert hat.
    ''' </summary>
    ''' <param name="editor">Bearbeiter, der sich geändert hat.</param>
    Public Sub MarkAsChanged(editor As EventEditor) Implements IEditorsRepository.MarkAsChanged
        ' A new editor is written with its current values anyway, so it is not also tracked as
        ' changed.
        If editor Is Nothing OrElse _changedEditors.Contains(editor) OrElse
           _newEditors.Contains(editor) Then Return

        _changedEditors.Add(editor)
    End Sub

    ''' <summary>
    ''' Liefert die Bearbeitenden einer Veranstaltung unter Berücksichtigung der
    ''' noch nicht gespeicherten Änderungen.
    ''' </summary>
    ''' <param name="eventId">Event, dessen Bearbeitende abgefragt werden.</param>
    ''' <returns>
    ''' Betroffene Bearbeitende.
    ''' </returns>
    Public Function GetEventEditors(eventId As Guid) As IList(Of EventEditor) Implements IEditorsRepository.GetEventEditors
        Using context = _contextFactory.Invoke()
            ' Stored rows with these ids are dropped: deleted ones disappear and changed ones are
            ' replaced by their in-memory versions below.
            Dim updatedAndDeletedIds = _changedEditors.Select(Function(x) x.AssignmentUID). _
                                                       Union(_deletedEditors)
            Dim editors = GetEditors(context).
                Where(Function(x) Not updatedAndDeletedIds.Contains(x.AssignmentUID) AndAlso
                                  x.EventUID = eventId)
            ' The query must run here, before the context is disposed at End Using.
            Dim result = editors.ToList()
            ' The filter uses the in-memory EventUID, so an editor moved from event A to B shows
            ' up only under B.
            result.AddRange(_changedEditors.Union(_newEditors).Where(Function(x) x.EventUID = eventId))
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Liefert die Bearbeitenden einer Veranstaltung unter Berücksichtigung der
    ''' noch nicht gespeicherten Änderungen.
    ''' </summary>
    ''' <param name="context">Verwendeter Kontext.</param>
    ''' <param name="eventId">Event, dessen Bearbeitende abgefragt werden.</param>
    ''' <returns>
    ''' Betroffene Bearbeitende.
    ''' </returns>
    Public Function GetEventEditors(context As Entities, eventId As Guid) As IList(Of EventEditor)
        ' The caller owns this context, and it is not disposed here.
        Dim updatedAndDeletedIds = _changedEditors.Select(Function(x) x.AssignmentUID). _
                                                   Union(_deletedEditors)
        Dim editors = GetEditors(context).
            Where(Function(x) Not updatedAndDeletedIds.Contains(x.AssignmentUID) AndAlso
                              x.EventUID = eventId)
        Dim result = editors.ToList()
        result.AddRange(_changedEditors.Union(_newEditors).Where(Function(x) x.EventUID = eventId))
        Return result
    End Function

    ''' <summary>
    ''' Löscht alle Änderungen.
    ''' </summary>
    Public Sub ClearChanges() Implements IEditorsRepository.ClearChanges
        _changedEditors.Clear()
        _deletedEditors.Clear()
        _newEditors.Clear()
    End Sub

    ''' <summary>
    ''' Schreibt alle Änderungen in die Datenbank und bewirkt, dass die Entities
    ''' dem aktuellen Zustand entsprechen. Danach kann <see cref="ClearChanges"/>
    ''' aufgerufen werden.
    ''' </summary>
    ''' <param name="context">Verwendeter Kontext.</param>
    Public Sub SaveChanges(context As Entities)
        ' Changes are only staged on the context; the caller still has to save the context. The
        ' pending sets are kept, so ClearChanges must follow.
        If _changedEditors.Count > 0 Then
            SaveChangedEditors(context)
        End If

        If _deletedEditors.Count > 0 Then
            SaveDeletedEditors(context)
        End If

        If _newEditors.Count > 0 Then
            SaveNewEditors(context)
        End If
    End Sub

    Private Sub SaveChangedEditors(context As Entities)
        Dim ids = _changedEditors.Select(Function(x) x.AssignmentUID)
        ' Changed editors whose row no longer exists are skipped.
        Dim editorsById = context.EventbearbeiterSet.
            Where(Function(x) ids.Contains(x.ZuweisungUID)).
            ToDictionary(Function(x) x.ZuweisungUID)
        Dim entity As Eventbearbeiter = Nothing

        For Each editor In _changedEditors
            If editorsById.TryGetValue(editor.AssignmentUID, entity) Then
                entity.BeschäftigungUID = editor.EmploymentUID
                entity.EventUID = editor.EventUID
                ' The enum is stored as its integer value.
                entity.Funktion = CInt(editor.Function)
                entity.Notiz = editor.Note
            End If
        Next
    End Sub

    Private Sub SaveDeletedEditors(context As Entities)
        ' Ids with no stored row are ignored.
        context.EventbearbeiterSet.RemoveRange(context.EventbearbeiterSet.
                                               Where(Function(x) _deletedEditors.Contains(x.ZuweisungUID)).
                                               ToList())
    End Sub

    Private Sub SaveNewEditors(context As Entities)
        Dim newEntities = _newEditors.Select(Function(editor) New Eventbearbeiter() With {
                                              .BeschäftigungUID = editor.EmploymentUID,
                                              .EventUID = editor.EventUID,
                                              .Funktion = CInt(editor.Function),
                                              .Notiz = editor.Note,
                                              .ZuweisungUID = editor.AssignmentUID
                                          })
        context.EventbearbeiterSet.AddRange(newEntities)
    End Sub

    ''' <summary>
    ''' The stored editor assignments as EventEditor items; the query runs when the caller
    ''' enumerates it.
    ''' </summary>
    Private Function GetEditors(context As Entities) As IQueryable(Of EventEditor)
        Return context.EventbearbeiterSet.Select(Function(x) New EventEditor With {
            .EmploymentUID = x.BeschäftigungUID,
            .EventUID = x.EventUID,
            .Function = CType(x.Funktion, HumanResourcesEnums.Events.Bearbeiterfunktionen),
            .Note = x.Notiz,
            .AssignmentUID = x.ZuweisungUID})
    End Function
End Class
End Namespace
