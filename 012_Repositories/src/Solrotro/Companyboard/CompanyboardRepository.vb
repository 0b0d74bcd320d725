Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Solrotro.Companyboard

Namespace Solrotro.Companyboard

    ''' <summary>
    ''' The company board: the current employments with their home business and department, their
    ''' teams and default contacts, and an employment's contact ways and addresses in detail.
    ''' </summary>
    <RepositoryComponent>
    Public Class CompanyboardRepository
        Implements ICompanyboardRepository

        ''' <summary>
        ''' Each call creates and disposes its own context.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Employments whose period holds today. Businesses, departments and teams narrow the list
        ''' when the filter sends them (Nothing sends no filter); contacts above the filter's
        ''' visibility are not shown. An employment is a favorite when the filter's employment has
        ''' it among its favorites.
        ''' </summary>
        Public Function GetEmploymentsList(filter As CompanyBoardFilter) As IEnumerable(Of ListEmployment) Implements ICompanyboardRepository.GetEmploymentsList
            ' A missing filter throws, whereas a Nothing list inside the filter only lifts that
            ' restriction.
            If filter Is Nothing Then Throw New ArgumentNullException(NameOf(filter))
            Dim today = Date.Today
            ' Each flag is True when its list is Nothing, and then that condition passes for every
            ' employment. An empty list is not Nothing: Teams = {} matches no employment, while
            ' Teams = Nothing matches all of them.
            Dim anyBusiness = filter.Businesses Is Nothing, anyDepartment = filter.Departments Is Nothing, anyTeam = filter.Teams Is Nothing
            ' Nothing lists become empty lists, so each Contains in the query always has a list;
            ' the flags decide whether the list matters.
            Dim businesses = If(filter.Businesses, {}).ToList, departments = If(filter.Departments, {}).ToList, teams = If(filter.Teams, {}).ToList
            ' The enum is taken as an Integer for the numeric comparison with each contact way's
            ' visibility level.
            Dim visibility As Integer = filter.Visibility
            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()
                ' Opening the connection by hand keeps one connection open for all the queries of
                ' this call until the context is disposed.
                context.Database.Connection.Open()
                ' Open ends of Von and Bis count as valid, and today's date itself is inside the
                ' period. A team filter keeps an employment that has at least one assignment to a
                ' listed team. Person, business and department are left joins, so an employment
                ' without them is still listed.
                Dim employments = (From e In context.ADR_BeschäftigungenSet
                                   Where (Not e.Von.HasValue OrElse e.Von.Value <= today) AndAlso (Not e.Bis.HasValue OrElse e.Bis.Value >= today) AndAlso
                                         (anyBusiness OrElse businesses.Contains(e.StammbetriebUID)) AndAlso
                                         (anyDepartment OrElse departments.Contains(e.StammabteilungUID)) AndAlso
                                         (anyTeam OrElse context.ADR_TeamZuordnungenSet.Any(Function(t) t.BeschäftigungUID = e.BeschäftigungUID AndAlso teams.Contains(t.TeamUID)))
                                   From person In context.ADRSet.Where(Function(p) p.MitarbeiterUID = e.MitarbeiterUID).DefaultIfEmpty()
                                   From business In context.FST_BetriebeSet.Where(Function(b) b.BetriebUID = e.StammbetriebUID).DefaultIfEmpty()
                                   From department In context.FST_AbteilungenSet.Where(Function(d) d.AbteilungUID = e.StammabteilungUID).DefaultIfEmpty()
                                   Select New ListEmployment With {
                                       .EmploymentId = e.BeschäftigungUID, .EmployeeId = e.MitarbeiterUID,
                                       .Name = person.Vorname & " " & person.Name, .EmploymentDescription = e.Bezeichnung,
                                       .Color = e.Farbe, .SortPrefix = e.SortPrefix, .SortId = e.SortId,
                                       .BusinessId = e.StammbetriebUID, .BusinessName = business.Bezeichnung,
                                       .DepartmentId = e.StammabteilungUID, .DepartmentName = department.Bezeichnung}).ToList()

                Dim employmentIds = employments.Select(Function(e) e.EmploymentId).ToList
                ' Distinct, because one employee can hold several listed employments, and contact
                ' ways belong to the employee.
                Dim employeeIds = employments.Select(Function(e) e.EmployeeId).Distinct.ToList
                ' One query fetches the team memberships of all listed employments, grouped by
                ' employment in memory. The lookup yields an empty sequence for an employment
                ' without teams.
                Dim memberships = context.ADR_TeamZuordnungenSet.Where(Function(t) employmentIds.Contains(t.BeschäftigungUID)).
                    Select(Function(t) New With {t.BeschäftigungUID, t.TeamUID}).ToList().ToLookup(Function(t) t.BeschäftigungUID, Function(t) t.TeamUID)
                ' Only default contact ways of the employees, up to the visibility level, in one
                ' query keyed by employee.
                Dim contacts = context.KontaktwegeSet.Where(Function(c) c.LinkTyp = KontaktLinkTypen.Mitarbeiter AndAlso employeeIds.Contains(c.LinkUID) AndAlso
                                                                c.IstStandard AndAlso c.Sichtbarkeitslevel <= visibility).ToList().ToLookup(Function(c) c.LinkUID)
                ' The favorites of the filter's own employment. Their LinkUID values are compared
                ' with employment keys.
                Dim favorites = New HashSet(Of Guid)(context.ADR_FavoritenSet.Where(Function(f) f.BeschäftigungUID = filter.EmploymentId).Select(Function(f) f.LinkUID).ToList())

                For Each employment In employments
                    ' Teams holds every team of the employment, not only those in the filter.
                    employment.Teams = memberships(employment.EmploymentId).ToList
                    employment.IsFavorite = favorites.Contains(employment.EmploymentId)
                    Dim own = contacts(employment.EmployeeId)
                    ' The first default of each kind, in the order the store returned it, or
                    ' Nothing when the employee has none of that kind.
                    employment.DefaultLocalContact = own.FirstOrDefault(Function(c) c.Typ = KontaktTypen.FestGeschäftlich)?.Wert
                    ' Either a business mobile or a private mobile number, whichever comes first.
                    employment.DefaultMobileContact = own.FirstOrDefault(Function(c) c.Typ = KontaktTypen.MobilGeschäftlich OrElse c.Typ = KontaktTypen.Mobil)?.Wert
                    employment.DefaultMailContact = own.FirstOrDefault(Function(c) c.Typ = KontaktTypen.Mail)?.Wert
                Next
                Return employments
            End Using
        End Function

        ''' <summary>
        ''' The employment with the employee's contact ways and addresses that are valid today and
        ''' not above the given visibility.
        ''' </summary>
        Public Function GetEmploymentDetail(employment As ListEmployment, visibility As Sichtbarkeitslevel) As DetailEmployment Implements ICompanyboardRepository.GetEmploymentDetail
            ' Nothing yields Nothing rather than an exception.
            If employment Is Nothing Then Return Nothing
            ' The enum is taken as an Integer, and the employee key as a plain local, for use
            ' inside the queries.
            Dim today = Date.Today, level As Integer = visibility, employeeId = employment.EmployeeId
            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()
                context.Database.Connection.Open()
                ' Contact ways and addresses hang on the employee, so every employment of one
                ' employee shows the same ones. Unlike the list, this includes non-default contact
                ' ways. Open validity ends count as valid, and today's date is inside.
                Return New DetailEmployment(employment) With {
                    .ContactWays = context.KontaktwegeSet.Where(Function(c) c.LinkTyp = KontaktLinkTypen.Mitarbeiter AndAlso c.LinkUID = employeeId AndAlso c.Sichtbarkeitslevel <= level AndAlso
                                                                    (Not c.GültigVon.HasValue OrElse c.GültigVon.Value <= today) AndAlso (Not c.GültigBis.HasValue OrElse c.GültigBis.Value >= today)).
                        Select(Function(c) New ContactWay With {.ContactWayId = c.KontaktwegUID, .Name = c.Bezeichnung, .Value = c.Wert, .Type = CType(c.Typ, KontaktTypen)}).ToList(),
                    .Addresses = context.AdressenSet.Where(Function(a) a.LinkTyp = AdressLinkTypen.Mitarbeiter AndAlso a.LinkUID = employeeId AndAlso a.Sichtbarkeitslevel <= level AndAlso
                                                               (Not a.GültigVon.HasValue OrElse a.GültigVon.Value <= today) AndAlso (Not a.GültigBis.HasValue OrElse a.GültigBis.Value >= today)).
                        Select(Function(a) New Address With {.AddressId = a.AdressUID, .Street = a.Strasse, .Addition = a.Zusatz, .Postcode = a.PLZ, .Place = a.Ort, .CountryCode = CType(a.Land, Ländercodes)}).ToList()}
            End Using
        End Function

    End Class

End Namespace
