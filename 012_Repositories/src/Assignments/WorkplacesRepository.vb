' Reads workplaces from Entity Framework contexts by joining workplace, business and department
' rows into Workplace models. Each public method opens its own context from the injected factory
' and disposes it when finished. Filters are built on the shared private query and run with ToList
' or FirstOrDefault before disposal. The list methods hide deleted workplaces unless the caller
' asks for them.
Imports Models.Assignment
Imports Models.Exceptions
Imports Models.Repositories
Imports Lorvator.DataModels.HumanResources
Imports StringMethods
Imports System.Data.Entity
Imports DynamicInterfaceProxy


Namespace Assignments

    Public Class WorkplacesRepository
        Implements IGenericReadOnlyRepository(Of Workplace, Guid)
        Implements IWorkplacesRepository

        ''' <summary>
        ''' Invoked once per method call, so no context is shared between calls.
        ''' </summary>
        Dim _contextFactory As Func(Of Entities)

        Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Attention: the returned entity is not prepared for write actions
        ''' </summary>
        Public Function GetItem(id As Guid) As Workplace Implements IGenericReadOnlyRepository(Of Workplace, Guid).GetItem
            Using context = _contextFactory.Invoke
                ' Returns Nothing when no workplace has this id; deleted workplaces are not
                ' excluded here, unlike the list methods.
                Return GetWorkplaces(context).FirstOrDefault(Function(x) x.WorkplaceUID = id)
            End Using
        End Function


        Public Function GetWorkplaces(ids As IEnumerable(Of Guid), Optional deleted As Boolean = False, Optional IfContainsAllItemLoadAll As Boolean = False) As IEnumerable(Of Workplace) Implements IWorkplacesRepository.GetWorkplaces
            Using context = _contextFactory.Invoke

                ' With the flag set, Guid.Empty in ids means "all". For example, ids {Guid.Empty,
                ' X} returns every workplace under the deleted rule, not just X.
                If IfContainsAllItemLoadAll AndAlso ids.Contains(Guid.Empty) Then

                    ' GetAllWorkplaces opens its own context; rows whose own id is Guid.Empty are
                    ' dropped so the marker never comes back as a workplace.
                    Return GetAllWorkplaces(deleted).Where(Function(s) Not s.WorkplaceUID = Guid.Empty).ToList
                Else

                    ' When deleted is True the If yields True for every row; otherwise only rows
                    ' with IsDeleted = False pass.
                    Return GetWorkplaces(context).Where(Function(x) ids.Contains(x.WorkplaceUID) AndAlso (If(deleted = True, True, x.IsDeleted = False))).ToList


                End If
            End Using
        End Function

        Public Function GetWorkplaces(businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid), Optional getDeleted As Boolean = False) As IList(Of Workplace) Implements IWorkplacesRepository.GetWorkplaces
            ' A null or empty list on either side returns an empty array without querying; a
            ' workplace must match both its business and its department.
            If businessIds Is Nothing OrElse businessIds.Count = 0 OrElse departmentIds Is Nothing OrElse departmentIds.Count = 0 Then Return {}
            Using context = _contextFactory.Invoke()
                Return _
                    GetWorkplaces(context).
                        Where(Function(wp) businessIds.Contains(wp.BusinessUID) AndAlso
                                           departmentIds.Contains(wp.DepartmentUID) AndAlso
                                           If(getDeleted, True, Not wp.IsDeleted)).
                        ToList
            End Using
        End Function

        Public Function GetItems(query As IQuery(Of Workplace)) As IEnumerable(Of Workplace) Implements IGenericReadOnlyRepository(Of Workplace, Guid).GetItems
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly()
                ' The caller's expression is the only filter, so deleted workplaces are returned
                ' unless the query excludes them.
                Return GetWorkplaces(context).Where(query.AsExpression).ToList
            End Using
        End Function

        Public Function GetAllWorkplaces(Optional deleted As Boolean = False) As IEnumerable(Of Workplace) Implements IWorkplacesRepository.GetAllWorkplaces
            Using context = _contextFactory.Invoke

                Return GetWorkplaces(context).Where(Function(s) If(deleted = True, True, s.IsDeleted = False)).ToList

            End Using

        End Function

        ''' <summary>
        ''' The inner joins leave out workplaces whose business or department row is missing, in
        ''' every method. The result is an unexecuted query bound to the context, so it must be run
        ''' before that context is disposed.
        ''' </summary>
        Private Function GetWorkplaces(context As Entities) As IQueryable(Of Workplace)
            Return (From workplace In context.FST_ArbeitsplätzeSet
                    Join business In context.FST_BetriebeSet On workplace.BetriebUID Equals business.BetriebUID
                    Join department In context.FST_AbteilungenSet On workplace.AbteilungUID Equals department.AbteilungUID
                    Select New Workplace With
                        {
                            .BusinessName = business.Bezeichnung,
                            .BusinessUID = workplace.BetriebUID,
                            .Color = workplace.Farbe,
                            .DepartmentName = department.Bezeichnung,
                            .DepartmentUID = workplace.AbteilungUID,
                            .IsDeleted = workplace.Storno,
                            .Name = workplace.Bezeichnung,
                            .Shortname = workplace.Kürzel,
                            .SortId = workplace.SortId,
                            .WorkplaceUID = workplace.ArbeitsplatzUID
                            })

        End Function

    End Class

End Namespace
