Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity
Imports Models
Imports Models.EmployeePortal

Namespace EmployeePortal
  <RepositoryComponent>
  Partial Public Class EmploymentsRepository
    Implements IEmploymentsRepository, IDataComponent
#Region "Properties"

#Region "Fields"
    Private _contextFactory As Func(Of Entities)
    Private _changedEmployments As New HashSet(Of Employment)
#End Region 'Fields

#End Region 'Properties

#Region "Constructors"

    ''' <summary>
    ''' Fails fast on a missing factory, because every load and the parameterless save call it to
    ''' open a fresh, short-lived context.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Entities))
      If (contextFactory Is Nothing) Then
        Throw New ArgumentNullException("contextFactory")
      End If

      Me._contextFactory = contextFactory
    End Sub

#End Region 'Constructors

#Region "Methods"

    ''' <summary>
    ''' The set does not add an employment that is already in it, judged by Employment's own Equals
    ''' and GetHashCode, or by reference if it defines none. Null is ignored. Marked instances stay
    ''' pending until ClearChanges or a successful parameterless SaveChanges.
    ''' </summary>
    Public Sub MarkAsChanged(employment As Employment) Implements IEmploymentsRepository.MarkAsChanged
      If (employment IsNot Nothing AndAlso Not _changedEmployments.Contains(employment)) Then
        _changedEmployments.Add(employment)
      End If
    End Sub

