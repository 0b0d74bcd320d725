' Builds plan counts per department and totals per department and activity from plans passed one
' at a time to AddPlan, which updates both lists. SetEventInformationInSummaries then turns each
' department's count into a guest-per-plan ratio. It must run after all plans are added, because
' it only reads the counts gathered so far.
Imports System.Collections.Generic
Imports System.Linq
Imports Models.Events
Imports Models.Plans
Namespace EventManagement.Demands
Public Class PlanSummariesCache

#Region "Propertoes - Production"

    Public Quotes As New List(Of ServiceQuoteSummary)

    ''' <summary>
    ''' Indexes Quotes by department id, so each plan avoids a list search; Quotes itself keeps
    ''' first-seen order.
    ''' </summary>
    Private _quotesGrouped As New Dictionary(Of Guid, ServiceQuoteSummary)

    ''' <summary>
    ''' Cache for an overview of departments and activities-
    ''' </summary>
    Public DepartmentActivities As New List(Of DepartmentActivitySummary)

    Public Sub AddPlan(plan As Plan)
        If (plan Is Nothing) Then
            Return
        End If

        AddToQuotes(plan)
        AddToDepartmentActivities(plan)
    End Sub

    Private Sub AddToQuotes(plan As Plan)
        Dim quote As ServiceQuoteSummary = Nothing

        ' The first plan of a department supplies its color, name and sort id; later plans only
        ' raise PlanCount.
        If _quotesGrouped.TryGetValue(plan.DepartmentId, quote) = False Then
            quote = New ServiceQuoteSummary() With {
                .DepartmentColor = plan.DepartmentColor,
                .DepartmentId = plan.DepartmentId,
                .DepartmentName = plan.DepartmentName,
                .DepartmentSortId = plan.DepartmentSortId
            }

            Me.Quotes.Add(quote)
            _quotesGrouped.Add(quote.DepartmentId, quote)
        End If
        quote.PlanCount += 1
    End Sub


    Private Sub AddToDepartmentActivities(plan As Plan)
        ' first try to find the activity entry.
        Dim activity = DepartmentActivities.FirstOrDefault(Function(x) x.DepartmentId = plan.DepartmentId AndAlso x.ActivityId = plan.ActivityId)
        If activity Is Nothing Then
            activity = New DepartmentActivitySummary() With {
                .ActivityColor = plan.ActivityColor,
                .ActivityId = plan.ActivityId,
                .ActivityName = plan.ActivityName,
                .ActivitySortId = plan.ActivitySortId,
                .DepartmentColor = plan.DepartmentColor,
                .DepartmentId = plan.DepartmentId,
                .DepartmentName = plan.DepartmentName,
                .DepartmentSortId = plan.DepartmentSortId
            }
            DepartmentActivities.Add(activity)
        End If

        ' Plans without an employment still add to Plans and PlannedHours.
        If (plan.EmploymentId <> Guid.Empty) Then
            activity.EmploymentIds.Add(plan.EmploymentId)
        End If

        ' Net hours: a plan of 8 hours with a 0.5 break adds 7.5.
        activity.PlannedHours += (plan.Hours - plan.Break)
        activity.Plans += 1
    End Sub

    Public Sub SetEventInformationInSummaries(ev As [Event])
        If (ev Is Nothing) Then
            Return
        End If

        ' A guest count of zero or less leaves every Quote unchanged.
        If (ev.MinimumNumberOfPersons > 0) Then
            SetQuoteValues(ev.MinimumNumberOfPersons)
        End If
    End Sub

    Private Sub SetQuoteValues(guests As Integer)
        For Each quote In Quotes
            If (quote.PlanCount > 0) Then
                ' Example: 250 guests over 4 plans gives 62.5, which Math.Round rounds half to
                ' even, so Quote becomes "1 : 62".
                quote.Quote = $"1 : {Math.Round(guests / quote.PlanCount)}"
            End If
        Next
    End Sub

#End Region

End Class
End Namespace
