' Keeps an in-memory list of pending company inserts, updates and deletions and maps Company
' objects to and from FST_Firmen rows. Add, MarkAsChanged and Delete only fill three pending sets.
' SaveChanges then writes those sets into a context, commits them and empties the sets. The read
' methods combine stored rows with the pending objects, so callers see their uncommitted edits.
' Each save or query uses a fresh context from the factory, and no context is kept between calls.
Imports Models
Imports ExtensionMethods
Imports Lorvator.DataModels
Imports HumanResourcesEnums

Public Class CompanyRepository
    Implements ICompanyRepository

    ''' <summary>
    ''' Called once per save or query. The resulting context is disposed by the Using block around
    ''' it, so no entity tracking survives between calls.
    ''' </summary>
    Private _contextFactory As Func(Of HumanResources.Entities)

    ''' <summary>
    ''' The pending sets hold the caller's own objects, compared by Company's equality. They stay in
    ''' place until a save commits or ClearChanges runs.
    ''' </summary>
    Private _changed As New HashSet(Of Company.Company)
    Private _deleted As New HashSet(Of Company.Company)
    Private _added As New HashSet(Of Company.Company)

    Public Sub New(ByVal contextFactory As Func(Of HumanResources.Entities))
        ' A missing factory fails here at construction, not later at the first save or read.
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
        _contextFactory = contextFactory
    End Sub

    Public Sub Add(company As Company.Company) Implements ICompanyRepository.Add
        If company Is Nothing Then Return
        ' A company added twice is kept once, so one call to SaveNewCompanies inserts it only
        ' once.
        Dim notFound = Not _added.Contains(company)
        If notFound Then _added.Add(company)
    End Sub

    Public Sub Delete(company As Company.Company) Implements ICompanyRepository.Delete
        If company Is Nothing Then Return
        ' Deleting a company that was only added and never saved just drops the pending insert, so
        ' nothing reaches the database for it.
        If _added.Contains(company) Then
            _added.Remove(company)
        Else
            _deleted.Add(company)
        End If
        ' Removing it from the changed set keeps SaveChangedCompanies from writing fields to a row
        ' that is being marked as deleted.
        _changed.Remove(company)
    End Sub

    Public Sub MarkAsChanged(company As Company.Company) Implements ICompanyRepository.MarkAsChanged
        If company Is Nothing Then Return
        ' A company that is also in the added set is skipped in SaveChangedCompanies, because no
        ' stored row matches its UID yet. It is still inserted with its current values by
        ' SaveNewCompanies.
        Dim notFound = Not _changed.Contains(company)
        If notFound Then _changed.Add(company)
    End Sub

    Public Sub ClearChanges() Implements ICompanyRepository.ClearChanges
        ' Discards every pending edit without touching the database. SaveChanges calls this only
        ' after the commit.
        _added.Clear()
        _changed.Clear()
        _deleted.Clear()
    End Sub

    Public Sub SaveChanges() Implements ICompanyRepository.SaveChanges 'hier Context.SaveChanges au0f`fu0fcllen
        Using context = _contextFactory.Invoke
            ' The connection is opened explicitly before any query, so the lookups and the commit
            ' of this save run on one open connection.
            context.Database.Connection.Open()
            SaveChanges(context)
            ' If the commit throws, ClearChanges below is never reached, so the pending sets
            ' survive and the save can be tried again.
            context.SaveChanges()
            ClearChanges()
        End Using
    End Sub

    Public Sub SaveChanges(ByVal context As HumanResources.Entities) 'hier Context.SaveChanges nicht aufrufen
        ' Each step is skipped when its set is empty, which avoids database queries that would
        ' match nothing. The caller has to commit the context afterwards.
        If _changed.Count > 0 Then SaveChangedCompanies(context)
        If _deleted.Count > 0 Then SaveDeletedCompanies(context)
        If _added.Count > 0 Then SaveNewCompanies(context)
    End Sub

    Private Sub SaveChangedCompanies(ByVal context As HumanResources.Entities)
        ' This is a deferred sequence of UIDs. It is used inside the query below, so all matching
        ' rows are fetched in one round trip, not one per company.
        Dim changedCompanyIds = _changed.[Select](Function(c) c.CompanyUID)
        ' ToDictionary throws if two rows share a FirmaUID. The dictionary lets each changed
        ' company find its row without another query.
        Dim companies = context.FST_FirmenSet.Where(Function(x) changedCompanyIds.Contains(x.FirmaUID)).ToDictionary(Function(x) x.FirmaUID, Function(x) x)
        Dim changedCompany As HumanResources.FST_Firmen = Nothing

        For Each company As Company.Company In _changed
            ' A changed company with no stored row is silently skipped, so none of its fields are
            ' written.
            If companies.TryGetValue(company.CompanyUID, changedCompany) Then
                changedCompany.OrganisationUID = company.OrganisationUID
                changedCompany.Bezeichnung = company.Description
                changedCompany.Kürzel = company.Acronym
                changedCompany.Firma = company.CompanyName
                changedCompany.Zusatz = company.Supplement
                changedCompany.Straße = company.Street
                changedCompany.PLZ = company.ZIP
                changedCompany.Ort = company.Town
                changedCompany.Bundesland = company.State
                changedCompany.SortId = company.SortId
                changedCompany.Farbe = company.Color
                changedCompany.Web = company.Web
                changedCompany.Email = company.Email
                changedCompany.Betriebsnummer = company.CompanyNumber
                changedCompany.Steuernummer = company.TaxNumber
                changedCompany.Beraternummer = company.ConsultantNumber
                changedCompany.Mandantennummer = company.ClientNumber
                changedCompany.Kostenträgernummer = company.CostUnitNumber
                changedCompany.Lohnmanager = company.LohnManager
                changedCompany.Storno = company.Storno
                changedCompany.UrlaubsbasisWochentageAnzahl = company.HolidayBaseWeekdaysCount
                changedCompany.UrlaubsbasisUrlaubstageJahr = company.HolidayBaseAnualHolidays
                changedCompany.ZusätzlicheUrlaubstageGdBGrad = company.AdditionalHolidaysDegreeOfDisabilityDegree
                changedCompany.ZusätzlicheUrlaubstageGdBAnzahl = company.AdditionalHolidaysDegreeOfDisabilityDays
                changedCompany.ZusätzlicheUrlaubstageAbAlter1 = company.AdditionalHolidaysAge1
                changedCompany.ZusätzlicheUrlaubstageAbAlter1Anzahl = company.AdditionalHolidaysAge1Days
                changedCompany.ZusätzlicheUrlaubstageAbAlter2 = company.AdditionalHolidaysAge2
                changedCompany.ZusätzlicheUrlaubstageAbAlter2Anzahl = company.AdditionalHolidaysAge2Days
            End If
        Next
    End Sub

    Private Sub SaveDeletedCompanies(ByVal context As HumanResources.Entities)
        ' This is a soft delete: rows are only flagged with Storno and never removed. The
        ' in-memory objects are flagged as well, so they match the stored state.
        For Each employee As Company.Company In _deleted
            employee.Storno = True
        Next
        Dim deletedCompanyIds = _deleted.[Select](Function(c) c.CompanyUID)
        ' Only stored rows are flagged. UIDs that have no row are ignored.
        For Each deletedCompany As HumanResources.FST_Firmen In context.FST_FirmenSet.Where(Function(x) deletedCompanyIds.Contains(x.FirmaUID)).ToList()
            deletedCompany.Storno = True
        Next
    End Sub

    Private Sub SaveNewCompanies(ByVal context As HumanResources.Entities)
        ' The projection is deferred and runs when AddRange enumerates it. FirmaUID comes straight
        ' from CompanyUID, so the caller must have set a UID, because no key is generated here.
        Dim companiesToSave = _added.Select(Function(c) New HumanResources.FST_Firmen With {
                                    .FirmaUID = c.CompanyUID,
                                    .OrganisationUID = c.OrganisationUID,
                                    .Bezeichnung = c.Description,
                                    .Kürzel = c.Acronym,
                                    .Firma = c.CompanyName,
                                    .Zusatz = c.Supplement,
                                    .Straße = c.Street,
                                    .PLZ = c.ZIP,
                                    .Ort = c.Town,
                                    .Bundesland = c.State,
                                    .SortId = c.SortId,
                                    .Farbe = c.Color,
                                    .Web = c.Web,
                                    .Email = c.Email,
                                    .Betriebsnummer = c.CompanyNumber,
                                    .Steuernummer = c.TaxNumber,
                                    .Beraternummer = c.ConsultantNumber,
                                    .Mandantennummer = c.ClientNumber,
                                    .Kostenträgernummer = c.CostUnitNumber,
                                    .Lohnmanager = c.LohnManager,
                                    .Storno = c.Storno,
                                    .UrlaubsbasisWochentageAnzahl = c.HolidayBaseWeekdaysCount,
                                    .UrlaubsbasisUrlaubstageJahr = c.HolidayBaseAnualHolidays,
                                    .ZusätzlicheUrlaubstageGdBGrad = c.AdditionalHolidaysDegreeOfDisabilityDegree,
                                    .ZusätzlicheUrlaubstageGdBAnzahl = c.AdditionalHolidaysDegreeOfDisabilityDays,
                                    .ZusätzlicheUrlaubstageAbAlter1 = c.AdditionalHolidaysAge1,
                                    .ZusätzlicheUrlaubstageAbAlter1Anzahl = c.AdditionalHolidaysAge1Days,
                                    .ZusätzlicheUrlaubstageAbAlter2 = c.AdditionalHolidaysAge2,
                                    .ZusätzlicheUrlaubstageAbAlter2Anzahl = c.AdditionalHolidaysAge2Days
                                       })

        context.FST_FirmenSet.AddRange(companiesToSave)
    End Sub

    Public Function GetCompany(companyUID As Guid) As Company.Company Implements ICompanyRepository.GetCompany
        ' Pending objects come first. For example, a company marked as changed with a new name is
        ' returned as the edited in-memory object, not the stored row. Deleted companies are not
        ' filtered out here.
        Dim company = _changed.Union(_added).Where(Function(x) x.CompanyUID = companyUID).FirstOrDefault
        If company Is Nothing Then
            Using context = _contextFactory.Invoke.SetAsReadOnly
                ' Returns Nothing when neither the pending sets nor the database hold that UID.
                company = GetCompanies(context).FirstOrDefault(Function(x) x.CompanyUID = companyUID)
            End Using
        End If
        Return company
    End Function

    Public Function GetCompanies() As List(Of Company.Company) Implements ICompanyRepository.GetCompanies
        Using context = _contextFactory.Invoke.SetAsReadOnly
            ' The union yields a company only once even when it sits in both the changed and the
            ' added sets.
            Dim changedCompanies = _changed.Union(_added).[Select](Function(x) x)
            Dim changedCompanyUIDs = changedCompanies.[Select](Function(x) x.CompanyUID).Distinct().ToList()
            ' Stored rows whose UID has a pending object are replaced by that object. Example:
            ' stored A and B, changed B' with B's UID, and added C give A, B', C, with the stored
            ' ones first.
            GetCompanies = GetCompanies(context).Where(Function(c) Not changedCompanyUIDs.Contains(c.CompanyUID)).ToList.Union(changedCompanies).ToList()
        End Using
    End Function

    ''' <summary>
    ''' The query is returned unexecuted, so callers' filters such as FirstOrDefault run in the
    ''' database. The field mapping is the reverse of the one in SaveNewCompanies, so a field added
    ''' to one must be added to both, and to SaveChangedCompanies as well.
    ''' </summary>
    Private Function GetCompanies(ByVal context As HumanResources.Entities) As IQueryable(Of Company.Company)
        Return context.FST_FirmenSet.[Select](Function(c) New Company.Company With {
                                                  .CompanyUID = c.FirmaUID,
                                                  .OrganisationUID = c.OrganisationUID,
                                                  .Description = c.Bezeichnung,
                                                  .Acronym = c.Kürzel,
                                                  .CompanyName = c.Firma,
                                                  .Supplement = c.Zusatz,
                                                  .Street = c.Straße,
                                                  .ZIP = c.PLZ,
                                                  .Town = c.Ort,
                                                  .State = c.Bundesland,
                                                  .SortId = c.SortId,
                                                  .Color = c.Farbe,
                                                  .Web = c.Web,
                                                  .Email = c.Email,
                                                  .CompanyNumber = c.Betriebsnummer,
                                                  .TaxNumber = c.Steuernummer,
                                                  .ConsultantNumber = c.Beraternummer,
                                                  .ClientNumber = c.Mandantennummer,
                                                  .CostUnitNumber = c.Kostenträgernummer,
                                                  .LohnManager = c.Lohnmanager,
                                                  .Storno = c.Storno,
                                                  .HolidayBaseWeekdaysCount = c.UrlaubsbasisWochentageAnzahl,
                                                  .HolidayBaseAnualHolidays = c.UrlaubsbasisUrlaubstageJahr,
                                                  .AdditionalHolidaysDegreeOfDisabilityDegree = c.ZusätzlicheUrlaubstageGdBGrad,
                                                  .AdditionalHolidaysDegreeOfDisabilityDays = c.ZusätzlicheUrlaubstageGdBAnzahl,
                                                  .AdditionalHolidaysAge1 = c.ZusätzlicheUrlaubstageAbAlter1,
                                                  .AdditionalHolidaysAge1Days = c.ZusätzlicheUrlaubstageAbAlter1Anzahl,
                                                  .AdditionalHolidaysAge2 = c.ZusätzlicheUrlaubstageAbAlter2,
                                                  .AdditionalHolidaysAge2Days = c.ZusätzlicheUrlaubstageAbAlter2Anzahl
                                                  })

    End Function
End Class
