' Keeps pending pin additions, deletions and edits in memory and writes them to the database in
' one context when saving, and reads pins by mapping stored rows to Pin models and then applying a
' caller's query. Add, Delete and MarkAsChanged only fill three sets; nothing reaches the database
' until SaveData or the public SaveChanges(context) runs. SaveChanges(context) replays edits, then
' deletions, then additions onto a context without committing, so the caller decides when
' context.SaveChanges runs. ClearChanges empties all three sets and must follow a successful
' commit.
Imports Models.Pins
Imports Models.Repositories
Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources.Entities
Imports Lorvator.DataModels.HumanResources

Namespace Pins
Partial Public Class PinsRepository
    Inherits LateSavingBase
    Implements IPinRepository

    ''' <summary>
    ''' Each call yields a new context, so every save or read gets its own context, which is
    ''' disposed afterwards.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    Private _newPins As New HashSet(Of Pin)
    ''' <summary>
    ''' Deletions are kept by PinUID only, so SaveRemovePins can match rows without the Pin object.
    ''' </summary>
    Private _deletedPins As New HashSet(Of Guid)
    Private _changedPins As New HashSet(Of Pin)


    Public Sub New(ContextFactory As Func(Of Entities))
        If ContextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(ContextFactory))
        End If

        _contextFactory = ContextFactory
    End Sub

    Public Sub Add(pin As Pin) Implements IPinRepository.Add
        If pin Is Nothing OrElse _newPins.Contains(pin) Then Return
        _newPins.Add(pin)
    End Sub

    ''' <summary>
    ''' A pin still in _newPins was never written, so deleting it only drops it from the queue. Any
    ''' other pin is queued for removal by id. In both cases a pending edit is dropped so a deleted
    ''' pin is not updated.
    ''' </summary>
    Public Sub Delete(pin As Pin) Implements IPinRepository.Delete
        If Not pin Is Nothing Then
            If _newPins.Contains(pin) Then
                _newPins.Remove(pin)
            Else
                _deletedPins.Add(pin.PinUID)
            End If
            _changedPins.Remove(pin)
        End If
    End Sub

    Public Sub MarkAsChanged(pin As Pin) Implements IPinRepository.MarkAsChanged
        If Not pin Is Nothing AndAlso Not _changedPins.Contains(pin) Then _changedPins.Add(pin)
    End Sub

    ''' <summary>
    ''' Hands off to the base class with False; the actual write is done by the SaveData override.
    ''' </summary>
    Public Sub SaveChanges() Implements IPinRepository.SaveChanges
        HandleSaveChanges(False)
    End Sub

    ''' <summary>
    ''' Opening the connection keeps one connection for the whole save. Pending sets are cleared
    ''' only after context.SaveChanges returns, so a failed commit leaves them queued for retry.
    ''' </summary>
    Public Overrides Sub SaveData()
        Using context = _contextFactory.Invoke
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ClearChanges()
        End Using
    End Sub

    Public Sub ClearChanges() Implements IPinRepository.ClearChanges
        _newPins.Clear()
        _deletedPins.Clear()
        _changedPins.Clear()
    End Sub

    Public Sub SaveChanges(context As Entities)
        If _changedPins.Count > 0 Then SaveChangedPins(context)
        If _deletedPins.Count > 0 Then SaveRemovePins(context)
        If _newPins.Count > 0 Then SaveNewPins(context)
    End Sub

    Private Sub SaveRemovePins(context As Entities)
        ' The Where query is built from the id set and run against the database, removing only
        ' rows that exist.
        context.PinsSet.RemoveRange(context.PinsSet.Where(Function(s) _deletedPins.Contains(s.PinUID)))
    End Sub

    Private Sub SaveNewPins(context As Entities)
        ' Builds one new entity per queued pin, copying each model field to its stored column.
        Dim ListOf = _newPins.Select(Function(x) New Lorvator.DataModels.HumanResources.Pins With {.EmpfängerTyp = x.PinToTyp, .EmpfängerUID = x.PinToUID, .Ende = x.EndDate, .ErstellerUID = x.CreatorUID, .ErstelltAm = x.CreationDate, .LinkTyp = x.LinkTyp, .LinkUID = x.LinkUID, .Notiz = x.Note, .TypUID = If(x.TypUID = Guid.Empty, Nothing, x.TypUID), .PinUID = x.PinUID, .Priorität = x.Prio, .SortId = x.SortID, .Standardaktion = x.DefaultAction, .Start = x.StartDate, .StatusUID = If(x.StateUID = Guid.Empty, Nothing, x.StateUID), .Titel = x.Titel})
        context.PinsSet.AddRange(ListOf)
    End Sub

    Private Sub SaveChangedPins(context As Entities)
        Dim ids = _changedPins.Select(Function(x) x.PinUID)
        ' Loads every edited row in one query, keyed by PinUID, so each edit is a dictionary
        ' lookup rather than its own query.
        Dim Model = context.PinsSet.Where(Function(x) ids.Contains(x.PinUID)).ToDictionary(Function(s) s.PinUID, Function(s) s)
        Dim Item As Lorvator.DataModels.HumanResources.Pins = Nothing

        For Each entry As Pin In _changedPins
            ' An edited pin whose row is absent, for example one deleted elsewhere, is skipped
            ' without error.
            If Model.TryGetValue(entry.PinUID, Item) Then
                With Item
                    .EmpfängerTyp = entry.PinToTyp
                    .EmpfängerUID = entry.PinToUID
                    .Ende = entry.EndDate
                    .ErstellerUID = entry.CreatorUID
                    .ErstelltAm = entry.CreationDate
                    .LinkTyp = entry.LinkTyp
                    .LinkUID = entry.LinkUID
                    .Notiz = entry.Note
                    .TypUID = If(entry.TypUID = Guid.Empty, Nothing, entry.TypUID)
                    .PinUID = entry.PinUID
                    .Priorität = entry.Prio
                    .SortId = entry.SortID
                    .Standardaktion = entry.DefaultAction
                    .Start = entry.StartDate
                    .StatusUID = If(entry.StateUID = Guid.Empty, Nothing, entry.StateUID)
                    .Titel = entry.Titel
                End With
            End If
        Next

    End Sub

    Private Function GetPins(context As Entities) As IQueryable(Of Pin)
        ' Stays an IQueryable, so filters added by the caller are combined with this projection
        ' before it runs.
        Return context.PinsSet.Select(Function(s) New Pin With {.CreationDate = s.ErstelltAm, .CreatorUID = s.ErstellerUID, .DefaultAction = s.Standardaktion, .EndDate = s.Ende, .LinkTyp = s.LinkTyp, .LinkUID = s.LinkUID, .Note = s.Notiz, .PinUID = s.PinUID, .PinToTyp = s.EmpfängerTyp, .PinToUID = s.EmpfängerUID, .Prio = s.Priorität, .SortID = s.SortId, .StartDate = s.Start, .StateUID = s.StatusUID, .Titel = s.Titel, .TypUID = s.TypUID})
    End Function

    Public Function GetPins(query As IQuery(Of Pin)) As IEnumerable(Of Pin) Implements IPinRepository.GetPins
        Using context = _contextFactory.Invoke
            context.SetAsReadOnly()
            context.Database.Connection.Open()
            ' ToList runs the query while the context is still open; returning the deferred query
            ' would fail once the Using block disposes the context.
            Return GetPins(context).Where(query.AsExpression).ToList
        End Using
    End Function

End Class
End Namespace
