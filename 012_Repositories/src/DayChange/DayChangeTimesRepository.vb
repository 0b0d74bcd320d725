' Reads and updates plan rows for the day-change feature, with a context created from the injected
' factory on each call. GetTimes filters a joined query of plans, workplaces, employments and
' employees by business ids and an inclusive booking-date range, then fills a list of Time models.
' ChangePlanBookingDates loads the plans whose ids are keys of the given dictionary, overwrites
' their booking dates and saves once. Only the read path calls SetAsReadOnly.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.DayChange

Namespace DayChange
Partial Public Class DayChangeTimesRepository
    Implements IDayChangeTimeRepository

    Private _contextFactory As Func(Of Entities)

#Region "Constructors"

    Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

#End Region

#Region "Methods"


    Public Sub ChangePlanBookingDates(changedBookingDates As Dictionary(Of Guid, Date)) Implements IDayChangeTimeRepository.ChangePlanBookingDates

        Using context As Entities = _contextFactory.Invoke()
            context.Database.Connection.Open()

            ' The keys become one IN filter, so a single query loads every affected plan, and the
            ' dictionary keyed by PlanUID gives cheap lookups.
            Dim planIds = changedBookingDates.Select(Function(s) s.Key)
            Dim plans = context.PläneSet.Where(Function(s) planIds.Contains(s.PlanUID)).
                ToDictionary(Function(s) s.PlanUID, Function(s) s)

            Dim plan As Pläne = Nothing

            For Each changedBookingDate In changedBookingDates
                ' Ids with no stored plan are skipped silently. For example, with changes for
                ' plans A and B where only A exists, only A is updated.
                If (plans.TryGetValue(changedBookingDate.Key, plan)) Then plan.Buchungsdatum = changedBookingDate.Value
            Next
            ' A single SaveChanges writes all edits together, and an empty dictionary loads
            ' nothing and saves nothing.
            context.SaveChanges()
        End Using
    End Sub

    Public Function GetTimes(businessIds As IEnumerable(Of Guid), startDate As Date, endDate As Date, Optional plans As Boolean = True) As IEnumerable(Of Time) Implements IDayChangeTimeRepository.GetTimes

        Using context As Entities = _contextFactory.Invoke()
            context.SetAsReadOnly
            context.Database.Connection.Open()

            ' Both bounds are inclusive and compare the full Date value. If stored booking dates
            ' carry a time, an endDate at midnight excludes later bookings on that day.
            Return GetTimes(context).
                Where(Function(s) businessIds.Contains(s.BusinessUID) AndAlso
                                     s.BookingDate >= startDate AndAlso
                                     s.BookingDate <= endDate).
                                 ToList()
        End Using
    End Function

    ''' <summary>
    ''' The stored plans with the business of their workplace and the nickname of their employee.
    ''' </summary>
    Private Shared Function GetTimes(context As Entities) As IQueryable(Of Time)
        ' The inner join drops plans without a matching workplace. The group joins with
        ' DefaultIfEmpty act as left joins, so plans without an employment or employee still
        ' appear with a null EmploymentName.
        Return From plan In context.PläneSet
               Join workplace In context.FST_ArbeitsplätzeSet On plan.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
               Group Join employment In context.ADR_BeschäftigungenSet On plan.BeschäftigungUID Equals employment.BeschäftigungUID Into employments = Group
               From employment In employments.DefaultIfEmpty()
               Group Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID Into employees = Group
               From employee In employees.DefaultIfEmpty()
               Select New Time With {
                   .PlanUID = plan.PlanUID,
                   .EmploymentUID = plan.BeschäftigungUID,
                   .EmploymentName = employee.Rufname,
                   .BusinessUID = workplace.BetriebUID,
                   .BookingDate = plan.Buchungsdatum,
                   .StartDate = plan.Von,
                   .EndDate = plan.Bis}
    End Function

#End Region

End Class
End Namespace
