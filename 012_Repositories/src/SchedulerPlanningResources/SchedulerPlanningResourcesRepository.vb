' Reads businesses, departments and workplaces through the Entity Framework context and returns
' them as IResource lists for scheduler planning. Each public method creates a fresh context from
' the injected factory and calls SetAsReadOnly on it. It then opens the connection and runs a
' private query that filters by the given ids and skips rows whose Storno flag is set. An optional
' id factory may set keys on each model before every model is wrapped via
' Resource.CreateIResource. Every query ends in ToList inside the Using block, because the context
' is disposed before the list is returned.
Imports System.Collections.Generic
Imports System.Linq
Imports Models.SchedulerPlanningResources
Imports Lorvator.DataModels.HumanResources

Namespace SchedulerPlanningResources

    Public Class SchedulerPlanningResourcesRepository
        Implements ISchedulerPlanningResourcesRepository

        ''' <summary>
        ''' Injected factory of the Entity Framework DbContext to be used by <see cref="Repositories.SchedulerPlanningResources.SchedulerPlanningResourcesRepository"/>.
        ''' </summary>
        Private _contextFactory As Global.System.Func(Of Entities)

        ''' <summary>
        ''' Creates a <see cref="Repositories.SchedulerPlanningResources.SchedulerPlanningResourcesRepository"/> and
        ''' injects the factory of the to be used Entity Framework DbContext.
        ''' </summary>
        Public Sub New(contextFactory As Global.System.Func(Of Entities))
            ' Rejecting a null factory here makes the failure appear at construction instead of at
            ' the first query.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If
            Me._contextFactory = contextFactory
        End Sub

        Public Function GetBusinesses(businessIds As IEnumerable(Of Guid), resourceIdFactory As Ids.IResourceIdFactory(Of Business)) As IList(Of IResource) Implements ISchedulerPlanningResourcesRepository.GetBusinesses
            Dim resources As IList(Of IResource) = Nothing
            Using context = _contextFactory().SetAsReadOnly
                ' The connection is opened explicitly before querying, and disposing the context
                ' at End Using closes it again.
                context.Database.Connection.Open()
                Dim businesses As List(Of Business) = GetBusinesses(context, businessIds)
                ' Without an id factory the models keep whatever keys they were built with;
                ' SetKeys receives both the factory and the model itself.
                If resourceIdFactory IsNot Nothing Then
                    businesses.ForEach(Sub(b) b.SetKeys(resourceIdFactory, b))
                End If
                ' Must run before End Using; ToList never yields Nothing, so an empty query gives
                ' an empty list.
                resources = ConvertToIResource(businesses)
            End Using
            Return resources
        End Function

        Public Function GetDepartments(businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid), resourceIdFactory As Ids.IResourceIdFactory(Of Department)) As IList(Of IResource) Implements ISchedulerPlanningResourcesRepository.GetDepartments
            Dim resources As IList(Of IResource) = Nothing
            Using context = _contextFactory().SetAsReadOnly
                context.Database.Connection.Open()
                Dim departments As List(Of Department) = GetDepartments(context, businessIds, departmentIds)
                If resourceIdFactory IsNot Nothing Then
                    departments.ForEach(Sub(d) d.SetKeys(resourceIdFactory, d))
                End If
                resources = ConvertToIResource(departments)
            End Using
            Return resources
        End Function

        Public Function GetWorkplaces(businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid), resourceIdFactory As Ids.IResourceIdFactory(Of Workplace)) As IList(Of IResource) Implements ISchedulerPlanningResourcesRepository.GetWorkplaces
            Dim resources As IList(Of IResource) = Nothing
            Using context = _contextFactory().SetAsReadOnly
                context.Database.Connection.Open()
                Dim workplaces As List(Of Workplace) = GetWorkplaces(context, businessIds, departmentIds)
                If resourceIdFactory IsNot Nothing Then
                    workplaces.ForEach(Sub(w) w.SetKeys(resourceIdFactory, w))
                End If
                resources = ConvertToIResource(workplaces)
            End Using
            Return resources
        End Function

        ''' <summary>
        ''' Wraps each model through Resource.CreateIResource; the null-conditional turns a Nothing
        ''' input into a Nothing result instead of an exception.
        ''' </summary>
        Private Function ConvertToIResource(resources As IEnumerable(Of IResource)) As IList(Of IResource)
            Return resources?.Select(Function(res) Resource.CreateIResource(res)).ToList
        End Function

        Private Function GetBusinesses(context As Entities, businessIds As IEnumerable(Of Guid)) As List(Of Business)
            ' Contains on the id collection becomes part of the database query; an empty id
            ' collection matches no business.
            Return context.
                FST_BetriebeSet.
                Where(Function(business) businessIds.Contains(business.BetriebUID) AndAlso Not business.Storno).
                Select(Function(business) New Business With {
                           .BusinessId = business.BetriebUID,
                           .Color = business.Farbe,
                           .Name = business.Bezeichnung}).
                ToList
        End Function

        Private Function GetDepartments(context As Entities, businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid)) As List(Of Department)
            ' Pairs each listed, non-Storno business with those of its own departments whose id is
            ' listed and not Storno. For example, with businessIds {B1} and departmentIds {D1,
            ' D2}, where D2 belongs to B2, only D1 is returned.
            Dim departmentQuery = context.
                FST_BetriebeSet.
                Where(Function(business) businessIds.Contains(business.BetriebUID) AndAlso Not business.Storno).
                Select(Function(business) New With {
                           .business = business,
                           .deps = CType(business.FST_Abteilungen, IEnumerable(Of FST_Abteilungen)).
                           Where(Function(s) departmentIds.Contains(s.AbteilungUID) AndAlso Not s.Storno)
                           })
            ' ToList runs the query here, while the context is still open, so the department rows
            ' are materialised before iteration.
            Dim departments = departmentQuery.
                Select(Function(a) New With {
                           .BetriebUID = a.business.BetriebUID,
                           .Departments = a.deps}).
                ToList
            Dim result As New List(Of Department)
            ' Flattens the groups so that each department carries the id of the business it was
            ' found under.
            For Each kvp In departments
                For Each dep As FST_Abteilungen In kvp.Departments
                    result.Add(New Department() With {.DepartmentId = dep.AbteilungUID, .BusinessId = kvp.BetriebUID, .Color = dep.Farbe, .Name = dep.Bezeichnung})
                Next
            Next
            Return result
        End Function

        Private Function GetWorkplaces(context As Entities, businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid)) As List(Of Workplace)
            ' Filters on the workplace's own BetriebUID and AbteilungUID columns only. A workplace
            ' is returned when both ids are listed and its own Storno flag is false; its business
            ' and department rows are not read.
            Return context.
                FST_ArbeitsplätzeSet.
                Where(Function(workplace) businessIds.Contains(workplace.BetriebUID) AndAlso departmentIds.Contains(workplace.AbteilungUID) AndAlso Not workplace.Storno).
                Select(Function(workplace) New Workplace() With {
                           .BusinessId = workplace.BetriebUID,
                           .Color = workplace.Farbe,
                           .DepartmentId = workplace.AbteilungUID,
                           .Name = workplace.Bezeichnung,
                           .WorkplaceId = workplace.ArbeitsplatzUID
                           }).
                ToList
        End Function

    End Class

End Namespace
