' Keeps pending additions, edits and deletions of absences in memory and writes them to the
' database as one batch. Reads join stored absence rows with their reason rows to build Absence
' objects, then lay the pending edits, new items and deletions over that result so callers see
' unsaved state. SaveChanges opens a context, stages edits, deletions and inserts, commits, and
' only then clears the pending sets. The overload that takes a context stages the same work into a
' caller's context and leaves committing and clearing to that caller.
Imports System.Collections.Generic
Imports System.Data.Entity
Imports System.Linq
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models
Imports Models.Repositories
Imports Models.EmployeePortal

Namespace EmployeePortal
Public Class AbsencesRepository
    Implements IGenericRepository(Of Absence)
    ''' <summary>
    ''' Each read or save asks the factory for a new context and disposes it afterwards.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Edits are held as objects so they can be written back later, while deletions are held only
    ''' by id.
    ''' </summary>
    Private _changedAbsences As New HashSet(Of Absence)
    Private _deletedAbsences As New HashSet(Of Guid)
    Private _newAbsences As New HashSet(Of Absence)

    Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    Public Sub Add(item As Absence) Implements IGenericRepository(Of Absence).Add
        ' Nothing here checks whether the id already exists in the database.
        If item IsNot Nothing AndAlso Not _newAbsences.Contains(item) Then
            _newAbsences.Add(item)
        End If
    End Sub

    Public Sub Delete(item As Absence) Implements IGenericRepository(Of Absence).Delete
        If item Is Nothing OrElse _deletedAbsences.Contains(item.AbsenceUID) Then Exit Sub

        ' An item that was added but never saved is simply dropped from the pending additions, so
        ' no delete is ever sent for it.
        If _newAbsences.Contains(item) Then
            _newAbsences.Remove(item)
        Else
            _deletedAbsences.Add(item.AbsenceUID)
        End If

        ' Removes any pending edit, so an update is never written for a row that is being deleted.
        _changedAbsences.Remove(item)
    End Sub

    Public Sub MarkAsChanged(item As Absence) Implements IGenericRepository(Of Absence).MarkAsChanged
        If item IsNot Nothing AndAlso Not _changedAbsences.Contains(item) Then
            _changedAbsences.Add(item)
        End If
    End Sub

    Public Function GetItem(id As Guid) As Absence Implements IGenericRepository(Of Absence).GetItem
        ' Lookup order is pending edits, then pending additions, then the database; a deleted id
        ' returns Nothing without querying.
        Dim item = _changedAbsences.FirstOrDefault(Function(x) x.AbsenceUID = id)

        If item Is Nothing Then item = _newAbsences.FirstOrDefault(Function(x) x.AbsenceUID = id)

        If item Is Nothing AndAlso Not _deletedAbsences.Contains(id) Then
            Using context = _contextFactory.Invoke
                item = GetAbsences(context).FirstOrDefault(Function(x) x.AbsenceUID = id)
            End Using
        End If

        Return item
    End Function

    Public Function GetItems(query As IQuery(Of Absence)) As IEnumerable(Of Absence) Implements IGenericRepository(Of Absence).GetItems
        If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

        Using context = _contextFactory.Invoke
            ' Stored rows with these ids are removed from the database result: edited ones are
            ' replaced by their in-memory versions and deleted ones disappear.
            Dim changed = _changedAbsences.Select(Function(x) x.AbsenceUID).Union(_deletedAbsences)
            ' The query's expression is translated and filtered in the database here.
            Dim result = GetAbsences(context).Select(Function(x) x).Where(query.AsExpression).ToList
            result.RemoveAll(Function(x) changed.Contains(x.AbsenceUID))
            ' The same expression is applied again in memory to pending items. For example, if an
            ' edit moves a matching row's Day outside the queried range, that row is removed at
            ' the previous step and not added back here.
            Dim unsaved = (_changedAbsences.Union(_newAbsences)).Where(Function(x) Not _deletedAbsences.Contains(x.AbsenceUID)).AsQueryable().Where(query.AsExpression)

            result.AddRange(unsaved)
            Return result
        End Using
    End Function

    Private Function GetAbsences(context As Entities) As IQueryable(Of Absence)
        Dim absences = context.ADR_FehlzeitenSet
        Dim reasons = context.FST_FehlgründeSet

        ' This is an inner join, so an absence whose reason id has no reason row is never
        ' returned. Day is taken from StartDatum only.
        Return absences.Join(reasons, Function(absence) absence.FehlgrundUID,
                         Function(reason) reason.FehlgrundUID,
                         Function(absence, reason) New Absence() With {.AbsenceUID = absence.FehlzeitUID,
                         .Day = absence.StartDatum,
                         .EmploymentUID = absence.BeschäftigungUID,
                         .GroupUID = absence.FehlzeitGruppeUID,
                         .ReasonColor = reason.Farbe,
                         .ReasonName = reason.Bezeichnung,
                         .ReasonUID = reason.FehlgrundUID,
                         .RequestDay = absence.Angefragt,
                         .RequestNote = absence.AngefragtNotiz,
                         .RequestProgram = absence.AngefragtProgramm,
                         .ReasonType = reason.Typ,
                         .State = absence.Status,
                         .StateNote = absence.Statusnotiz})
    End Function

    Public Sub ClearChanges() Implements IGenericRepository(Of Absence).ClearChanges
        _changedAbsences.Clear()
        _deletedAbsences.Clear()
        _newAbsences.Clear()
    End Sub

    Public Sub SaveChanges() Implements IGenericRepository(Of Absence).SaveChanges
        Using context = _contextFactory.Invoke
            ' Opening the connection explicitly keeps it open until the context is disposed, so
            ' the loading queries and the commit share one connection.
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ' Runs only if the commit succeeded; if it throws, the pending sets are kept.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Stages changes without committing; the caller must call SaveChanges on the context and then
    ''' ClearChanges, otherwise a later save would insert the new items again.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedAbsences.Count > 0 Then SaveChangedAbsences(context)
        If _deletedAbsences.Count > 0 Then SaveDeletedAbsences(context)
        If _newAbsences.Count > 0 Then SaveNewAbsences(context)
    End Sub

    Private Sub SaveChangedAbsences(context As Entities)
        Dim changedAbsenceIds = _changedAbsences.Select(Function(x) x.AbsenceUID)
        ' Loads every edited row in one query, keyed by id; edited items with no stored row are
        ' skipped below.
        Dim persistedAbsences = context.ADR_FehlzeitenSet.Where(Function(x) changedAbsenceIds.Contains(x.FehlzeitUID)).ToDictionary(Function(x) x.FehlzeitUID, Function(x) x)
        Dim persistedAbsence As ADR_Fehlzeiten = Nothing

        For Each absence In _changedAbsences
            If persistedAbsences.TryGetValue(absence.AbsenceUID, persistedAbsence) Then
                persistedAbsence.Angefragt = absence.RequestDay
                persistedAbsence.AngefragtNotiz = absence.RequestNote
                persistedAbsence.AngefragtProgramm = absence.RequestProgram
                persistedAbsence.BeschäftigungUID = absence.EmploymentUID
                ' Start and end date are both set to Day, so each stored absence covers a single
                ' day.
                persistedAbsence.EndeDatum = absence.Day
                persistedAbsence.FehlgrundUID = absence.ReasonUID
                persistedAbsence.FehlzeitGruppeUID = absence.GroupUID
                persistedAbsence.FehlzeitUID = absence.AbsenceUID
                persistedAbsence.StartDatum = absence.Day
                persistedAbsence.Status = absence.State
                persistedAbsence.Statusnotiz = absence.StateNote
            End If
        Next
    End Sub

    Private Sub SaveDeletedAbsences(context As Entities)
        ' Rows are loaded first because RemoveRange works on entities that the context is
        ' tracking.
        Dim persistedAbsences = context.ADR_FehlzeitenSet.Where(Function(x) _deletedAbsences.Contains(x.FehlzeitUID)).ToList
        context.ADR_FehlzeitenSet.RemoveRange(persistedAbsences)
    End Sub

    Private Sub SaveNewAbsences(context As Entities)
        ' This projection is lazy and is enumerated once when AddRange runs.
        Dim newAbsences = _newAbsences.Select(Function(x) New ADR_Fehlzeiten() With {.Angefragt = x.RequestDay,
                                                                                             .AngefragtNotiz = x.RequestNote,
                                                                                             .AngefragtProgramm = x.RequestProgram,
                                                                                             .BeschäftigungUID = x.EmploymentUID,
                                                                                             .EndeDatum = x.Day,
                                                                                             .FehlgrundUID = x.ReasonUID,
                                                                                             .FehlzeitGruppeUID = x.GroupUID,
                                                                                             .FehlzeitUID = x.AbsenceUID,
                                                                                             .StartDatum = x.Day,
                                                                                             .Status = x.State,
                                                                                             .Statusnotiz = x.StateNote})
        context.ADR_FehlzeitenSet.AddRange(newAbsences)
    End Sub
End Class
End Namespace
