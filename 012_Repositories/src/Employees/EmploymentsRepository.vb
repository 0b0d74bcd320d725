' Reads employment records joined with their employee and turns them into Employment objects,
' adding the home business name, department name and contract hours. Each public reader gets a new
' context from the injected factory and usually marks it read-only. It then filters the shared
' composable projection from GetEmployments(context) and calls ToList before the Using block
' disposes the context. Lookups by source (business, department, team, customer project, meeting)
' go through private helpers that return IQueryable, so the source filter and the later state and
' exclusion filters are sent to the database together. Filters written against raw employment rows
' first become an id subquery, and that subquery is then matched against the projection.
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.Enums
Imports Models.Employees
Imports Models.Repositories
Imports ExtensionMethods
Imports IEmploymentsRepository = Models.Employees.IEmploymentsRepository

Namespace Employees
    <RepositoryComponent>
    Partial Public Class EmploymentsRepository
        Implements IEmploymentsRepository

        ''' <summary>
        ''' Factory that each call invokes to get its own context; the repository keeps no context
        ''' between calls, and each method disposes the context it opens.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' A null factory is rejected here, so later calls cannot fail when they invoke it.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If

            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Small id, call name and color record; only GetEmploymentData fills it.
        ''' </summary>
        Public Class EmploymentData
            Public Property Id As Guid
            Public Property Name As String
            Public Property Color As Integer
        End Class

