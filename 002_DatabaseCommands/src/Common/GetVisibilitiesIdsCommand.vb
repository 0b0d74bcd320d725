' Turns a set of Visibility entries into two lists of IDs, the allowed factories and the allowed
' departments, both read from the HumanResources entity model. The public GetIds opens a context
' from the injected factory and passes it to a private worker, which resolves wildcard entries. An
' empty FactoryUID stands for every business, taken from the optional filter resolver or from all
' FST_BetriebeSet rows whose Storno is false. An empty DepartmentUID stands for every department
' of the matching businesses, looked up in one query after the loop.
Imports ExtensionMethods
Imports Models.Common
Imports ViewModels.Common.Visibilities
Imports ViewModels.Services

Namespace Common
    Public Class GetVisibilitiesIdsCommand
        Implements IGetVisibilitiesIdsCommand

#Region "Fields"

        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
        Private _filterResolver As IFilterResolver

#End Region

#Region "Constructor"

        ''' <summary>
        ''' filterResolver may be Nothing; then wildcard factories fall back to a database query.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities), Optional filterResolver As IFilterResolver = Nothing)
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory
            _filterResolver = filterResolver
        End Sub

#End Region

#Region "Methods"

        Public Function GetIds(visibilities As IEnumerable(Of Visibility)) As (IEnumerable(Of Guid), IEnumerable(Of Guid)) Implements IGetVisibilitiesIdsCommand.GetIds
            Try
                Using context = _contextFactory()
                    ' Opening the connection here keeps it open for every query in the worker
                    ' until the context is disposed.
                    context.Database.Connection.Open()
                    Return GetIds(context, visibilities)
                End Using
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Private Function GetIds(context As Lorvator.DataModels.HumanResources.Entities, visibilities As IEnumerable(Of Visibility)) As (IEnumerable(Of Guid), IEnumerable(Of Guid))
            Dim factoryIds = New List(Of Guid)
            Dim departmentIds = New List(Of Guid)

            ' Resolved only when some entry has an empty FactoryUID, because only that branch
            ' reads it. If the resolver is missing or returns Nothing, the database is queried.
            Dim businessIds = If(visibilities.Any(Function(s) s.FactoryUID = Guid.Empty),
                                 If(_filterResolver?.GetBusinesses(), GetAllBusinessIds(context)),
                                 Nothing)
            Dim businesses = New List(Of Guid)

            ' Example: entries (F1,D1) and (F2,empty) give factories [F1] and departments [D1]
            ' plus the non-cancelled departments of F2. F2 itself is not added to factoryIds.
            For Each visibility In visibilities
                If visibility.FactoryUID <> Guid.Empty AndAlso visibility.DepartmentUID <> Guid.Empty Then
                    factoryIds.AddIfNotAlreadyIncluded(visibility.FactoryUID)
                    departmentIds.AddIfNotAlreadyIncluded(visibility.DepartmentUID)
                ElseIf visibility.FactoryUID = Guid.Empty Then
                    factoryIds.AddRangeIfNotAlreadyIncluded(businessIds)
                    If visibility.DepartmentUID = Guid.Empty Then
                        businesses.AddRangeIfNotAlreadyIncluded(businessIds)
                    End If
                ElseIf visibility.DepartmentUID = Guid.Empty Then
                    businesses.AddIfNotAlreadyIncluded(visibility.FactoryUID)
                End If
            Next

            ' Business departments are fetched once, after every entry has been collected.
            If businesses.Count > 0 Then
                departmentIds.AddRangeIfNotAlreadyIncluded(GetBusinessesDepartmentIds(context, businesses))
            End If

            Return (factoryIds, departmentIds)
        End Function

        Private Function GetAllBusinessIds(context As Lorvator.DataModels.HumanResources.Entities) As IEnumerable(Of Guid)
            Return context.FST_BetriebeSet.
                Where(Function(business) Not business.Storno).
                Select(Function(business) business.BetriebUID).ToList()
        End Function

        Private Function GetBusinessesDepartmentIds(context As Lorvator.DataModels.HumanResources.Entities, businessIds As IEnumerable(Of Guid)) As IEnumerable(Of Guid)
            ' A Nothing list matches every business; here the list is never empty.
            Return context.FST_BetriebeSet.
                Where(Function(s) businessIds Is Nothing OrElse businessIds.Contains(s.BetriebUID)).
                SelectMany(Function(sm) sm.FST_Abteilungen.Where(Function(w) Not w.Storno)).
                Select(Function(s) s.AbteilungUID).ToList()
        End Function

#End Region

    End Class
End Namespace
