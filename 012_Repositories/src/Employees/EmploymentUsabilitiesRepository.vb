' Loads employment usability records for one or more employments and maps them into
' EmploymentUsability models. Each query creates its own context from the factory and disposes it
' when done. Stored records are read first and converted in memory by GetUsability. When defaults
' are requested, one extra entry per employment is appended, built from the employment's own
' master activity, business, department and workplace, with every weekday added.
Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports Models.Employees
Imports StringMethods
Imports System.Data.Entity
Imports System.Runtime.CompilerServices

Namespace Employees

  Public Class EmploymentUsabilitiesRepository : Implements IEmploymentUsabilitiesRepository

    ''' <summary>
    ''' Called once per query, so no context or tracked state is shared between calls.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
      ' Failing here keeps the error in the constructor rather than at the first query.
      If contextFactory Is Nothing Then
        Throw New ArgumentNullException("contextFactory")
      End If
      _contextFactory = contextFactory
    End Sub

    Public Function GetEmploymentUsabilities(
      employmentId As Guid, Optional includeEmploymentDefaults As Boolean = True) As IList(Of EmploymentUsability) _
      Implements IEmploymentUsabilitiesRepository.GetEmploymentUsabilities
      ' Wraps the single id in a one-element array so both overloads share one query path and one
      ' result order.
      Return GetEmploymentUsabilities({employmentId}, includeEmploymentDefaults)
    End Function

    Public Function GetEmploymentUsabilities(
      employmentIds As IEnumerable(Of Guid), Optional includeEmploymentDefaults As Boolean = True) _
      As IList(Of EmploymentUsability) Implements IEmploymentUsabilitiesRepository.GetEmploymentUsabilities
      ' A null or empty input returns an empty list without creating a context. Other inputs are
      ' enumerated more than once, by Count and by each Contains.
      If employmentIds Is Nothing OrElse employmentIds.Count = 0 Then Return New List(Of EmploymentUsability)
      Using context = _contextFactory()
        context.SetAsReadOnly()
        context.Database.Connection.Open() ' should already be open, but like this we make sure that it is open.

        ' AsEnumerable ends the database part of the query, so GetUsability, a .NET method the
        ' query provider cannot translate, runs on materialized rows.
        Dim result = context.ADR_EinsetzbarkeitenSet _
                           .Where(Function(x) employmentIds.Contains(x.BeschäftigungUID)) _
                           .AsEnumerable() _
                           .Select(AddressOf GetUsability) _
                           .ToList()
        ' Defaults come after the stored rows. For example, two ids where one has three stored
        ' rows give five entries, provided both employments exist.
        If includeEmploymentDefaults Then
          Dim defaults = context.ADR_BeschäftigungenSet _
                                .Where(Function(employment) employmentIds.Contains(employment.BeschäftigungUID)) _
                                .Select(Function(employment) New EmploymentUsability With {.ActivityUID = employment.StammtätigkeitUID,
                                                                                           .BusinessUID = employment.StammbetriebUID,
                                                                                           .DepartmentUID = employment.StammabteilungUID,
                                                                                           .EmploymentUID = employment.BeschäftigungUID,
                                                                                           .WorkplaceUID = employment.StammarbeitsplatzUID}) _
                                .ToList()
          ' Days are added after ToList because this list is built in memory. Validity dates stay
          ' unset on these default entries.
          For Each defaultInfo As EmploymentUsability In defaults
            defaultInfo.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Monday))
            defaultInfo.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Tuesday))
            defaultInfo.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Wednesday))
            defaultInfo.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Thursday))
            defaultInfo.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Friday))
            defaultInfo.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Saturday))
            defaultInfo.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Sunday))
          Next
          result.AddRange(defaults)
        End If

        Return result
      End Using
    End Function

    ''' <summary>
    ''' Adds a day entry, with that day's from and until values, only for weekdays whose flag is
    ''' set. For example, Mo and Fr set gives two entries, Monday then Friday. A record with no
    ''' flags has an empty Days list.
    ''' </summary>
    Private Shared Function GetUsability(dbUsability As ADR_Einsetzbarkeiten) As EmploymentUsability
      Dim usability As New EmploymentUsability With {
        .ActivityUID = dbUsability.TätigkeitUID,
        .BusinessUID = dbUsability.BetriebUID,
        .DepartmentUID = dbUsability.AbteilungUID,
        .EmploymentUID = dbUsability.BeschäftigungUID,
        .WorkplaceUID = dbUsability.ArbeitsplatzUID,
        .ValidFrom = dbUsability.GültigVon,
        .ValidUntil = dbUsability.GültigBis}

      If dbUsability.Mo Then usability.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Monday, dbUsability.MoVon, dbUsability.MoBis))
      If dbUsability.Di Then usability.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Tuesday, dbUsability.DiVon, dbUsability.DiBis))
      If dbUsability.Mi Then usability.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Wednesday, dbUsability.MiVon, dbUsability.MiBis))
      If dbUsability.Do Then usability.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Thursday, dbUsability.DoVon, dbUsability.DoBis))
      If dbUsability.Fr Then usability.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Friday, dbUsability.FrVon, dbUsability.FrBis))
      If dbUsability.Sa Then usability.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Saturday, dbUsability.SaVon, dbUsability.SaBis))
      If dbUsability.So Then usability.Days.Add(New EmploymentUsabilityDayInformation(DayOfWeek.Sunday, dbUsability.SoVon, dbUsability.SoBis))

      Return usability
    End Function

  End Class

End Namespace
