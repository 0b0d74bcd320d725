' Keeps pending employee inserts, updates and deletions in memory and writes them to the ADR table
' through Entity Framework as one unit of work. Add, Delete and MarkAsChanged only record objects
' or keys in three sets. SaveChanges creates a context, applies updates, deletions and inserts in
' that order, commits, and then empties the sets. Reads look at pending changed or added objects
' first, so callers see unsaved edits, and otherwise project ADR rows into Employee objects. The
' field mapping is written out three times (update, insert, read) and must be kept in step.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels
Imports HumanResourcesEnums
Imports Models.EmployeesAdministration
Imports ViewModels

Public Class EmployeeRepository
    Implements Models.EmployeesAdministration.Employee.IEmployeeRepository

    ''' <summary>
    ''' Invoked once per save or read; each context it returns is disposed by a Using block, so no
    ''' context outlives a single call.
    ''' </summary>
    Private _contextFactory As Func(Of HumanResources.Entities)

    ''' <summary>
    ''' Membership in the changed and added sets uses the Employee type's own equality, so whether
    ''' two instances with the same EmployeeUID count as duplicates depends on that type.
    ''' </summary>
    Private _changed As HashSet(Of Employee.Employee) = New HashSet(Of Employee.Employee)
    ''' <summary>
    ''' Only keys are kept for deletions, because SaveDeletedEmployees needs nothing but the key to
    ''' delete a row.
    ''' </summary>
    Private _deleted As HashSet(Of Guid) = New HashSet(Of Guid)
    Private _added As HashSet(Of Employee.Employee) = New HashSet(Of Employee.Employee)

    Public Sub New(contextFactory As Func(Of HumanResources.Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' A null employee is ignored, and adding the same object twice leaves a single pending insert.
    ''' </summary>
    Public Sub Add(employee As Employee.Employee) Implements Employee.IEmployeeRepository.Add
        If employee Is Nothing Then Return
        If Not _added.Contains(employee) Then
            _added.Add(employee)
        End If
    End Sub

    Public Sub Delete(employee As Employee.Employee) Implements Employee.IEmployeeRepository.Delete
        If employee Is Nothing Then Return
        ' An object that was added but never saved is simply dropped from the insert set, so no
        ' DELETE is sent for a row that was never written.
        If _added.Contains(employee) Then
            _added.Remove(employee)
        Else
            _deleted.Add(employee.EmployeeUID)
        End If
        ' Removing it from the changed set keeps SaveChangedEmployees from updating a row that is
        ' being deleted.
        _changed.Remove(employee)
    End Sub

    Public Sub MarkAsChanged(employee As Employee.Employee) Implements Employee.IEmployeeRepository.MarkAsChanged
        If employee Is Nothing Then Return
        If Not _changed.Contains(employee) Then
            _changed.Add(employee)
        End If
    End Sub

    ''' <summary>
    ''' Discards pending work without touching the database; SaveChanges calls it only after the
    ''' commit succeeds.
    ''' </summary>
    Public Sub ClearChanges() Implements Employee.IEmployeeRepository.ClearChanges
        _added.Clear()
        _changed.Clear()
        _deleted.Clear()
    End Sub

    Public Sub SaveChanges() Implements Employee.IEmployeeRepository.SaveChanges
        Using context = _contextFactory.Invoke
            ' Opening the connection explicitly keeps it open for the context's lifetime, so the
            ' lookup query in SaveChangedEmployees and the final commit share one connection.
            context.Database.Connection.Open()
            SaveChanges(context)
            ' Nothing reaches the database until this call; if it throws, ClearChanges is skipped
            ' and the pending sets stay intact for another attempt.
            context.SaveChanges()
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' This overload only stages changes into a caller-supplied context; it neither commits nor
    ''' clears, so the caller must call context.SaveChanges and then ClearChanges.
    ''' </summary>
    Public Sub SaveChanges(context As HumanResources.Entities)

        ' Update
        If _changed.Count > 0 Then SaveChangedEmployees(context)

        ' Delete
        If _deleted.Count > 0 Then SaveDeletedEmployees(context)

        ' Insert
        If _added.Count > 0 Then SaveNewEmployees(context)

    End Sub

    Private Sub SaveChangedEmployees(context As HumanResources.Entities)

        ' changedIds is an in-memory sequence, so the Contains below becomes a key list in the
        ' query, and one round trip loads every affected row keyed by MitarbeiterUID.
        Dim changedIds = From x In _changed Select x.EmployeeUID
        Dim changedDbEntries = context.ADRSet.
            Where(Function(x) changedIds.Contains(x.MitarbeiterUID)).
            ToDictionary(Function(x) x.MitarbeiterUID, Function(x) x)

        Dim dbEntry As HumanResources.ADR = Nothing

        For Each e In _changed
            ' Employees whose row no longer exists are skipped without error.
            If changedDbEntries.TryGetValue(e.EmployeeUID, dbEntry) = False Then Continue For

            dbEntry.SuchcodePräfix = e.SearchCodePrefix
            dbEntry.Suchcode = e.SearchCode
            dbEntry.Name = e.FamilyName
            dbEntry.Vorname = e.FirstName
            dbEntry.Rufname = e.Nickname
            dbEntry.Kürzel = e.Acronym
            dbEntry.GebDat = e.DateOfBirth
            ' Gender is stored as a boolean: True only for Geschlecht.m and False for every other
            ' value; GetEmployees maps False back to Geschlecht.f.
            dbEntry.Geschlecht = e.Gender = Geschlecht.m
            dbEntry.VOSA = e.NamePrefix
            dbEntry.NAZU = e.NameAffix
            dbEntry.TITEL = e.Title
            dbEntry.LDKZ = e.CountryIndicator
            dbEntry.ADRZU = e.AddressSupplement
            dbEntry.GBNA = e.BirthName
            dbEntry.GBVOSA = e.BirthNamePrefix
            dbEntry.GBNAZU = e.BirthNameAffix
            dbEntry.GBOT = e.Birthplace
            dbEntry.GBLD = e.NativeCountryIndicator
            dbEntry.VSNR = e.SocialSecurityNumber
            dbEntry.EUVSNR = e.EuropeanSocialSecurityNumber
            dbEntry.LohnManagerAustausch = e.LohnManagerExchange
            dbEntry.Notiz = e.Note
            dbEntry.SichtbarkeitFirmaUID = e.VisibilityFirmUID
            dbEntry.SichtbarkeitBetriebUID = e.VisibilityCompanyUID
            dbEntry.SichtbarkeitAbteilungUID = e.VisibilityDepartmentUID
            dbEntry.Storno = e.Storno
            dbEntry.StimmeUID = e.VoiceUID
            dbEntry.SteuerId = e.TaxId
            dbEntry.Ausweisnummer = e.IdentificationCardNumber
            ' The salutation enum is stored as its integer value and cast back to AnredeEnum when
            ' read.
            dbEntry.Anrede = CInt(e.Salutation)

        Next

    End Sub

    Private Sub SaveDeletedEmployees(context As HumanResources.Entities)

        ' Stub entities carrying only the key are attached in the Deleted state, so Entity
        ' Framework issues a DELETE by key without loading the row first.
        For Each dbEntry In _deleted.Select(Function(d) New HumanResources.ADR With {.MitarbeiterUID = d})
            context.Entry(dbEntry).State = EntityState.Deleted
        Next

    End Sub

    Private Sub SaveNewEmployees(context As HumanResources.Entities)

        ' The Select is lazy and runs when AddRange enumerates it. Wahlgeschlecht is set to 0 only
        ' here; the update path never assigns it, so existing rows keep their stored value.
        Dim dbEntries = _added.Select(Function(e) New HumanResources.ADR With {
                                   .MitarbeiterUID = e.EmployeeUID,
                                   .SuchcodePräfix = e.SearchCodePrefix,
                                   .Suchcode = e.SearchCode,
                                   .Name = e.FamilyName,
                                   .Vorname = e.FirstName,
                                   .Rufname = e.Nickname,
                                   .Kürzel = e.Acronym,
                                   .GebDat = e.DateOfBirth,
                                   .Geschlecht = e.Gender = Geschlecht.m,
                                   .VOSA = e.NamePrefix,
                                   .NAZU = e.NameAffix,
                                   .TITEL = e.Title,
                                   .LDKZ = e.CountryIndicator,
                                   .ADRZU = e.AddressSupplement,
                                   .GBNA = e.BirthName,
                                   .GBVOSA = e.BirthNamePrefix,
                                   .GBNAZU = e.BirthNameAffix,
                                   .GBOT = e.Birthplace,
                                   .GBLD = e.NativeCountryIndicator,
                                   .VSNR = e.SocialSecurityNumber,
                                   .EUVSNR = e.EuropeanSocialSecurityNumber,
                                   .LohnManagerAustausch = e.LohnManagerExchange,
                                   .Notiz = e.Note,
                                   .SichtbarkeitFirmaUID = e.VisibilityFirmUID,
                                   .SichtbarkeitBetriebUID = e.VisibilityCompanyUID,
                                   .SichtbarkeitAbteilungUID = e.VisibilityDepartmentUID,
                                   .Storno = e.Storno,
                                   .StimmeUID = e.VoiceUID,
                                   .SteuerId = e.TaxId,
                                   .Ausweisnummer = e.IdentificationCardNumber,
                                   .Anrede = CInt(e.Salutation),
                                   .Wahlgeschlecht = 0
        })

        context.ADRSet.AddRange(dbEntries)

    End Sub

    Public Function GetEmployee(employeeUID As Guid) As Employee.Employee _
        Implements Employee.IEmployeeRepository.GetEmployee

        ' Pending changed or added objects win over the database, so a caller gets back the same
        ' instance it is editing.
        Dim result = _changed.Union(_added).FirstOrDefault(Function(x) x.EmployeeUID = employeeUID)
        If result Is Nothing Then
            ' FirstOrDefault runs the query inside the Using block, before the context is
            ' disposed.
            Using context = _contextFactory.Invoke.SetAsReadOnly
                result = GetEmployees(context).
                    FirstOrDefault(Function(x) x.EmployeeUID = employeeUID)
            End Using
        End If
        Return result

    End Function

    Public Function GetEmployeeByEmploymentId(employmentId As Guid) As Employee.Employee _
        Implements Employee.IEmployeeRepository.GetEmployeeByEmploymentId
        Using context = _contextFactory.Invoke.SetAsReadOnly
            ' Find looks up the employment by primary key; when there is no employment, the
            ' null-conditional yields no value and the method returns Nothing.
            Dim employeeUID = context.ADR_BeschäftigungenSet.Find(employmentId)?.MitarbeiterUID
            If employeeUID.HasValue = False Then Return Nothing
            ' Pending objects are checked the same way GetEmployee checks them, but only after the
            ' employment lookup has produced a key.
            Dim result = _changed.Union(_added).FirstOrDefault(Function(x) x.EmployeeUID = employeeUID.Value)
            If result Is Nothing Then
                result = GetEmployees(context).
                FirstOrDefault(Function(x) x.EmployeeUID = employeeUID.Value)
            End If

            Return result
        End Using
    End Function

    ''' <summary>
    ''' Returns an unexecuted IQueryable, so the projection is translated to SQL and runs only when
    ''' enumerated; callers must consume it while the context is still alive. For example, a row
    ''' with Geschlecht True becomes Gender = Geschlecht.m.
    ''' </summary>
    Private Function GetEmployees(context As HumanResources.Entities) As IQueryable(Of Employee.Employee)

        Return From e In context.ADRSet
               Select New Employee.Employee With {
                   .EmployeeUID = e.MitarbeiterUID,
                   .SearchCodePrefix = e.SuchcodePräfix,
                   .SearchCode = e.Suchcode,
                   .FamilyName = e.Name,
                   .FirstName = e.Vorname,
                   .Nickname = e.Rufname,
                   .Acronym = e.Kürzel,
                   .DateOfBirth = e.GebDat,
                   .Gender = If(e.Geschlecht, Geschlecht.m, Geschlecht.f),
                   .NamePrefix = e.VOSA,
                   .NameAffix = e.NAZU,
                   .Title = e.TITEL,
                   .CountryIndicator = e.LDKZ,
                   .AddressSupplement = e.ADRZU,
                   .BirthName = e.GBNA,
                   .BirthNamePrefix = e.GBVOSA,
                   .BirthNameAffix = e.GBNAZU,
                   .Birthplace = e.GBOT,
                   .NativeCountryIndicator = e.GBLD,
                   .SocialSecurityNumber = e.VSNR,
                   .EuropeanSocialSecurityNumber = e.EUVSNR,
                   .LohnManagerExchange = e.LohnManagerAustausch,
                   .Note = e.Notiz,
                   .VisibilityFirmUID = e.SichtbarkeitFirmaUID,
                   .VisibilityCompanyUID = e.SichtbarkeitBetriebUID,
                   .VisibilityDepartmentUID = e.SichtbarkeitAbteilungUID,
                   .Storno = e.Storno,
                   .VoiceUID = e.StimmeUID,
                   .TaxId = e.SteuerId,
                   .IdentificationCardNumber = e.Ausweisnummer,
                   .Salutation = CType(e.Anrede, AnredeEnum)
                                               }

    End Function

End Class
