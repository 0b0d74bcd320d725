Imports Lorvator.DataModels.HumanResources

Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard
    Partial Public Class EmployeesRepository
        Implements IGenericReadOnlyRepository(Of Models.Infoboard.Employee, Guid)

#Region "Private properties"

        ''' <summary>
        ''' Each call invokes this factory once and disposes the context before returning, so the
        ''' repository never holds a context between calls.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

#End Region

#Region "Public methods"

        ''' <summary>
        ''' A null factory is rejected here, so the fault shows up at construction rather than on
        ''' the first query.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory

        End Sub

        ''' <summary>
        ''' Matches on EmploymentUID and returns Nothing when no employee has that id.
        ''' </summary>
        Public Function GetItem(id As Guid) As Employee Implements IGenericReadOnlyRepository(Of Employee, Guid).GetItem
            ' Uses the same projection as GetItems, so the match is on an employment id rather
            ' than an employee id. FirstOrDefault runs inside the Using block, so the result
            ' exists before the context is disposed.
            Using context = _contextFactory.Invoke
                Return (From x In GetEmployees(context)
                        Where x.EmploymentUID = id).FirstOrDefault
            End Using
        End Function

        ''' <summary>
        ''' The predicate from AsExpression is added to the query before ToList. It is therefore
        ''' part of the single query run against the context, not a filter over loaded rows.
        ''' </summary>
        Public Function GetItems(query As IQuery(Of Employee)) As IEnumerable(Of Employee) Implements IGenericReadOnlyRepository(Of Employee, Guid).GetItems
            ' A null query throws before any context is created.
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

            Using context = _contextFactory.Invoke
                ' ToList runs the query before the context is disposed. Returning the deferred
                ' query would fail once the Using block ends.
                Return GetEmployees(context).
                       Where(query.AsExpression()).
                       ToList()
            End Using
        End Function

#End Region

        ''' <summary>
        ''' Every employment with its employee and its home activity, business and department.
        ''' </summary>
        Private Shared Function GetEmployees(context As Entities) As IQueryable(Of Employee)
            ' Yields one row per employment. The inner Join drops employments whose MitarbeiterUID
            ' has no ADRSet row. The three Group Join plus DefaultIfEmpty pairs are left joins, so
            ' an employment without a matching activity, business or department is kept. In that
            ' case the colour and sort fields fall back to 0. BusinessUID and DepartmentUID still
            ' come from the employment itself, so they can hold an id with no matching row. Foto
            ' takes the first small photo of the employee with no ordering, so if several exist,
            ' this code does not fix which one is chosen.
            Return From employment In context.ADR_BeschäftigungenSet
                   Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                   Group Join activity In context.FST_TätigkeitenSet On employment.StammtätigkeitUID Equals activity.TätigkeitUID Into activities = Group
                   From activity In activities.DefaultIfEmpty()
                   Group Join business In context.FST_BetriebeSet On employment.StammbetriebUID Equals business.BetriebUID Into businesses = Group
                   From business In businesses.DefaultIfEmpty()
                   Group Join department In context.FST_AbteilungenSet On employment.StammabteilungUID Equals department.AbteilungUID Into departments = Group
                   From department In departments.DefaultIfEmpty()
                   Select New Employee With {
                       .EmploymentUID = employment.BeschäftigungUID,
                       .ActivityColor = If(activity Is Nothing, 0, activity.Farbe),
                       .ActivityShortname = activity.Kürzel,
                       .ActivitySortId = If(activity Is Nothing, 0, activity.SortId),
                       .BusinessColor = If(business Is Nothing, 0, business.Farbe),
                       .BusinessName = business.Bezeichnung,
                       .BusinessSortId = If(business Is Nothing, 0, business.SortId),
                       .BusinessUID = employment.StammbetriebUID,
                       .DepartmentColor = If(department Is Nothing, 0, department.Farbe),
                       .DepartmentName = department.Bezeichnung,
                       .DepartmentSortId = If(department Is Nothing, 0, department.SortId),
                       .DepartmentUID = employment.StammabteilungUID,
                       .DisplayInStampWatch = employment.ImAushangManagerAnzeigen,
                       .Email = employee.Email,
                       .EmployedFrom = employment.Von,
                       .EmployedTo = employment.Bis,
                       .Foto = context.ADR_FotosSet.Where(Function(f) f.MitarbeiterUID = employee.MitarbeiterUID).Select(Function(f) f.FotoKlein).FirstOrDefault(),
                       .Gender = employee.Geschlecht,
                       .IsEmployeeDeleted = employee.Storno,
                       .IsEmploymentDeleted = employment.Storno,
                       .LastName = employee.Name,
                       .Nickname = employee.Rufname,
                       .State = CType(employment.Status, HumanResourcesEnums.Beschäftigungsstatus),
                       .Telefone = employee.Telefon,
                       .Telefone2 = employee.Telefon2}
        End Function

    End Class

End Namespace