#Region "Load Methods"

    ''' <summary>
    ''' A pending instance wins over the database, so callers see their unsaved edits. Only when
    ''' none matches is a context opened, and the query runs inside the Using block before the
    ''' context is disposed. Returns Nothing if neither source has the id.
    ''' </summary>
    Public Function GetEmployment(id As Guid) As Employment Implements IEmploymentsRepository.GetEmployment
      Dim employment = _changedEmployments.FirstOrDefault(
        Function(x) x.EmploymentUID = id)

      If (employment Is Nothing) Then
        Using context = _contextFactory.Invoke()
          employment = GetEmployments(context).FirstOrDefault(Function(x) x.EmploymentUID = id)
        End Using
      End If

      Return employment
    End Function

    ''' <summary>
    ''' Merges database rows with pending edits without duplicates. Example: ids {A,B}, pending
    ''' {B,C} gives A from the database, then the pending B. C is dropped because it was not
    ''' requested. Database rows come first in the result.
    ''' </summary>
    Public Function GetEmployments(ids As IEnumerable(Of Guid)) As IEnumerable(Of Employment) Implements IEmploymentsRepository.GetEmployments

      ' Null or empty input returns an empty array and opens no connection.
      If (ids Is Nothing OrElse ids.Count = 0) Then
        Return {}
      End If

      Using context = _contextFactory.Invoke()
        ' This is deferred over the HashSet, so the query below reads the pending ids at the
        ' moment ToList runs.
        Dim changedEmployments = _changedEmployments.Select(Function(x) x.EmploymentUID)
        Dim employmentsQuery = GetEmployments(context)
        Dim updatedEntries = From employment In employmentsQuery
                          Where Not changedEmployments.Contains(employment.EmploymentUID) AndAlso
                                ids.Contains(employment.EmploymentUID)
        Dim newEntries = From employment In _changedEmployments
                         Where ids.Contains(employment.EmploymentUID)

        ' ToList must run inside the Using block, because the query cannot execute once the
        ' context is disposed.
        Dim employments = updatedEntries.ToList()
        employments.AddRange(newEntries)

        Return employments
      End Using
    End Function

    ''' <summary>
    ''' Builds an untranslated query and executes nothing itself. Each caller enumerates it while
    ''' its context is open. The website login and password are read from the first login code whose
    ''' scope is Webseite, and the photo comes from the small image.
    ''' </summary>
    Private Function GetEmployments(context As Entities) As IQueryable(Of Employment)
      Return From dbEmployment In context.ADR_BeschäftigungenSet
             Let employee = dbEmployment.ADR
             Let webLogins = dbEmployment.ADR_LoginCodes.Where(Function(l) l.Gültigkeitsbereich = HumanResourcesEnums.LoginCodeGültigkeitsbereiche.Webseite)
             Select New Employment With {
               .EmploymentUID = dbEmployment.BeschäftigungUID,
               .Birthday = employee.GebDat,
               .Birthplace = employee.GBOT,
               .Birthname = employee.GBNA,
               .City = employee.Ort,
               .Email = employee.Email,
               .FirstName = employee.Vorname,
               .Foto = employee.ADR_Fotos.FotoKlein,
               .InsuranceCompanyName = dbEmployment.ADR_BeschäftigungenSVDaten.Krankenkasse,
               .InsuranceNumber = employee.VSNR,
               .LastName = employee.Name,
               .Nickname = employee.Rufname,
               .PostCode = employee.PLZ,
               .Street = employee.Strasse,
               .TaxId = dbEmployment.ADR_BeschäftigungenSTDaten.SteuerID,
               .Telefone = employee.Telefon,
               .Telefone2 = employee.Telefon2,
               .Telefone3 = employee.Telefon3,
               .WebPortalLogin = employee.OWAAnmeldename,
               .WebPortalPassword = employee.OWAPasswort,
               .WebsiteLogin = webLogins.Select(Function(l) l.Benutzer).FirstOrDefault(),
               .WebsitePassword = webLogins.Select(Function(l) l.LoginCode).FirstOrDefault()
             }
    End Function

#End Region 'Load Methods

#Region "Save Methods"

#Region "Clear Changes"

    ''' <summary>
    ''' Drops pending edits without writing them. The parameterless SaveChanges also calls this
    ''' after a successful commit.
    ''' </summary>
    Public Sub ClearChanges() Implements IRepository.ClearChanges, IEmploymentsRepository.ClearChanges
      _changedEmployments.Clear()
    End Sub

#End Region 'Clear Changes

#Region "SaveChanges"

    Public Sub SaveChanges() Implements IRepository.SaveChanges, IEmploymentsRepository.SaveChanges
      ' Returns without opening a context when nothing is pending.
      If (_changedEmployments.Count = 0) Then
        Exit Sub
      End If

      Using context = _contextFactory.Invoke()
        ' Opening the connection explicitly keeps the loads in SaveChangedEmployments and the
        ' final commit on one connection.
        context.Database.Connection.Open()

        Me.SaveChangedEmployments(context)

        context.SaveChanges()
        ' Clearing happens only after context.SaveChanges returns. If the commit throws, the
        ' pending set survives and can be saved again.
        Me.ClearChanges()
      End Using
    End Sub

    Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
      SaveChanges(context.EntitiesContext)
    End Sub

    ''' <summary>
    ''' Unlike the parameterless overload, this neither calls context.SaveChanges nor clears the
    ''' pending set. The edits stay staged on the given context and in the set.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
      If (_changedEmployments.Count > 0) Then
        SaveChangedEmployments(context)
      End If
    End Sub

    ''' <summary>
    ''' Loads all tracked rows and their related employee, tax and insurance rows in one query, then
    ''' copies each pending Employment onto them.
    ''' </summary>
    Private Sub SaveChangedEmployments(context As Entities)
      Dim changedEmploymentIds = _changedEmployments.Select(Function(x) x.EmploymentUID)

      Dim dbEmployments = (From dbEmployment In context.ADR_BeschäftigungenSet
                                 Where changedEmploymentIds.Contains(
                                   dbEmployment.BeschäftigungUID)
                                 Select New With {
                                   dbEmployment.BeschäftigungUID,
                                   .Employment = dbEmployment,
                                   .Employee = dbEmployment.ADR,
                                   .TaxData = dbEmployment.ADR_BeschäftigungenSTDaten,
                                   .Insurance = dbEmployment.ADR_BeschäftigungenSVDaten
                                 }).ToList()
      ' The web logins load on their own: MySql.Data.Entity can't translate a FirstOrDefault
      ' inside the projection.
      Dim webLogins = context.ADR_LoginCodesSet.Where(Function(l) changedEmploymentIds.Contains(l.BeschäftigungUID) AndAlso l.Gültigkeitsbereich = HumanResourcesEnums.LoginCodeGültigkeitsbereiche.Webseite).ToList()

      For Each changedEmployment In _changedEmployments
        Dim dbEmployment = dbEmployments.FirstOrDefault(
          Function(e) e.BeschäftigungUID = changedEmployment.EmploymentUID)

        ' An employment with no database row is skipped, so this path only updates existing
        ' employments and never inserts one.
        If (dbEmployment IsNot Nothing) Then
          CreateOrUpdateInsuranceData(
            context, changedEmployment, dbEmployment.Employment, dbEmployment.Insurance)

          CreateOrUpdateTaxData(
            context, changedEmployment, dbEmployment.Employment, dbEmployment.TaxData)

          UpdateEmployeeData(dbEmployment.Employee, changedEmployment)

          Dim webLogin = webLogins.FirstOrDefault(Function(l) l.BeschäftigungUID = changedEmployment.EmploymentUID)
          If (webLogin IsNot Nothing) Then
            ' Only the password is written back. The stored login user name stays unchanged, and
            ' no login row is created if none exists.
            webLogin.LoginCode = changedEmployment.WebsitePassword
          End If
        End If
      Next
    End Sub

    ''' <summary>
    ''' Every listed field is overwritten, nulls included. The photo and the website login are not
    ''' written here.
    ''' </summary>
    Private Sub UpdateEmployeeData(employee As ADR, employment As Employment)
      employee.GebDat = employment.Birthday
      employee.GBOT = employment.Birthplace
      employee.GBNA = employment.Birthname
      employee.Ort = employment.City
      employee.Email = employment.Email
      employee.Vorname = employment.FirstName
      employee.Name = employment.LastName
      employee.VSNR = employment.InsuranceNumber
      employee.Rufname = employment.Nickname
      employee.PLZ = employment.PostCode
      employee.Strasse = employment.Street
      employee.Telefon = employment.Telefone
      employee.Telefon2 = employment.Telefone2
      employee.Telefon3 = employment.Telefone3
      employee.OWAAnmeldename = employment.WebPortalLogin
      employee.OWAPasswort = employment.WebPortalPassword
    End Sub

    Private Sub CreateOrUpdateInsuranceData(
      context As Entities, employment As Employment, dbEmployment As ADR_Beschäftigungen,
      insuranceData As ADR_BeschäftigungenSVDaten)

      ' A new insurance row is created only when none exists and the company name is not blank.
      ' Example: no row and a name of "  " means nothing happens. An existing row is overwritten
      ' even with a blank or null name.
      If (insuranceData Is Nothing AndAlso (Not String.IsNullOrWhiteSpace(employment.InsuranceCompanyName))) Then
        insuranceData = New ADR_BeschäftigungenSVDaten With {
          .BeschäftigungUID = employment.EmploymentUID,
          .GültigAb = DateTime.Now,
          .Krankenkasse = employment.InsuranceCompanyName,
          .SVUID = Guid.NewGuid()
        }

        ' The employment's SVUID must point at the new row's freshly generated key, or the row
        ' would not be linked to it.
        dbEmployment.SVUID = insuranceData.SVUID

        context.ADR_BeschäftigungenSVDatenSet.Add(insuranceData)
      ElseIf (insuranceData IsNot Nothing) Then
        insuranceData.Krankenkasse = employment.InsuranceCompanyName
      End If
    End Sub


    Private Sub CreateOrUpdateTaxData(
      context As Entities, employment As Employment, dbEmployment As ADR_Beschäftigungen,
      taxData As ADR_BeschäftigungenSTDaten)

      ' Follows the same rule as the insurance data: create the tax row only when none exists and
      ' TaxId is not blank, and otherwise overwrite the existing SteuerID as given.
      If (taxData Is Nothing AndAlso (Not String.IsNullOrWhiteSpace(employment.TaxId))) Then
        taxData = New ADR_BeschäftigungenSTDaten With {
          .BeschäftigungUID = employment.EmploymentUID,
          .GültigAb = DateTime.Now,
          .SteuerID = employment.TaxId,
          .STUID = Guid.NewGuid()
        }

        ' Links the employment to the new tax row through its new STUID.
        dbEmployment.STUID = taxData.STUID

        context.ADR_BeschäftigungenSTDatenSet.Add(taxData)
      ElseIf (taxData IsNot Nothing) Then
        taxData.SteuerID = employment.TaxId
      End If
    End Sub

#End Region 'SaveChanges

#End Region 'Save Methods

#End Region 'Methods

  End Class
End Namespace
