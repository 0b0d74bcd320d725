' Keeps unsaved edits to default working shift models in memory and writes them to the
' FST_Sollschichtenmodelle set through an Entity Framework context. Callers record work with Add,
' MarkAsChanged and Delete, which only fill three pending sets. Nothing reaches the database until
' SaveChanges, which applies updates, then deletes, then inserts, and empties the sets once the
' save succeeds. GetDefaultWorkingShiftModels reads the stored rows but lays the pending sets over
' them, so callers see their unsaved state. Each public save or read builds its own context from
' the factory and disposes it, while the pending sets live as long as the repository.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration.Company

''' <summary>
''' The pending sets use the default equality comparer of DefaultWorkingShiftModel. Whether two
''' instances with the same UID count as one entry therefore depends on how that type defines
''' equality.
''' </summary>
Public Class CompanyDefaultWorkingShiftModelRepository
    Implements Models.ICompanyDefaultWorkingShiftModelRepository

#Region "Fields"

    ''' <summary>
    ''' Invoked once per parameterless SaveChanges or GetDefaultWorkingShiftModels call. The
    ''' resulting context is disposed at the end of that call, so no context outlives an operation.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Models whose existing rows need their columns rewritten. Applied by
    ''' SaveChangedCompanyDefaultWorkingShiftModels.
    ''' </summary>
    Private _changed As New HashSet(Of DefaultWorkingShiftModel)
    ''' <summary>
    ''' Only UIDs are kept for deletions, because the delete step builds key-only stubs and never
    ''' needs the model's other values.
    ''' </summary>
    Private _deleted As New HashSet(Of Guid)
    ''' <summary>
    ''' Models to be inserted as new rows. A model deleted while still in this set is simply dropped
    ''' and never reaches the database.
    ''' </summary>
    Private _added As New HashSet(Of DefaultWorkingShiftModel)

#End Region

#Region "Constructor"

    Public Sub New(contextFactory As Func(Of Entities))

        ' Fails fast on a missing factory, since every save and read depends on it and would
        ' otherwise fail later with a less clear error.
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
        _contextFactory = contextFactory
    End Sub

#End Region

#Region "Add, Delete, MarkAsChanged, ClearChanges"

    Public Sub Add(defaultWorkingShiftModel As DefaultWorkingShiftModel) Implements Models.ICompanyDefaultWorkingShiftModelRepository.Add

        ' Nothing and repeat additions are ignored. Adding does not touch _changed or _deleted, so
        ' a model that was deleted earlier and is added again also keeps its UID in _deleted.
        If defaultWorkingShiftModel IsNot Nothing AndAlso Not _added.Contains(defaultWorkingShiftModel) Then _added.Add(defaultWorkingShiftModel)
    End Sub

    Public Sub Delete(defaultWorkingShiftModel As DefaultWorkingShiftModel) Implements Models.ICompanyDefaultWorkingShiftModelRepository.Delete

        If defaultWorkingShiftModel IsNot Nothing Then

            ' A model still pending insertion has no stored row, so cancelling the insert is
            ' enough. Only models that came from the database need a DELETE.
            If _added.Contains(defaultWorkingShiftModel) Then
                _added.Remove(defaultWorkingShiftModel)
            Else
                _deleted.Add(defaultWorkingShiftModel.DefaultWorkingShiftModelUID)
            End If

            ' Dropping the model from _changed keeps the update step from loading a row that is
            ' about to be deleted. Otherwise the delete stub would be attached next to an already
            ' tracked entity with the same key, which EF rejects.
            _changed.Remove(defaultWorkingShiftModel)
        End If
    End Sub

    Public Sub MarkAsChanged(defaultWorkingShiftModel As DefaultWorkingShiftModel) Implements Models.ICompanyDefaultWorkingShiftModelRepository.MarkAsChanged

        ' Nothing and repeats are ignored. A model that is also in _added is harmless here: the
        ' update step finds no stored row for it and skips it, while the insert step writes its
        ' current values anyway.
        If defaultWorkingShiftModel IsNot Nothing AndAlso Not _changed.Contains(defaultWorkingShiftModel) Then
            _changed.Add(defaultWorkingShiftModel)
        End If
    End Sub

    ''' <summary>
    ''' Discards all pending work without touching the database. It is also the last step of a
    ''' successful parameterless save.
    ''' </summary>
    Public Sub ClearChanges() Implements Models.ICompanyDefaultWorkingShiftModelRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
        _added.Clear()
    End Sub