#Region "Get employments"

        ''' <summary>
        ''' Null ids give an empty array without touching the database. An empty collection still
        ''' runs the query and returns an empty list.
        ''' </summary>
        Public Function GetEmployments(employmentIds As IEnumerable(Of Guid)) As IEnumerable(Of Employment) Implements IEmploymentsRepository.GetEmployments
            If employmentIds Is Nothing Then
                Return {}
            End If

            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()

                ' ToList runs the query while the context is open; returning the lazy query would
                ' leave it tied to a disposed context.
                Return GetEmployments(context).Where(Function(x) employmentIds.Contains(x.EmploymentUID)).ToList()
            End Using
        End Function

        ''' <summary>
        ''' The caller's expression filters the projected Employment shape, so it can test derived
        ''' fields such as BusinessName or WeeklyHoursContract. A null query throws.
        ''' </summary>
        Public Function GetEmployments(query As IQuery(Of Employment)) As IEnumerable(Of Employment) Implements IEmploymentsRepository.GetEmployments
            If query Is Nothing Then Throw New ArgumentNullException("query")

            Using context As Entities = _contextFactory.Invoke()
                Return GetEmployments(context).Where(query.AsExpression()).ToList()
            End Using
        End Function

        ''' <summary>
        ''' Returns Nothing when no employment has the id.
        ''' </summary>
        Public Function GetEmployment(id As Guid) As Employment Implements IEmploymentsRepository.GetEmployment
            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()

                Return GetEmployments(context).FirstOrDefault(Function(x) x.EmploymentUID = id)
            End Using
        End Function

        Public Function GetEmployments() As IEnumerable(Of Employment) Implements IEmploymentsRepository.GetEmployments
            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()

                Return GetEmployments(context).ToList()
            End Using
        End Function

        ''' <summary>
        ''' Returns an empty array when either the business list or the department list is null or
        ''' empty. The exclusion list is applied in memory after loading.
        ''' </summary>
        Public Function GetEmployments(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), day As Date, exclude As IEnumerable(Of Guid)) As IList(Of Employment) Implements IEmploymentsRepository.GetEmployments
            If businesses Is Nothing OrElse businesses.Count() = 0 OrElse departments Is Nothing OrElse departments.Count() = 0 Then
                Return {}
            End If

            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()

                ' An employment counts on day when it is not cancelled and matches its home
                ' business and department. It must also be either active within Von..Bis or on
                ' probation within ProbeVon..ProbeBis. Both bounds are inclusive and a missing
                ' bound is open. Example: Aktiv with Von = 1 March and no Bis counts on 1 March
                ' and 10 March, but not on 28 February.
                Dim query As Expression(Of Func(Of ADR_Beschäftigungen, Boolean)) =
                    Function(emp) _
                        businesses.Contains(emp.StammbetriebUID) AndAlso
                        departments.Contains(emp.StammabteilungUID) AndAlso
                        Not emp.Storno AndAlso
                        (
                            (emp.Status = HumanResourcesEnums.Beschäftigungsstatus.Aktiv AndAlso
                             (emp.Von Is Nothing OrElse emp.Von.Value <= day) AndAlso
                             (emp.Bis Is Nothing OrElse emp.Bis.Value >= day)
                            ) OrElse
                            (emp.Status = HumanResourcesEnums.Beschäftigungsstatus.Probezeit AndAlso
                             (emp.ProbeVon Is Nothing OrElse emp.ProbeVon.Value <= day) AndAlso
                             (emp.ProbeBis Is Nothing OrElse emp.ProbeBis.Value >= day)
                            )
                        )

                ' The filter runs on raw rows in this same context; the matching ids then select
                ' rows from the full projection.
                Dim result As List(Of Employment) = GetEmployments(context, query)

                ' RemoveAll works on the loaded list, so excluded employments are still fetched
                ' before they are dropped.
                If exclude IsNot Nothing Then result.RemoveAll(Function(x) exclude.Contains(x.EmploymentUID))

                Return result
            End Using
        End Function

        Public Function GetEmployments(sourceTyp As EmploymentSourceTyp, sourceId As Guid, Optional exclude As IEnumerable(Of Guid) = Nothing) As IList(Of Employment) Implements IEmploymentsRepository.GetEmployments
            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()
                ' Opens the connection explicitly before the query; it stays open for the rest of
                ' the Using block.
                context.Database.Connection.Open()

                Dim query As IQueryable(Of Employment) = Nothing
                ' Any unlisted source type returns an empty array without querying.
                Select Case sourceTyp
                    Case EmploymentSourceTyp.Business
                        query = GetBusinessEmployments(context, sourceId)
                    Case EmploymentSourceTyp.CustomerProject
                        query = GetCustomerProjectEmployments(context, sourceId)
                    Case EmploymentSourceTyp.Department
                        query = GetDepartmentEmployments(context, sourceId)
                    Case EmploymentSourceTyp.Meeting
                        query = GetMeetingEmployments(context, sourceId)
                    Case EmploymentSourceTyp.Team
                        query = GetTeamEmployments(context, sourceId)
                    Case Else
                        Return {}
                End Select

                ' hasExcludes is taken before null is swapped for an empty array, so a null or
                ' empty list short-circuits the Contains test. The swap also keeps a null
                ' collection out of the translated expression.
                Dim hasExcludes As Boolean = exclude IsNot Nothing AndAlso exclude.Count() > 0
                exclude = If(exclude, New Guid() {})

                ' Keeps employments whose end date is missing or later than today, that are not
                ' cancelled and whose State converts to 2. An end date equal to today excludes the
                ' employment.
                Return query.Where(Function(s) (Not s.EmploymentEnd.HasValue OrElse s.EmploymentEnd.HasValue AndAlso s.EmploymentEnd.Value > Date.Today) AndAlso Not s.IsDeleted AndAlso CInt(s.State) = 2 AndAlso (Not hasExcludes OrElse hasExcludes AndAlso Not exclude.Contains(s.EmploymentUID))).ToList()
            End Using
        End Function

        ''' <summary>
        ''' Unlike the other readers, a null or empty team list returns Nothing rather than an empty
        ''' collection.
        ''' </summary>
        Public Function GetTeamsEmployments(teamIds As IEnumerable(Of Guid)) As IEnumerable(Of Employment) Implements IEmploymentsRepository.GetTeamsEmployments
            If teamIds Is Nothing OrElse teamIds.Count = 0 Then
                Return Nothing
            End If

            ' The value returned by SetAsReadOnly is used as the context itself, so disposal
            ' applies to that returned object.
            Using context As Entities = _contextFactory.Invoke().SetAsReadOnly()
                Dim today As Date = Date.Today
                ' A team assignment counts when it is not time-limited, or when its Ende is today
                ' or later. The ids are loaded first, so this method makes two database round
                ' trips.
                Dim employmentIds As List(Of Guid) = context.ADR_TeamZuordnungenSet _
                    .Where(Function(s) teamIds.Contains(s.TeamUID) AndAlso (Not s.Befristet OrElse s.Befristet AndAlso s.Ende.Value >= today)) _
                    .Select(Function(s) s.BeschäftigungUID) _
                    .ToList()

                ' An employment assigned to several matching teams still appears once, because the
                ' projection is filtered by membership rather than joined.
                Return GetEmployments(context).Where(Function(s) employmentIds.Contains(s.EmploymentUID)).ToList()
            End Using
        End Function

        ''' <summary>
        ''' Matches the home business only, not team or project membership.
        ''' </summary>
        Private Function GetBusinessEmployments(context As Entities, id As Guid) As IQueryable(Of Employment)
            Return GetEmployments(context).Where(Function(s) s.DefaultBusiness = id)
        End Function

        ''' <summary>
        ''' Matches the home department only.
        ''' </summary>
        Private Function GetDepartmentEmployments(context As Entities, id As Guid) As IQueryable(Of Employment)
            Return GetEmployments(context).Where(Function(s) s.DefaultDepartment = id)
        End Function

        ''' <summary>
        ''' employmentIds stays an IQueryable, so it becomes a subquery of the caller's single
        ''' database query. Duplicate team assignments do not duplicate results.
        ''' </summary>
        Private Function GetTeamEmployments(context As Entities, id As Guid) As IQueryable(Of Employment)
            Dim employmentIds = context.ADR_TeamZuordnungenSet _
                .Where(Function(s) s.TeamUID = id) _
                .Select(Function(s) s.BeschäftigungUID)

            Return GetEmployments(context).Where(Function(s) employmentIds.Contains(s.EmploymentUID))
        End Function

        ''' <summary>
        ''' Same subquery pattern, using customer project participants.
        ''' </summary>
        Private Function GetCustomerProjectEmployments(context As Entities, id As Guid) As IQueryable(Of Employment)
            Dim employmentIds = context.KundenprojektteilnehmerSet _
                .Where(Function(s) s.ProjektUID = id) _
                .Select(Function(s) s.BeschäftigungUID)

            Return GetEmployments(context).Where(Function(s) employmentIds.Contains(s.EmploymentUID))
        End Function

        ''' <summary>
        ''' Same subquery pattern, using meeting participants.
        ''' </summary>
        Private Function GetMeetingEmployments(context As Entities, id As Guid) As IQueryable(Of Employment)
            Dim employmentIds = context.TerminTeilnehmerSet _
                .Where(Function(s) s.TerminUID = id) _
                .Select(Function(s) s.BeschäftigungUID)

            Return GetEmployments(context).Where(Function(s) employmentIds.Contains(s.EmploymentUID))
        End Function

        ''' <summary>
        ''' Same as the context overload below, but it owns a read-only context for the duration of
        ''' the call.
        ''' </summary>
        Private Function GetEmployments(query As Expression(Of Func(Of ADR_Beschäftigungen, Boolean))) As List(Of Employment)
            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()

                Return GetEmployments(context, query)
            End Using
        End Function

        ''' <summary>
        ''' Each employment with its employee and the names of its home business and department;
        ''' the query runs when the caller enumerates it.
        ''' </summary>
        Private Function GetEmployments(context As Entities) As IQueryable(Of Employment)
            ' The inner join drops employments that have no matching employee row. Each business,
            ' department and contract lookup takes FirstOrDefault, so a missing row gives Nothing
            ' for names. For hours, the Double? cast lets a missing contract come back as null,
            ' which If turns into 0.
            Return From employment In context.ADR_BeschäftigungenSet
                   Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                   Select New Employment With {
                       .EmploymentUID = employment.BeschäftigungUID,
                       .EmployeeUID = employee.MitarbeiterUID,
                       .EmployeeBirthday = employee.GebDat,
                       .EmployeeFirstName = employee.Vorname,
                       .EmployeeLastName = employee.Name,
                       .EmployeeName = employee.Rufname,
                       .EmployeeShortName = employee.Kürzel,
                       .EmployeeId = employment.BeschäftigungId,
                       .EmployeeColor = employment.Farbe,
                       .EmployeePostcode = employee.PLZ,
                       .EmployeeCity = employee.Ort,
                       .EmployeeStreet = employee.Strasse,
                       .Gender = employee.Geschlecht,
                       .Category = CType(employment.Mitarbeiterkategorie, HumanResourcesEnums.MitarbeiterKategorie),
                       .State = CType(employment.Status, HumanResourcesEnums.Beschäftigungsstatus),
                       .EmploymentStart = employment.Von,
                       .EmploymentEnd = employment.Bis,
                       .IsDeleted = employment.Storno,
                       .CompanyId = employment.FirmaUID,
                       .DefaultBusiness = employment.StammbetriebUID,
                       .BusinessName = context.FST_BetriebeSet.Where(Function(b) b.BetriebUID = employment.StammbetriebUID).Select(Function(b) b.Bezeichnung).FirstOrDefault(),
                       .BusinessShortname = context.FST_BetriebeSet.Where(Function(b) b.BetriebUID = employment.StammbetriebUID).Select(Function(b) b.Kürzel).FirstOrDefault(),
                       .DefaultDepartment = employment.StammabteilungUID,
                       .DepartmentName = context.FST_AbteilungenSet.Where(Function(d) d.AbteilungUID = employment.StammabteilungUID).Select(Function(d) d.Bezeichnung).FirstOrDefault(),
                       .DefaultActivity = employment.StammtätigkeitUID,
                       .DefaultWorkplace = employment.StammarbeitsplatzUID,
                       .WeeklyHoursContract = If(context.ADR_BeschäftigungsvertragsdatenSet.Where(Function(c) c.BeschäftigungUID = employment.BeschäftigungUID).Select(Function(c) CType(c.Wochenstunden, Double?)).FirstOrDefault(), 0),
                       .MonthlyHoursContract = If(context.ADR_BeschäftigungsvertragsdatenSet.Where(Function(c) c.BeschäftigungUID = employment.BeschäftigungUID).Select(Function(c) CType(c.Monatsstunden, Double?)).FirstOrDefault(), 0)}
        End Function

        ''' <summary>
        ''' ids is left as a subquery, so the raw-row filter and the projection run as one query
        ''' against the given context.
        ''' </summary>
        Private Function GetEmployments(context As Entities, query As Expression(Of Func(Of ADR_Beschäftigungen, Boolean))) As List(Of Employment)
            Dim ids = context.ADR_BeschäftigungenSet.Where(query).Select(Function(x) x.BeschäftigungUID)
            Return GetEmployments(context).Where(Function(x) ids.Contains(x.EmploymentUID)).ToList
        End Function

        ''' <summary>
        ''' Uses and leaves open the caller's context. ToDictionary throws if the join yields the
        ''' same employment id twice, for example when two employee rows share a MitarbeiterUID.
        ''' </summary>
        Public Shared Function GetEmploymentData(context As Entities, employmentIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, EmploymentData)
            Return (
                From employment In context.ADR_BeschäftigungenSet
                Join employee In context.ADRSet
                    On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                Where employmentIds.Contains(employment.BeschäftigungUID)
                Select New EmploymentData() With {
                    .Id = employment.BeschäftigungUID,
                    .Color = employment.Farbe,
                    .Name = employee.Rufname
                }).ToDictionary(Function(k) k.Id, Function(v) v)
        End Function

#End Region

    End Class
End Namespace
