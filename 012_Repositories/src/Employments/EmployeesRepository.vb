' Keeps pending inserts, edits and deletions of Employee objects in memory and writes them to the
' ADR table through an Entities context created for each database access. Reads merge the database
' with the pending sets. GetItem prefers pending objects over a query. GetItems drops changed or
' deleted rows from the database result and appends the matching in-memory changed and new
' employees. SaveChanges applies edits, deletions and inserts in that order, commits, and only
' then clears the sets; ClearChanges alone discards them.
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.Employments
Imports Models.Repositories

Namespace Employments
  Public Class EmployeesRepository
    Implements IGenericRepository(Of Employee)

    ''' <summary>
    ''' Invoked on every database access, and each context is disposed before the call returns, so
    ''' no context is held between calls.
    ''' </summary>
    Private ReadOnly _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Employees edited after loading; they are written field by field onto existing rows at save
    ''' time.
    ''' </summary>
    Private ReadOnly _changedEmployees As New HashSet(Of Employee)
    ''' <summary>
    ''' Holds only ids, because removing a row needs nothing else; reads use it to hide rows that
    ''' are still in the database.
    ''' </summary>
    Private ReadOnly _deletedEmployees As New HashSet(Of Guid)
    ''' <summary>
    ''' Employees with no row yet; Delete can drop them again without the database ever seeing them.
    ''' </summary>
    Private ReadOnly _newEmployees As New HashSet(Of Employee)

    Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
      _contextFactory = contextFactory
    End Sub


    Public Sub Add(item As Employee) Implements IGenericRepository(Of Employee).Add
      ' A null item is ignored silently here, unlike in the constructor, and adding the same item
      ' twice queues a single insert.
      If item Is Nothing OrElse _newEmployees.Contains(item) Then Return
      _newEmployees.Add(item)
    End Sub

    Public Sub Delete(item As Employee) Implements IGenericRepository(Of Employee).Delete
      If item Is Nothing OrElse _deletedEmployees.Contains(item.EmployeeUID) Then Return
      ' An item still pending as new has no row, so deleting it only cancels the insert; any other
      ' item has its id queued for removal.
      If _newEmployees.Contains(item) Then
        _newEmployees.Remove(item)
      Else
        _deletedEmployees.Add(item.EmployeeUID)
      End If
      ' Drops pending edits so SaveChangedEmployees does not update a row that is being removed.
      _changedEmployees.Remove(item)
    End Sub

    Public Sub MarkAsChanged(item As Employee) Implements IGenericRepository(Of Employee).MarkAsChanged
      ' New items are skipped because SaveNewEmployees writes every mapped field anyway.
      If item Is Nothing OrElse _changedEmployees.Contains(item) OrElse _newEmployees.Contains(item) Then Return
      _changedEmployees.Add(item)
    End Sub

    Public Function GetItem(id As Guid) As Employee Implements IGenericRepository(Of Employee).GetItem
      ' Pending objects win over the database so callers see unsaved edits; an id queued for
      ' deletion returns Nothing without any query.
      Dim employee = _changedEmployees.FirstOrDefault(Function(x) x.EmployeeUID = id)
      If employee Is Nothing Then employee = _newEmployees.FirstOrDefault(Function(x) x.EmployeeUID = id)
      If employee Is Nothing AndAlso Not _deletedEmployees.Contains(id) Then
        Using context = _contextFactory.Invoke()
          ' Returns a freshly projected Employee that no context tracks, so edits to it are only
          ' saved after MarkAsChanged.
          employee = GetEmployees(context).FirstOrDefault(Function(x) x.EmployeeUID = id)
        End Using
      End If
      Return employee
    End Function

    Public Function GetItems(query As IQuery(Of Employee)) As IEnumerable(Of Employee) Implements IGenericRepository(Of Employee).GetItems
      If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

      Using context = _contextFactory.Invoke()
        ' Fast path: with nothing pending, the whole filter runs against the database.
        If _changedEmployees.Count = 0 AndAlso _deletedEmployees.Count = 0 AndAlso _newEmployees.Count = 0 Then
          Dim query_ = GetEmployees(context)
          ' ToList materialises the rows inside the Using block, before the context is disposed.
          Return query_.Where(query.AsExpression()).ToList()
        Else
          Return GetEmployeesWithCache(context, query)
        End If
      End Using
    End Function

    Private Function GetEmployeesWithCache(context As Entities, query As IQuery(Of Employee)) As IEnumerable(Of Employee)
      ' For example, with rows A, B and C in the database, B changed and C deleted, a query
      ' matching everything returns A from the database, then the in-memory B and any new
      ' employees.
      Dim ids = _changedEmployees.Select(Function(x) x.EmployeeUID).Union(_deletedEmployees)
      Dim query_ = GetEmployees(context)

      Dim employees = query_.Where(Function(x) Not ids.Contains(x.EmployeeUID)).Where(query.AsExpression())
      ' Evaluates the same expression in memory through AsQueryable, so pending objects are
      ' filtered by the same criteria as the database rows.
      Dim cached = _changedEmployees.Union(_newEmployees).AsQueryable().Where(query.AsExpression())
      ' Database rows come first in the result, followed by the cached objects.
      Dim result = employees.ToList()
      result.AddRange(cached)
      Return result
    End Function

    Private Function GetEmployees(context As Entities) As IQueryable(Of Employee)
      ' True in Geschlecht maps to Weiblich and false to Männlich; both save helpers store the
      ' inverse comparison.
      Return context.ADRSet.Select(
          Function(y) New Employee() With {
                .AddressAddition = y.ADRZU,
                .Birthday = y.GebDat,
                .Birthname = y.GBNA,
                .BirthnamePrefix = y.GBVOSA,
                .BirthnameSuffix = y.GBNAZU,
                .City = y.Ort,
                .CountryCode = y.LDKZ,
                .CountryOfBirth = y.GBLD,
                .Email = y.Email,
                .Email2 = y.Email2,
                .EmployeeId = y.Suchcode,
                .EmployeeIdPrefix = y.SuchcodePräfix,
                .EmployeeUID = y.MitarbeiterUID,
                .ExchangeDataWithLohnManager = y.LohnManagerAustausch,
                .FirstName = y.Vorname,
                .Gender = If(y.Geschlecht, HumanResourcesEnums.Geschlecht.Weiblich, HumanResourcesEnums.Geschlecht.Männlich),
                .InsuranceNumber = y.VSNR,
                .InsuranceNumberEU = y.EUVSNR,
                .LastName = y.Name,
                .NamePrefix = y.VOSA,
                .NameSuffix = y.NAZU,
                .Nickname = y.Rufname,
                .OWAName = y.OWAAnmeldename,
                .OWAPassword = y.OWAPasswort,
                .PlaceOfBirth = y.GBOT,
                .PostCode = y.PLZ,
                .SendPlanToEmail = y.PlanEmail,
                .SendPlanToSMS = y.PlanSMS,
                .Shortname = y.Kürzel,
                .SMS = y.SMS,
                .Street = y.Strasse,
                .Telefone = y.Telefon,
                .Telefone2 = y.Telefon2,
                .Telefone3 = y.Telefon3,
                .Title = y.TITEL
            }
        )
    End Function

    Public Sub ClearChanges() Implements IGenericRepository(Of Employee).ClearChanges
      _changedEmployees.Clear()
      _deletedEmployees.Clear()
      _newEmployees.Clear()
    End Sub

    Public Sub SaveChanges() Implements IGenericRepository(Of Employee).SaveChanges
      ' When nothing is pending, no context is created at all.
      If _changedEmployees.Count = 0 AndAlso _deletedEmployees.Count = 0 AndAlso _newEmployees.Count = 0 Then Return
      Using context = _contextFactory.Invoke()
        context.Database.Connection.Open()
        SaveChanges(context)
        context.SaveChanges()
        ' The sets are cleared only after the commit returns, so if context.SaveChanges throws,
        ' the pending state is kept.
        ClearChanges()
      End Using
    End Sub

    ''' <summary>
    ''' Applies the pending changes to a context the caller owns, without committing and without
    ''' clearing; after committing, the caller must call ClearChanges itself.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
      If _changedEmployees.Count > 0 Then SaveChangedEmployees(context)
      If _deletedEmployees.Count > 0 Then SaveDeletedEmployees(context)
      If _newEmployees.Count > 0 Then SaveNewEmployees(context)
    End Sub

    Private Sub SaveChangedEmployees(context As Entities)
      Dim employeeIds = _changedEmployees.Select(Function(x) x.EmployeeUID)
      ' Loads all target rows in a single query, keyed by id, so the loop below needs no further
      ' queries.
      Dim employees = context.ADRSet.Where(Function(x) employeeIds.Contains(x.MitarbeiterUID)).ToDictionary(Function(x) x.MitarbeiterUID, Function(x) x)
      Dim employee As ADR = Nothing
      For Each changedEmployee In _changedEmployees
        ' A changed employee whose row no longer exists is skipped without error.
        If employees.TryGetValue(changedEmployee.EmployeeUID, employee) Then
          ' MitarbeiterUID and Wahlgeschlecht are left as stored; every other mapped field is
          ' overwritten.
          With employee
            .ADRZU = changedEmployee.AddressAddition
            .Email = changedEmployee.Email
            .Email2 = changedEmployee.Email2
            .EUVSNR = changedEmployee.InsuranceNumberEU
            .GBLD = changedEmployee.CountryOfBirth
            .GBNA = changedEmployee.Birthname
            .GBNAZU = changedEmployee.BirthnameSuffix
            .GBOT = changedEmployee.PlaceOfBirth
            .GBVOSA = changedEmployee.BirthnamePrefix
            .GebDat = changedEmployee.Birthday
            .Geschlecht = (changedEmployee.Gender = HumanResourcesEnums.Geschlecht.Weiblich)
            .Kürzel = changedEmployee.Shortname
            .LDKZ = changedEmployee.CountryCode
            .Name = changedEmployee.LastName
            .NAZU = changedEmployee.NameSuffix
            .Ort = changedEmployee.City
            .OWAAnmeldename = changedEmployee.OWAName
            .OWAPasswort = changedEmployee.OWAPassword
            .PlanEmail = changedEmployee.SendPlanToEmail
            .PlanSMS = changedEmployee.SendPlanToSMS
            .PLZ = changedEmployee.PostCode
            .Rufname = changedEmployee.Nickname
            .SMS = changedEmployee.SMS
            .Strasse = changedEmployee.Street
            .Suchcode = changedEmployee.EmployeeId
            .SuchcodePräfix = changedEmployee.EmployeeIdPrefix
            .Telefon = changedEmployee.Telefone
            .Telefon2 = changedEmployee.Telefone2
            .Telefon3 = changedEmployee.Telefone3
            .TITEL = changedEmployee.Title
            .Vorname = changedEmployee.FirstName
            .VOSA = changedEmployee.NamePrefix
            .VSNR = changedEmployee.InsuranceNumber
          End With
        End If
      Next
    End Sub

    Private Sub SaveDeletedEmployees(context As Entities)
      ' Loads the matching rows before removing them; queued ids that have no row are simply
      ' ignored.
      context.ADRSet.RemoveRange(context.ADRSet.Where(Function(x) _deletedEmployees.Contains(x.MitarbeiterUID)).ToList())
    End Sub

    Private Sub SaveNewEmployees(context As Entities)
      ' The Select is lazy and runs when AddRange enumerates it, building one ADR per pending
      ' employee with Wahlgeschlecht set to 0.
      Dim employees = _newEmployees.Select(
          Function(employee) _
              New ADR() With {
                  .MitarbeiterUID = employee.EmployeeUID,
                  .ADRZU = employee.AddressAddition,
                  .Email = employee.Email,
                  .Email2 = employee.Email2,
                  .EUVSNR = employee.InsuranceNumberEU,
                  .GBLD = employee.CountryOfBirth,
                  .GBNA = employee.Birthname,
                  .GBNAZU = employee.BirthnameSuffix,
                  .GBOT = employee.PlaceOfBirth,
                  .GBVOSA = employee.BirthnamePrefix,
                  .GebDat = employee.Birthday,
                  .Geschlecht = (employee.Gender = HumanResourcesEnums.Geschlecht.Weiblich),
                  .Kürzel = employee.Shortname,
                  .LDKZ = employee.CountryCode,
                  .Name = employee.LastName,
                  .NAZU = employee.NameSuffix,
                  .Ort = employee.City,
                  .OWAAnmeldename = employee.OWAName,
                  .OWAPasswort = employee.OWAPassword,
                  .PlanEmail = employee.SendPlanToEmail,
                  .PlanSMS = employee.SendPlanToSMS,
                  .PLZ = employee.PostCode,
                  .Rufname = employee.Nickname,
                  .SMS = employee.SMS,
                  .Strasse = employee.Street,
                  .Suchcode = employee.EmployeeId,
                  .SuchcodePräfix = employee.EmployeeIdPrefix,
                  .Telefon = employee.Telefone,
                  .Telefon2 = employee.Telefone2,
                  .Telefon3 = employee.Telefone3,
                  .TITEL = employee.Title,
                  .Vorname = employee.FirstName,
                  .VOSA = employee.NamePrefix,
                  .VSNR = employee.InsuranceNumber,
                  .Wahlgeschlecht = 0
             }
      )
      ' Only stages the rows in the context; nothing is written until the context's SaveChanges
      ' runs.
      context.ADRSet.AddRange(employees)
    End Sub

  End Class
End Namespace