#End Region

#Region "SaveChanges, SaveChangedDefaultWorkingShiftModels, SaveDeletedDefaultWorkingShiftModels, SaveNewDefaultWorkingShiftModels"

    Public Sub SaveChanges() Implements Models.ICompanyDefaultWorkingShiftModelRepository.SaveChanges

        ' One context covers the whole save, so the update, delete and insert steps all go out
        ' through a single context.SaveChanges call.
        Using context = _contextFactory.Invoke

            ' Opening the connection by hand stops EF from opening and closing it around each
            ' operation. The lookup query in the update step and the final save therefore share
            ' one connection.
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ' Reached only when context.SaveChanges did not throw. After a failed save the pending
            ' sets survive, so the same work can be saved again.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Stages the pending work into a context the caller supplies, without saving or clearing, so
    ''' it can be combined with other changes in one context.SaveChanges. The caller must then save
    ''' that context and call ClearChanges, or the same work is staged again on the next save.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)

        ' Updates run first because they are the only step that queries the database. Deletes and
        ' inserts only attach or add entities. Empty sets are skipped, so no needless query is
        ' sent.
        If _changed.Count > 0 Then SaveChangedCompanyDefaultWorkingShiftModels(context)
        If _deleted.Count > 0 Then SaveDeletedCompanyDefaultWorkingShiftModels(context)
        If _added.Count > 0 Then SaveNewCompanyDefaultWorkingShiftModels(context)
    End Sub

    Private Sub SaveChangedCompanyDefaultWorkingShiftModels(context As Entities)

        ' Lazy projection over _changed. EF reads it when the query below is translated and turns
        ' Contains into an IN list of the changed UIDs.
        Dim changedDefaultWorkingShiftModelUids = _changed.Select(Function(x) x.DefaultWorkingShiftModelUID)

        ' One round trip loads every affected row. The rows are tracked by this context, so
        ' assigning their properties below is what marks them modified for the later save.
        ' ToDictionary throws if two returned rows share a UID.
        Dim changedCompanyDefaultWorkingShiftModels = context.FST_SollschichtenmodelleSet _
                                                             .Where(Function(c) changedDefaultWorkingShiftModelUids.Contains(c.SollschichtenmodellUID)) _
                                                             .ToDictionary(Function(c) c.SollschichtenmodellUID, Function(c) c)

        ' Reused ByRef target for TryGetValue. It is only read inside the branch where the lookup
        ' succeeded.
        Dim companyDefaultWorkingShiftModel As FST_Sollschichtenmodelle = Nothing

        For Each changedDefaultWorkingShiftModel In _changed

            ' A changed model with no stored row is skipped without error, for example one removed
            ' by another process or one that is still pending insertion.
            If changedCompanyDefaultWorkingShiftModels.TryGetValue(changedDefaultWorkingShiftModel.DefaultWorkingShiftModelUID, companyDefaultWorkingShiftModel) Then

                ' The UID is the lookup key and stays as it is. Every other mapped column,
                ' including Id, is overwritten from the model, whether or not its value differs.
                companyDefaultWorkingShiftModel.SollschichtenmodellId = changedDefaultWorkingShiftModel.Id
                companyDefaultWorkingShiftModel.Bezeichnung = changedDefaultWorkingShiftModel.Title
                companyDefaultWorkingShiftModel.Kürzel = changedDefaultWorkingShiftModel.ShortName
                companyDefaultWorkingShiftModel.SortId = changedDefaultWorkingShiftModel.SortId
                companyDefaultWorkingShiftModel.Farbe = changedDefaultWorkingShiftModel.Color
                companyDefaultWorkingShiftModel.Fehlvorgabe = changedDefaultWorkingShiftModel.DefaultAbsenceType
                companyDefaultWorkingShiftModel.Stundenbasis = changedDefaultWorkingShiftModel.DefaultWorkingTimeType
                companyDefaultWorkingShiftModel.Stundendurchschnitt = changedDefaultWorkingShiftModel.AverageHours
                companyDefaultWorkingShiftModel.FehlNullSetzen = changedDefaultWorkingShiftModel.ZeroAbsences
                companyDefaultWorkingShiftModel.SollNullSetzen = changedDefaultWorkingShiftModel.ZeroWorkingTimes
                companyDefaultWorkingShiftModel.Aktuell = changedDefaultWorkingShiftModel.Current

                ' The day blocks pair model properties with columns by day: Mon to MO, Tue to DI,
                ' Wed to MI, Thu to DO, Fri to FR, Sat to SA, Sun to SO. The insert and read
                ' mappings use the same pairing, so a new column must be added in all three
                ' places.
                companyDefaultWorkingShiftModel.SollStdMO = changedDefaultWorkingShiftModel.MonWorkingTimeHours
                companyDefaultWorkingShiftModel.SollTagMO = changedDefaultWorkingShiftModel.MonWorkingTimeDays
                companyDefaultWorkingShiftModel.FehlStdMO = changedDefaultWorkingShiftModel.MonAbsenceHours
                companyDefaultWorkingShiftModel.FehlTagMO = changedDefaultWorkingShiftModel.MonAbsenceDays

                companyDefaultWorkingShiftModel.SollStdDI = changedDefaultWorkingShiftModel.TueWorkingTimeHours
                companyDefaultWorkingShiftModel.SollTagDI = changedDefaultWorkingShiftModel.TueWorkingTimeDays
                companyDefaultWorkingShiftModel.FehlStdDI = changedDefaultWorkingShiftModel.TueAbsenceHours
                companyDefaultWorkingShiftModel.FehlTagDI = changedDefaultWorkingShiftModel.TueAbsenceDays

                companyDefaultWorkingShiftModel.SollStdMI = changedDefaultWorkingShiftModel.WedWorkingTimeHours
                companyDefaultWorkingShiftModel.SollTagMI = changedDefaultWorkingShiftModel.WedWorkingTimeDays
                companyDefaultWorkingShiftModel.FehlStdMI = changedDefaultWorkingShiftModel.WedAbsenceHours
                companyDefaultWorkingShiftModel.FehlTagMI = changedDefaultWorkingShiftModel.WedAbsenceDays

                companyDefaultWorkingShiftModel.SollStdDO = changedDefaultWorkingShiftModel.ThuWorkingTimeHours
                companyDefaultWorkingShiftModel.SollTagDO = changedDefaultWorkingShiftModel.ThuWorkingTimeDays
                companyDefaultWorkingShiftModel.FehlStdDO = changedDefaultWorkingShiftModel.ThuAbsenceHours
                companyDefaultWorkingShiftModel.FehlTagDO = changedDefaultWorkingShiftModel.ThuAbsenceDays

                companyDefaultWorkingShiftModel.SollStdFR = changedDefaultWorkingShiftModel.FriWorkingTimeHours
                companyDefaultWorkingShiftModel.SollTagFR = changedDefaultWorkingShiftModel.FriWorkingTimeDays
                companyDefaultWorkingShiftModel.FehlStdFR = changedDefaultWorkingShiftModel.FriAbsenceHours
                companyDefaultWorkingShiftModel.FehlTagFR = changedDefaultWorkingShiftModel.FriAbsenceDays

                companyDefaultWorkingShiftModel.SollStdSA = changedDefaultWorkingShiftModel.SatWorkingTimeHours
                companyDefaultWorkingShiftModel.SollTagSA = changedDefaultWorkingShiftModel.SatWorkingTimeDays
                companyDefaultWorkingShiftModel.FehlStdSA = changedDefaultWorkingShiftModel.SatAbsenceHours
                companyDefaultWorkingShiftModel.FehlTagSA = changedDefaultWorkingShiftModel.SatAbsenceDays

                companyDefaultWorkingShiftModel.SollStdSO = changedDefaultWorkingShiftModel.SunWorkingTimeHours
                companyDefaultWorkingShiftModel.SollTagSO = changedDefaultWorkingShiftModel.SunWorkingTimeDays
                companyDefaultWorkingShiftModel.FehlStdSO = changedDefaultWorkingShiftModel.SunAbsenceHours
                companyDefaultWorkingShiftModel.FehlTagSO = changedDefaultWorkingShiftModel.SunAbsenceDays

                ' Storno is copied like any other column. GetDefaultWorkingShiftModels does not
                ' filter on it, so rows with any Storno value are still returned.
                companyDefaultWorkingShiftModel.Storno = changedDefaultWorkingShiftModel.Storno
            End If
        Next
    End Sub

    Private Sub SaveDeletedCompanyDefaultWorkingShiftModels(context As Entities)

        ' Each stub carries only the UID. Attaching it in the Deleted state lets EF issue the
        ' DELETE without loading the row first. ToList builds the stubs once, so the loop works on
        ' fixed instances.
        Dim companyDefaultWorkingShiftModelClones = _deleted.Select(Function(c) New FST_Sollschichtenmodelle With {.SollschichtenmodellUID = c}).ToList

        For Each companyDefaultWorkingShiftModelClone In companyDefaultWorkingShiftModelClones
            ' If the row no longer exists, the DELETE affects no row, and EF reports a concurrency
            ' failure when the context saves. Through the parameterless SaveChanges that failure
            ' leaves the pending sets in place.
            context.Entry(companyDefaultWorkingShiftModelClone).State = System.Data.Entity.EntityState.Deleted
        Next
    End Sub

    Private Sub SaveNewCompanyDefaultWorkingShiftModels(context As Entities)

        ' Builds a fresh entity per pending model with the same column mapping as the update step,
        ' UID included, so the stored row keeps the identity the caller already uses. The Select
        ' is lazy and is enumerated once by AddRange.
        Dim companyDefaultWorkingShiftModels = _added.Select(Function(a) New FST_Sollschichtenmodelle With {.SollschichtenmodellUID = a.DefaultWorkingShiftModelUID,
                                                                                                            .SollschichtenmodellId = a.Id,
                                                                                                            .Bezeichnung = a.Title,
                                                                                                            .Kürzel = a.ShortName,
                                                                                                            .SortId = a.SortId,
                                                                                                            .Farbe = a.Color,
                                                                                                            .Fehlvorgabe = a.DefaultAbsenceType,
                                                                                                            .Stundenbasis = a.DefaultWorkingTimeType,
                                                                                                            .Stundendurchschnitt = a.AverageHours,
                                                                                                            .FehlNullSetzen = a.ZeroAbsences,
                                                                                                            .SollNullSetzen = a.ZeroWorkingTimes,
                                                                                                            .Aktuell = a.Current,
                                                                                                            .SollStdMO = a.MonWorkingTimeHours,
                                                                                                            .SollTagMO = a.MonWorkingTimeDays,
                                                                                                            .FehlStdMO = a.MonAbsenceHours,
                                                                                                            .FehlTagMO = a.MonAbsenceDays,
                                                                                                            .SollStdDI = a.TueWorkingTimeHours,
                                                                                                            .SollTagDI = a.TueWorkingTimeDays,
                                                                                                            .FehlStdDI = a.TueAbsenceHours,
                                                                                                            .FehlTagDI = a.TueAbsenceDays,
                                                                                                            .SollStdMI = a.WedWorkingTimeHours,
                                                                                                            .SollTagMI = a.WedWorkingTimeDays,
                                                                                                            .FehlStdMI = a.WedAbsenceHours,
                                                                                                            .FehlTagMI = a.WedAbsenceDays,
                                                                                                            .SollStdDO = a.ThuWorkingTimeHours,
                                                                                                            .SollTagDO = a.ThuWorkingTimeDays,
                                                                                                            .FehlStdDO = a.ThuAbsenceHours,
                                                                                                            .FehlTagDO = a.ThuAbsenceDays,
                                                                                                            .SollStdFR = a.FriWorkingTimeHours,
                                                                                                            .SollTagFR = a.FriWorkingTimeDays,
                                                                                                            .FehlStdFR = a.FriAbsenceHours,
                                                                                                            .FehlTagFR = a.FriAbsenceDays,
                                                                                                            .SollStdSA = a.SatWorkingTimeHours,
                                                                                                            .SollTagSA = a.SatWorkingTimeDays,
                                                                                                            .FehlStdSA = a.SatAbsenceHours,
                                                                                                            .FehlTagSA = a.SatAbsenceDays,
                                                                                                            .SollStdSO = a.SunWorkingTimeHours,
                                                                                                            .SollTagSO = a.SunWorkingTimeDays,
                                                                                                            .FehlStdSO = a.SunAbsenceHours,
                                                                                                            .FehlTagSO = a.SunAbsenceDays,
                                                                                                            .Storno = a.Storno})

        ' AddRange marks every new entity Added in one call. The INSERTs are only sent when the
        ' context is saved.
        context.FST_SollschichtenmodelleSet.AddRange(companyDefaultWorkingShiftModels)
    End Sub

