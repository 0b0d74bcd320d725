Imports System.Data.Entity.Core.EntityClient
Imports Lorvator.DataModels.HumanResources
Imports Models.Cashbook
Imports StringMethods
Namespace Cashbook
''' <summary>
''' Represents a repository for managing cash register denomation units.
''' </summary>
Public Class DenominationUnitsRepository : Implements IDenominationUnitsRepository
#Region "constructor(s)"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="DenominationUnitsRepository"/> class.
    ''' </summary>
    ''' <param name="contextFactory">A <see cref="Func(Of Entities)"/> method returning a new database context.</param>
    ''' <exception cref="ArgumentNullException">Will be thrown if <paramref name="contextFactory"/> is set to null.</exception>
    Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub
#End Region
#Region "private fields"
    Private ReadOnly _contextFactory As Func(Of Entities)
    Private ReadOnly _changedUnits As New HashSet(Of DenominationUnit)
    Private ReadOnly _deletedUnit As New HashSet(Of System.Guid)
    Private ReadOnly _newUnits As New HashSet(Of DenominationUnit)
#End Region
#Region "public methods"
    ''' <summary>
    ''' Adds a new denomination unit.
    ''' </summary>
    ''' <param name="unit">A denomination unit.</param>
    Public Sub Add(unit As DenominationUnit) _
    Implements IDenominationUnitsRepository.Add
        ' A unit that is already pending is not added a second time.
        If unit Is Nothing OrElse
        _newUnits.Contains(unit) Then Return
        _newUnits.Add(unit)
    End Sub
    ''' <summary>
    ''' Removes a denomination unit.
    ''' </summary>
    ''' <param name="unit">A denomination unit.</param>
    Public Sub Delete(unit As DenominationUnit) _
    Implements IDenominationUnitsRepository.Delete
        If unit Is Nothing Then Return
        If _newUnits.Contains(unit) Then
            _newUnits.Remove(unit)
        Else
            ' A unit that was only added in memory is simply dropped; a stored unit has its id
            ' queued so its row is removed on save.
            _deletedUnit.Add(unit.UnitUID)
        End If
        ' Dropping the unit from the changed set keeps SaveChangedUnits from updating a row that
        ' is being deleted.
        _changedUnits.Remove(unit)
    End Sub
    ''' <summary>
    ''' Marks the specified denomination unit as changed or modified.
    ''' </summary>
    ''' <param name="unit">A denomination unit.</param>
    Public Sub MarkAsChanged(unit As DenominationUnit) _
    Implements IDenominationUnitsRepository.MarkAsChanged
        If unit Is Nothing OrElse
        _changedUnits.Contains(unit) Then Return
        _changedUnits.Add(unit)
    End Sub
    ''' <summary>
    ''' Returns a collection of found denomination unit based on a collection of denomination identifers.
    ''' </summary>
    ''' <param name="denominations">The identifiers to check.</param>
    ''' <returns>A collection of found denomination units.</returns>
    Public Function GetDenominationUnits(denominations As IEnumerable(Of System.Guid)) _
    As IEnumerable(Of DenominationUnit) Implements IDenominationUnitsRepository.GetDenominationUnits
        ' An empty or missing list of denominations returns an empty result without touching the
        ' database.
        If denominations Is Nothing OrElse
        denominations.Count = 0 Then Return {}
        Using context = _contextFactory.Invoke
            context.SetAsReadOnly()
            Dim changedOrDeletedUnits = _changedUnits.Select(Function(x) x.UnitUID).
            Union(_deletedUnit)
            ' Stored rows whose id is changed or deleted are left out here, so the in-memory
            ' copies added below are the only version returned and no unit appears twice.
            Dim result = GetDenominationUnits(context).
            Where(Function(x) Not _deletedUnit.Contains(x.UnitUID) AndAlso
            denominations.Contains(x.DenominationUID))
            result = result.
            Where(Function(x) Not changedOrDeletedUnits.Contains(x.UnitUID))
            ' The query must run here, while the context is still open.
            Dim newResult = result.ToList
            ' Pending new and changed units are filtered by the same rules as the stored ones, so
            ' an edited unit moved to another denomination follows its new denomination.
            Dim unitsToInclude = _changedUnits.Union(_newUnits).
            Where(Function(x) Not _deletedUnit.Contains(x.UnitUID) AndAlso
            denominations.Contains(x.DenominationUID))
            newResult.AddRange(unitsToInclude)
            Return newResult
        End Using
    End Function
    ''' <summary>
    ''' Returns a collection of all denomination units.
    ''' </summary>
    ''' <param name="context">The current database context.</param>
    ''' <returns>A collection of denomination units.</returns>
    Private Function GetDenominationUnits(context As Entities) As IQueryable(Of DenominationUnit)
        Return context.
            TagesstückelungEinheitenSet.
            Select(Function(x) New DenominationUnit() With
            {
                .Amount = x.Anzahl,
                .DenominationUID = x.StückelungUID,
                .UnitUID = x.EinheitUID,
                .Value = x.EinheitenWert
            })
    End Function
    ''' <summary>
    ''' Clears the changes.
    ''' </summary>
    Public Sub ClearChanges() _
    Implements IDenominationUnitsRepository.ClearChanges
        _changedUnits.Clear()
        _deletedUnit.Clear()
        _newUnits.Clear()
    End Sub
    ''' <summary>
    ''' Saves the changes.
    ''' </summary>
    Public Sub SaveChanges() _
    Implements IDenominationUnitsRepository.SaveChanges
        ' With nothing pending, no context is created.
        If _changedUnits.Count = 0 AndAlso
        _deletedUnit.Count = 0 AndAlso
        _newUnits.Count = 0 Then Return
        Using context = _contextFactory.Invoke()
            ' Opening the connection here keeps the same connection open for the lookups and the
            ' final save within this context.
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ' Pending edits are cleared only after the save succeeds, so if it throws they remain
            ' and a later save can try them again.
            ClearChanges()
        End Using
    End Sub
    ''' <summary>
    ''' Saves the changes.
    ''' </summary>
    ''' <param name="context">The current database context.</param>
    Public Sub SaveChanges(context As Entities)
        ' This overload only stages the edits in the given context. The caller must save that
        ' context and call ClearChanges.
        If _changedUnits.Count > 0 Then SaveChangedUnits(context)
        If _deletedUnit.Count > 0 Then SaveDeletedUnits(context)
        If _newUnits.Count > 0 Then SaveNewUnits(context)
    End Sub
    ''' <summary>
    ''' Saves the changed units.
    ''' </summary>
    ''' <param name="context">The current database context.</param>
    Private Sub SaveChangedUnits(context As Entities)
        Dim unitsIDs = From unit In _changedUnits
                       Select unit.UnitUID
        ' Changed units without a stored row are skipped and never written.
        Dim additionalUnits = (From unit In context.TagesstückelungEinheitenSet
                               Where unitsIDs.Contains(unit.EinheitUID)).
            ToDictionary(Function(x) x.EinheitUID,
                         Function(x) x)
        Dim foundUnit As TagesstückelungEinheiten = Nothing
        For Each unit In _changedUnits
            If additionalUnits.TryGetValue(unit.UnitUID, foundUnit) Then
                foundUnit.Anzahl = unit.Amount
                foundUnit.EinheitenWert = unit.Value
                foundUnit.StückelungUID = unit.DenominationUID
            End If
        Next unit
    End Sub
    ''' <summary>
    ''' Saves the deleted units.
    ''' </summary>
    ''' <param name="context">The current database context.</param>
    Private Sub SaveDeletedUnits(context As Entities)
        Dim entries = (From unit In context.TagesstückelungEinheitenSet
                       Where _deletedUnit.Contains(unit.EinheitUID)).ToList
        context.TagesstückelungEinheitenSet.RemoveRange(entries)
    End Sub
    ''' <summary>
    ''' Saves the new units.
    ''' </summary>
    ''' <param name="context">The current database context.</param>
    Private Sub SaveNewUnits(context As Entities)
        ' This query is deferred and runs only when AddRange enumerates it.
        Dim entries = From unit In _newUnits
                      Select New TagesstückelungEinheiten() With
                             {.Anzahl = unit.Amount,
                             .EinheitenWert = unit.Value,
                             .EinheitUID = unit.UnitUID,
                             .StückelungUID = unit.DenominationUID}
        context.TagesstückelungEinheitenSet.AddRange(entries)
    End Sub
#End Region
End Class
End Namespace
