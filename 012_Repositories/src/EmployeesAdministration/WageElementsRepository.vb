' Wage elements are mapped between the WageElement model and the Lohnbestandteile entity set.
' Reads open a fresh context from the factory, filter by visibility level inside the database
' query, and then merge pending local edits through HandleLocalChanges. Edits are queued in
' _added, _changed and _deleted. SaveChanges replays those queues onto a context the caller
' supplies, and nothing here commits that context.
Imports Lorvator.DataModels
Imports System.Data.Entity
Imports HumanResourcesEnums
Imports Models.EmployeesAdministration
Imports System.Linq.Expressions

Namespace EmployeesAdministration

    Partial Public Class WageElementsRepository
        Inherits RepositoryBase(Of WageElement)
        Implements IWageElementsRepository

#Region "Private Fields"

        ''' <summary>
        ''' Invoked once per read, and the resulting context is disposed when that read ends.
        ''' </summary>
        Private _contextFactory As Func(Of HumanResources.Entities)

#End Region

    End Class


    ' IMPLEMENTATION

    Partial Public Class WageElementsRepository

#Region " Construction "

        ''' <summary>
        ''' Creates a new instance of the <see cref="WageElementsRepository"/> class.
        ''' </summary>
        ''' <param name="contextFactory">The factory that creates a new <see cref="HumanResources.Entities"/> (= database context).</param>
        Public Sub New(ByVal contextFactory As Func(Of HumanResources.Entities))

            ' Failing here means a missing factory surfaces at construction rather than on the
            ' first read.
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

#End Region


        ' UPDATE

#Region " Add/Update/Delete "

        ''' <summary>
        ''' These overrides only forward to RepositoryBase, so the queueing behaviour comes from
        ''' there and the interface members are satisfied.
        ''' </summary>
        Public Overrides Sub Add(element As WageElement) Implements IWageElementsRepository.Add

            MyBase.Add(element)
        End Sub

        Public Overrides Sub Delete(element As WageElement) Implements IWageElementsRepository.Delete

            MyBase.Delete(element)
        End Sub

        Public Overrides Sub MarkAsChanged(element As WageElement) Implements IWageElementsRepository.MarkAsChanged

            MyBase.MarkAsChanged(element)
        End Sub

        Public Overrides Sub ClearChanges() Implements IWageElementsRepository.ClearChanges

            MyBase.ClearChanges()
        End Sub

#End Region

#Region " Save Changes "

        ''' <summary>
        ''' Steps run in the order add, update, delete, and each is skipped when its queue is empty,
        ''' which avoids a pointless query. The caller must still save the context afterwards.
        ''' </summary>
        Public Overloads Sub SaveChanges(ByVal context As HumanResources.Entities)

            If _added.Count > 0 Then SaveAdded(context)
            If _changed.Count > 0 Then SaveChanged(context)
            If _deleted.Count > 0 Then SaveDeleted(context)
        End Sub

        Private Sub SaveAdded(ByVal context As HumanResources.Entities)

            ' The model's Id is copied into LohnbestandteilUID, so identifiers chosen in memory
            ' become the stored keys.
            context.LohnbestandteileSet.AddRange(
                _added.Select(
                    Function(element) New HumanResources.Lohnbestandteile() With {
                        .Besteuerung = element.Tax,
                        .Bezeichnung = element.Name,
                        .BruttoNetto = element.TaxBase,
                        .Farbe = element.Color,
                        .LohnbestandteilUID = element.Id,
                        .Sachbezug = element.Benefits,
                        .Sichtbarkeitslevel = element.Visibility,
                        .SortId = element.SortId,
                        .SVBeitrag = element.InsuranceFees,
                        .Tariflevel = element.Tariffs
                    })
            )
        End Sub

        Private Sub SaveChanged(ByVal context As HumanResources.Entities)

            ' This sequence stays lazy, and the query below uses its Contains to match all changed
            ' ids in a single round trip.
            Dim ids = _changed.Select(Function(element) element.Id)

            ' all wage elements that match the changed wage elements (are found in database)
            Dim dict = context.LohnbestandteileSet.Where(Function(x) ids.Contains(x.LohnbestandteilUID)).ToDictionary(Function(x) x.LohnbestandteilUID, Function(x) x)
            ' Changed elements whose id has no row in the database find no entry in dict and are
            ' skipped without error.
            Dim dbElement As HumanResources.Lohnbestandteile = Nothing

            For Each element In _changed

                If dict.TryGetValue(element.Id, dbElement) Then

                    ' The Id is not assigned because it is the lookup key. The entities are
                    ' tracked by the context, so these assignments are picked up when the caller
                    ' saves.
                    dbElement.Besteuerung = element.Tax
                    dbElement.Bezeichnung = element.Name
                    dbElement.BruttoNetto = element.TaxBase
                    dbElement.Farbe = element.Color
                    dbElement.Sachbezug = element.Benefits
                    dbElement.Sichtbarkeitslevel = element.Visibility
                    dbElement.SortId = element.SortId
                    dbElement.SVBeitrag = element.InsuranceFees
                    dbElement.Tariflevel = element.Tariffs
                End If

            Next
        End Sub

        Private Sub SaveDeleted(ByVal context As HumanResources.Entities)

            Dim ids = _deleted.Select(Function(element) element.Id)
            ' ToList loads the matching rows so RemoveRange receives tracked entities. Ids that
            ' have no row are ignored.
            context.LohnbestandteileSet.RemoveRange(
                context.LohnbestandteileSet.Where(Function(x) ids.Contains(x.LohnbestandteilUID)).ToList()
            )
        End Sub

#End Region

    End Class


    ' READ

    Partial Public Class WageElementsRepository

#Region " Get "

        ''' <summary>
        ''' Omitting the argument yields the enum's zero value, so only level-zero elements are
        ''' returned. For example, passing a level of 2 returns elements at levels 0, 1 and 2.
        ''' </summary>
        Public Async Function GetWageElementsAsync(Optional visibilityLevel As Sichtbarkeitslevel = Nothing) As Task(Of IList(Of WageElement)) Implements IWageElementsRepository.GetWageElementsAsync

            Dim wageElements = Await GetWageElementsAsync(Function(x) x.Sichtbarkeitslevel <= visibilityLevel).ConfigureAwait(False)
            ' The same threshold is applied to the in-memory elements, so a pending addition above
            ' the level stays hidden.
            HandleLocalChanges(wageElements, Function(x) x.Id, Function(x) x.Visibility <= visibilityLevel)
            Return wageElements
        End Function

        Private Async Function GetWageElementsAsync(query As Expression(Of Func(Of HumanResources.Lohnbestandteile, Boolean))) _
        As Task(Of List(Of WageElement))

            ' The context remains open until the awaited query finishes, because the Return waits
            ' inside the Using block.
            Using context = _contextFactory()

                Return Await GetWageElementsAsync(context, query).ConfigureAwait(False)
            End Using
        End Function

        Private Shared Async Function GetWageElementsAsync(context As HumanResources.Entities, query As Expression(Of Func(Of HumanResources.Lohnbestandteile, Boolean))) _
        As Task(Of List(Of WageElement))

            ' The projection and the enum casts happen inside the query, so only the mapped
            ' columns are fetched, in one asynchronous call.
            Return Await context.LohnbestandteileSet.Where(query).Select(
                Function(element) New WageElement With {
                    .Benefits = CType(element.Sachbezug, WageElements.EmployeeBenefits),
                    .Color = element.Farbe,
                    .Id = element.LohnbestandteilUID,
                    .InsuranceFees = CType(element.SVBeitrag, WageElements.InsuranceFees),
                    .Name = element.Bezeichnung,
                    .SortId = element.SortId,
                    .Tariffs = CType(element.Tariflevel, WageElements.Tariffs),
                    .Tax = CType(element.Besteuerung, WageElements.Tax),
                    .TaxBase = CType(element.BruttoNetto, WageElements.TaxBase),
                    .Visibility = CType(element.Sichtbarkeitslevel, Sichtbarkeitslevel)
                    }
                    ).ToListAsync().ConfigureAwait(False)
        End Function

#End Region

    End Class

End Namespace