#End Region

#Region "GetDefaultWorkingShiftModels"

    ''' <summary>
    ''' Worked example: stored rows A, B and C; A is marked changed, B deleted and D added. The
    ''' excluded UIDs are A, D and B, so only C is read from the database, and the result is A (its
    ''' pending version), then D, then C. B is left out even though it is still stored.
    ''' </summary>
    Public Function GetDefaultWorkingShiftModels() As IEnumerable(Of DefaultWorkingShiftModel) Implements Models.ICompanyDefaultWorkingShiftModelRepository.GetDefaultWorkingShiftModels

        ' A new context is created per call and disposed before returning.
        Using context = _contextFactory.Invoke.SetAsReadOnly

            ' Union drops repeated UIDs. ToList gives EF a fixed list to translate into a NOT IN
            ' filter, so no stored row with a pending edit, insert or delete is read.
            Dim modifiedDefaultWorkingShiftModelUids = _changed.Union(_added).Select(Function(cc) cc.DefaultWorkingShiftModelUID).Union(_deleted).ToList

            ' AverageHours is the only value given a fallback: a NULL Stundendurchschnitt becomes
            ' 0.0, while every other column is passed through as stored.
            Dim companyDefaultWorkingShiftModels = context.FST_SollschichtenmodelleSet _
                                                          .Where(Function(c) Not modifiedDefaultWorkingShiftModelUids.Contains(c.SollschichtenmodellUID)) _
                                                          .Select(Function(c) New DefaultWorkingShiftModel With {.DefaultWorkingShiftModelUID = c.SollschichtenmodellUID,
                                                                                                                 .Id = c.SollschichtenmodellId,
                                                                                                                 .Title = c.Bezeichnung,
                                                                                                                 .ShortName = c.Kürzel,
                                                                                                                 .SortId = c.SortId,
                                                                                                                 .Color = c.Farbe,
                                                                                                                 .DefaultAbsenceType = c.Fehlvorgabe,
                                                                                                                 .DefaultWorkingTimeType = c.Stundenbasis,
                                                                                                                 .AverageHours = If(c.Stundendurchschnitt, 0.0),
                                                                                                                 .ZeroAbsences = c.FehlNullSetzen,
                                                                                                                 .ZeroWorkingTimes = c.SollNullSetzen,
                                                                                                                 .Current = c.Aktuell,
                                                                                                                 .MonWorkingTimeHours = c.SollStdMO,
                                                                                                                 .MonWorkingTimeDays = c.SollTagMO,
                                                                                                                 .MonAbsenceHours = c.FehlStdMO,
                                                                                                                 .MonAbsenceDays = c.FehlTagMO,
                                                                                                                 .TueWorkingTimeHours = c.SollStdDI,
                                                                                                                 .TueWorkingTimeDays = c.SollTagDI,
                                                                                                                 .TueAbsenceHours = c.FehlStdDI,
                                                                                                                 .TueAbsenceDays = c.FehlTagDI,
                                                                                                                 .WedWorkingTimeHours = c.SollStdMI,
                                                                                                                 .WedWorkingTimeDays = c.SollTagMI,
                                                                                                                 .WedAbsenceHours = c.FehlStdMI,
                                                                                                                 .WedAbsenceDays = c.FehlTagMI,
                                                                                                                 .ThuWorkingTimeHours = c.SollStdDO,
                                                                                                                 .ThuWorkingTimeDays = c.SollTagDO,
                                                                                                                 .ThuAbsenceHours = c.FehlStdDO,
                                                                                                                 .ThuAbsenceDays = c.FehlTagDO,
                                                                                                                 .FriWorkingTimeHours = c.SollStdFR,
                                                                                                                 .FriWorkingTimeDays = c.SollTagFR,
                                                                                                                 .FriAbsenceHours = c.FehlStdFR,
                                                                                                                 .FriAbsenceDays = c.FehlTagFR,
                                                                                                                 .SatWorkingTimeHours = c.SollStdSA,
                                                                                                                 .SatWorkingTimeDays = c.SollTagSA,
                                                                                                                 .SatAbsenceHours = c.FehlStdSA,
                                                                                                                 .SatAbsenceDays = c.FehlTagSA,
                                                                                                                 .SunWorkingTimeHours = c.SollStdSO,
                                                                                                                 .SunWorkingTimeDays = c.SollTagSO,
                                                                                                                 .SunAbsenceHours = c.FehlStdSO,
                                                                                                                 .SunAbsenceDays = c.FehlTagSO,
                                                                                                                 .Storno = c.Storno}).ToList

            ' The union is copied to a list, so the result reflects the pending sets when this
            ' call returns, not when it is enumerated. Only the stored list was run inside the
            ' Using, so enumerating after the context is disposed does not touch it.
            Return _changed.Union(_added).Union(companyDefaultWorkingShiftModels).ToList
        End Using
    End Function

#End Region
End Class
