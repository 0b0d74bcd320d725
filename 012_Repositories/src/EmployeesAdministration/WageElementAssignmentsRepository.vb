Imports Models.EmployeesAdministration
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports System.Runtime.CompilerServices
Imports System.Collections.Generic

Namespace EmployeesAdministration
''' <summary>
''' Diese Klasse ist für die Zugriffe auf die Datenbank
''' bezüglich der fixen Lohnbestandteile eines eines
''' Arbeitnehmers verantwortlich.
''' </summary>
Public Class WageElementAssignmentsRepository
    Inherits RepositoryBase(Of WageElementAssignment)
    Implements IWageElementAssignmentsRepository

    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Im Konstruktor kann eine Methode übergeben werden, die einen
    ''' Kontext des Typs 'HumanResources.Entities' liefert.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Entities))

        If contextFactory Is Nothing Then
            Throw New ArgumentNullException("contextFactory")
        End If
        _contextFactory = contextFactory

    End Sub

    ''' <summary>
    ''' Implementierung des Interfaces 'IWageElementAssignmentsRepository'.
    ''' Fügt der Liste der Neuen Bestandteile einen hinzu.
    ''' </summary>
    Public Overrides Sub Add(assignment As WageElementAssignment) Implements IWageElementAssignmentsRepository.Add

        MyBase.Add(assignment)

    End Sub

    ''' <summary>
    ''' Implementierung des Interfaces 'IWageElementAssignmentsRepository'.
    ''' Fügt der Liste der gelöschten Bestandteile einen hinzu.
    ''' </summary>
    Public Overrides Sub Delete(assignment As WageElementAssignment) Implements IWageElementAssignmentsRepository.Delete

        MyBase.Delete(assignment)

    End Sub

    ''' <summary>
    ''' Implementierung des Interfaces 'IWageElementAssignmentsRepository'.
    ''' Fügt der Liste der geänderten Bestandteile einen hinzu.
    ''' </summary>
    Public Overrides Sub MarkAsChanged(assignment As WageElementAssignment) Implements IWageElementAssignmentsRepository.MarkAsChanged

        MyBase.MarkAsChanged(assignment)

    End Sub

    ''' <summary>
    ''' Implementierung des Interfaces 'IWageElementAssignmentsRepository'.
    ''' Löscht alle Listen für neue, gelöschte und geänderte Bestandteile.
    ''' </summary>
    Public Overrides Sub ClearChanges() Implements IWageElementAssignmentsRepository.ClearChanges
        MyBase.ClearChanges()
    End Sub

    ''' <summary>
    ''' Schreibt alle Änderungen in die Datenbank.
    ''' </summary>
    Public Overloads Sub SaveChanges(context As Entities)

        ' Only stages the changes on the given context. Nothing reaches the database until the
        ' caller saves that context, and the pending lists are not cleared here.
        If _added.Count > 0 Then
            SaveAdded(context)
        End If

        If _changed.Count > 0 Then
            SaveChanged(context)
        End If

        If _deleted.Count > 0 Then
            SaveDeleted(context)
        End If

    End Sub

    ''' <summary>
    ''' Speichert alle neuen Lohnbestandteile.
    ''' </summary>
    Private Sub SaveAdded(context As Entities)

        ' The Id of the model becomes the row key, so it must be set before Add is called. The
        ' Select is lazy and only runs when AddRange enumerates it.
        Dim assignmentEntities = _added.
                                 Select(Function(ass) New ADR_Lohnbestandteile With {
                                                          .Anzahl = ass.Amount,
                                                          .BeschäftigungUID = ass.EmploymentId,
                                                          .BestandteilUID = ass.WageElementId,
                                                          .Betrag = ass.Figure,
                                                          .Faktor = ass.Factor,
                                                          .GültigBis = ass.ValidUntil,
                                                          .GültigVon = ass.ValidFrom,
                                                          .Kosten = ass.Costs,
                                                          .Kostenfaktor = ass.CostFactor,
                                                          .LohnbestandteilUID = ass.Id
                                                      })

        context.ADR_LohnbestandteileSet.AddRange(assignmentEntities)

    End Sub

    ''' <summary>
    ''' Speichert alle geänderten Lohnbestandteile.
    ''' </summary>
    Private Sub SaveChanged(context As Entities)

        ' Contains over this sequence becomes an IN list in the generated SQL.
        Dim assignmentIds = _changed.Select(Function(x) x.Id)

        ' ToDictionary throws if two loaded rows share the same LohnbestandteilUID.
        Dim assignmentEntities = context.ADR_LohnbestandteileSet.
                                 Where(Function(x) assignmentIds.Contains(x.LohnbestandteilUID)).
                                 ToDictionary(Function(x) x.LohnbestandteilUID, Function(x) x)

        Dim assignmentEntity As ADR_Lohnbestandteile = Nothing
        For Each assignment In _changed

            ' Changed assignments whose Id is not found in the database are skipped, and no row is
            ' created for them.
            If Not assignmentEntities.TryGetValue(assignment.Id, assignmentEntity) Then
                Continue For
            End If

            ' Every column except the key is overwritten, including the employment, so an
            ' assignment can move to another employment.
            assignmentEntity.Anzahl = assignment.Amount
            assignmentEntity.BeschäftigungUID = assignment.EmploymentId
            assignmentEntity.BestandteilUID = assignment.WageElementId
            assignmentEntity.Betrag = assignment.Figure
            assignmentEntity.Faktor = assignment.Factor
            assignmentEntity.GültigBis = assignment.ValidUntil
            assignmentEntity.GültigVon = assignment.ValidFrom
            assignmentEntity.Kosten = assignment.Costs
            assignmentEntity.Kostenfaktor = assignment.CostFactor

        Next

    End Sub

    ''' <summary>
    ''' Speichert alle gelöschten Lohnbestandteile.
    ''' </summary>
    Private Sub SaveDeleted(context As Entities)

        Dim assignmentIds = _deleted.Select(Function(x) x.Id)

        ' The rows are loaded first because RemoveRange needs entity instances. Ids with no
        ' matching row are simply ignored.
        context.ADR_LohnbestandteileSet.
            RemoveRange(context.ADR_LohnbestandteileSet.
                        Where(Function(x) assignmentIds.Contains(x.LohnbestandteilUID)).
                        ToList())

    End Sub

    ''' <summary>
    ''' Implementierung des Interfaces 'IWageElementAssignmentsRepository'.
    ''' Liefert alle fixen Lohnbestandteile, die für den Arbeitnehmer hinterlegt sind.
    ''' </summary>
    Public Async Function GetAssignmentsAsync(employmentId As Guid) As Task(Of IList(Of WageElementAssignment)) Implements IWageElementAssignmentsRepository.GetAssignmentsAsync

        ' The database query runs in its own short-lived context. Pending local changes for the
        ' same employment are then merged in by Id, so unsaved additions, edits and deletions show
        ' up in the returned list.
        Dim assignments = Await GetAssignmentsAsync(Function(x) x.BeschäftigungUID = employmentId).ConfigureAwait(False)

        HandleLocalChanges(assignments, Function(x) x.Id, Function(x) x.EmploymentId = employmentId)

        Return assignments

    End Function

    ''' <summary>
    ''' Liefert alle fixen Lohnbestandteile, die der Abfrage entsprechen.
    ''' </summary>
    Private Async Function GetAssignmentsAsync(query As Expression(Of Func(Of ADR_Lohnbestandteile, Boolean))) As Task(Of List(Of WageElementAssignment))

        ' The context is disposed only after the awaited query has finished.
        Using context = _contextFactory()

            Return Await GetAssignmentsAsync(context, query).ConfigureAwait(False)

        End Using

    End Function

    ''' <summary>
    ''' Liefert alle fixen Lohnbestandteile, die der Abfrage entsprechen.
    ''' </summary>
    Private Async Function GetAssignmentsAsync(context As Entities, query As Expression(Of Func(Of ADR_Lohnbestandteile, Boolean))) As Task(Of List(Of WageElementAssignment))

        ' Inner join with the wage element table: an assignment whose BestandteilUID has no
        ' matching element row is left out of the result. Null Faktor or Betrag is returned as 0,
        ' while the other nullable columns are passed through unchanged.
        Return Await context.ADR_LohnbestandteileSet.
            Where(query).
            Join(context.LohnbestandteileSet, Function(ass) ass.BestandteilUID, Function(element) element.LohnbestandteilUID, Function(ass, element) New WageElementAssignment With {
                 .Amount = ass.Anzahl,
                 .CostFactor = ass.Kostenfaktor,
                 .Costs = ass.Kosten,
                 .EmploymentId = ass.BeschäftigungUID,
                 .Factor = If(ass.Faktor, 0D),
                 .Figure = If(ass.Betrag, 0D),
                 .Id = ass.LohnbestandteilUID,
                 .ValidFrom = ass.GültigVon,
                 .ValidUntil = ass.GültigBis,
                 .WageElementId = ass.BestandteilUID,
                 .WageElementName = element.Bezeichnung,
                 .WageElementSortId = element.SortId
             }).
            ToListAsync.
            ConfigureAwait(False)

    End Function

End Class
End Namespace
