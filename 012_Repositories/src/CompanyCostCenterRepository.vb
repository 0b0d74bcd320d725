' Keeps cost center additions, edits and deletions in memory and writes them to the HumanResources
' entity model in one batch, mapping each model object onto an FST_Kostenstellen row. Add,
' MarkAsChanged and Delete only fill three pending sets; nothing reaches the database until
' SaveChanges runs. SaveChanges opens a fresh context from the factory, applies updates, deletes
' and inserts, commits once, and then empties the sets. GetCostCenters merges the pending
' in-memory objects with stored rows, so callers see unsaved edits before they are committed.
Imports Models
Imports System.Data.Entity.Core.Objects
Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity
Public Class CompanyCostCenterRepository
    Implements ICompanyCostCenterRepository
    ''' <summary>
    ''' Called once per save or read; each context it returns is disposed by the Using block of that
    ''' call.
    ''' </summary>
    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    Private _changed As New HashSet(Of Models.EmployeesAdministration.Company.CostCenter)
    ''' <summary>
    ''' Deletions keep only the key, because a delete needs nothing but the UID.
    ''' </summary>
    Private _deleted As New HashSet(Of Guid)
    Private _added As New HashSet(Of Models.EmployeesAdministration.Company.CostCenter)

    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        If (contextFactory Is Nothing) Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub
    Public Sub Add(costCenter As Models.EmployeesAdministration.Company.CostCenter) Implements ICompanyCostCenterRepository.Add
        If costCenter Is Nothing OrElse _added.Contains(costCenter) Then Exit Sub
        _added.Add(costCenter)
    End Sub
    Public Sub Delete(costCenter As Models.EmployeesAdministration.Company.CostCenter) Implements ICompanyCostCenterRepository.Delete
        If costCenter Is Nothing Then Exit Sub
        ' A cost center that was added and never saved has no row yet, so it is simply dropped
        ' from the insert set; only stored ones are queued for deletion by UID.
        If _added.Contains(costCenter) Then
            _added.Remove(costCenter)
        Else
            _deleted.Add(costCenter.CostCenterUID)
        End If
        ' Removed from the update set so that no update is applied to a row that is being deleted.
        _changed.Remove(costCenter)
    End Sub

    Public Sub MarkAsChanged(costCenter As Models.EmployeesAdministration.Company.CostCenter) Implements ICompanyCostCenterRepository.MarkAsChanged
        If costCenter Is Nothing OrElse _changed.Contains(costCenter) Then Exit Sub
        _changed.Add(costCenter)
    End Sub

    Public Sub ClearChanges() Implements Models.ICompanyCostCenterRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
        _added.Clear()
    End Sub

    ''' <summary>
    ''' If opening the connection or context.SaveChanges throws, ClearChanges is not reached, so the
    ''' pending sets survive and the save can be retried.
    ''' </summary>
    Public Sub SaveChanges() Implements ICompanyCostCenterRepository.SaveChanges
        Using context As Lorvator.DataModels.HumanResources.Entities = _contextFactory()
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' This overload only stages the work in the given context; the caller must commit it and call
    ''' ClearChanges. The order is updates, then deletes, then inserts.
    ''' </summary>
    Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
        If _changed.Count > 0 Then SaveChangedCompanyCostCenters(context)
        If _deleted.Count > 0 Then SaveDeletedCompanyCostCenters(context)
        If _added.Count > 0 Then SaveNewCompanyCostCenters(context)
    End Sub

    Private Sub SaveChangedCompanyCostCenters(context As Lorvator.DataModels.HumanResources.Entities)

        ' Deferred over _changed and read when the query below runs, so one query loads every
        ' affected row by UID.
        Dim guids As IEnumerable(Of Guid) = _changed.Select(Function(x As Models.EmployeesAdministration.Company.CostCenter) x.CostCenterUID)
        Dim costCenterDictionary As Dictionary(Of Guid, FST_Kostenstellen) = context.FST_KostenstellenSet.
            Where(Function(c) guids.Contains(c.KostenstelleUID)).ToDictionary(Function(x) x.KostenstelleUID, Function(x) x)
        Dim costCenter As FST_Kostenstellen = Nothing

        For Each entry In _changed
            ' A pending change whose row no longer exists is skipped without an error, so with 3
            ' changed items and 2 matching rows only 2 rows are updated.
            If costCenterDictionary.TryGetValue(entry.CostCenterUID, costCenter) Then
                costCenter.KostenstelleId = entry.Id
                costCenter.Bezeichnung = entry.Title
                costCenter.Kürzel = entry.ShortName
                costCenter.SortId = entry.SortId
                costCenter.Farbe = entry.Color
                costCenter.KostenstellenummerExtern = entry.ExternalId
                costCenter.Storno = entry.Storno
            End If
        Next
    End Sub

    Private Sub SaveDeletedCompanyCostCenters(context As Lorvator.DataModels.HumanResources.Entities)

        ' Stub entities carrying only the key are attached in the Deleted state, so the rows are
        ' removed without loading them first.
        Dim deletedCostCenters As List(Of FST_Kostenstellen) =
            _deleted.Select(Function(uid As Guid) New FST_Kostenstellen With {.KostenstelleUID = uid}).ToList
        For Each costCenter In deletedCostCenters
            context.Entry(costCenter).State = EntityState.Deleted

        Next
    End Sub

    Private Sub SaveNewCompanyCostCenters(context As Lorvator.DataModels.HumanResources.Entities)
        Dim addedCostCenters As IEnumerable(Of FST_Kostenstellen) = _added.Select(Function(a As Models.EmployeesAdministration.Company.CostCenter) New FST_Kostenstellen With {
                                                                                                        .KostenstelleUID = a.CostCenterUID,
                                                                                                        .KostenstelleId = a.Id,
                                                                                                        .Bezeichnung = a.Title,
                                                                                                        .Kürzel = a.ShortName,
                                                                                                        .SortId = a.SortId,
                                                                                                        .Farbe = a.Color,
                                                                                                        .KostenstellenummerExtern = a.ExternalId,
                                                                                                        .Storno = a.Storno})

        ' AddRange enumerates the deferred Select here, building one new entity per pending
        ' addition and marking each as Added.
        context.FST_KostenstellenSet.AddRange(addedCostCenters)
    End Sub

    Public Function GetCostCenters() As IEnumerable(Of Models.EmployeesAdministration.Company.CostCenter) Implements ICompanyCostCenterRepository.GetCostCenters
        Using context As Entities = _contextFactory().SetAsReadOnly

            Dim allChanged As IEnumerable(Of Models.EmployeesAdministration.Company.CostCenter) =
                _changed.Union(_added)
            ' Deleted UIDs are included so that stored rows which are pending update, insert or
            ' delete are left out of the query. For example, with stored A, B and C, A changed, B
            ' deleted and D added, the result holds the in-memory A, then D, then C.
            Dim allChangedIds As List(Of Guid) = allChanged.Select(Function(c As Models.EmployeesAdministration.Company.CostCenter) c.CostCenterUID).Union(_deleted).ToList
            Dim persitedCostCenter As List(Of Models.EmployeesAdministration.Company.CostCenter) =
               (From c In context.FST_KostenstellenSet
                Where Not allChangedIds.Contains(c.KostenstelleUID)
                Select New Models.EmployeesAdministration.Company.CostCenter With {
                            .CostCenterUID = c.KostenstelleUID,
                            .Id = c.KostenstelleId,
                            .Title = c.Bezeichnung,
                            .ShortName = c.Kürzel,
                            .SortId = c.SortId,
                            .Color = c.Farbe,
                            .ExternalId = c.KostenstellenummerExtern,
                            .Storno = c.Storno
                            }).ToList

            ' Changed and added items come before stored ones. The Union is copied to a list,
            ' so the unsaved part reflects the change sets when this call returns.
            Return allChanged.Union(persitedCostCenter).ToList
        End Using
    End Function

End Class
