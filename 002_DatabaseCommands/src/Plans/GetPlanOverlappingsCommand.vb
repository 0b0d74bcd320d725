' Finds, for each given plan, the other plans of the same employment whose times overlap it, and
' reports which side of the plan is overlapped. Both public entry points build one combined
' candidate list. One uses the source plans plus a caller-supplied extra list. The other uses the
' source plans plus what GetMissingPlansFromDatabase returns for a summary of the source, whose
' date range is replaced by the caller's interval. CalculateOverlappings then groups the combined
' list by employment and tests each source plan against the others in its group through
' GetOverlappingType.
Imports Lorvator.DataModels.HumanResources
Imports Models.Plans.Validation
Imports ViewModels.Plans.Commands

Namespace Plans

  Partial Public Class GetPlanOverlappingsCommand
    Implements IGetPlanOverlappingsCommand

    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Shared result for null or empty input. It is an array, so callers that try to Add to it get
    ''' a NotSupportedException instead of changing it.
    ''' </summary>
    Private Shared Empty As IList(Of PlanOverlappingResult) = New PlanOverlappingResult() {}

#Region "Constructors"

    ''' <summary>
    ''' Fails fast on a null factory, so _contextFactory is never Nothing after construction.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then
        Throw New ArgumentNullException(NameOf(contextFactory))
      End If
      Me._contextFactory = contextFactory
    End Sub

#End Region

#Region "Properties"

#End Region

#Region "Methods"

    Public Overloads Function GetOverlappings(sourcePlans As IEnumerable(Of IPlanValidationSource), intervalPlansNotInSource As IEnumerable(Of IPlanValidationSource)) As IList(Of PlanOverlappingResult) Implements IGetPlanOverlappingsCommand.GetOverlappings

      ' Count here is the LINQ extension, so sourcePlans is enumerated again later; a null or
      ' empty source gives the shared Empty list without building anything.
      If sourcePlans Is Nothing OrElse sourcePlans.Count = 0 Then Return Empty

      ' A null extra list is treated as empty, so only the source plans are compared with each
      ' other.
      intervalPlansNotInSource = If(intervalPlansNotInSource, New IPlanValidationSource() {})

      Dim allPlans As New List(Of IPlanValidationSource)(sourcePlans.Count + intervalPlansNotInSource.Count)
      allPlans.AddRange(sourcePlans)
      allPlans.AddRange(intervalPlansNotInSource)

      Return CalculateOverlappings(sourcePlans, allPlans)

    End Function

    Public Overloads Function GetOverlappings(sourcePlans As IEnumerable(Of IPlanValidationSource),
                                              intervalStart As Date, intervalEnd As Date) As IList(Of PlanOverlappingResult) Implements IGetPlanOverlappingsCommand.GetOverlappings

      If sourcePlans Is Nothing OrElse sourcePlans.Count = 0 Then Return Empty

      Dim sourceInformation As PlanListInformation = GetPlanListInformation(sourcePlans)
      ' The interval overrides the min and max dates derived from the plans. Employment and plan
      ' ids are kept, so the lookup covers the caller's interval rather than the plans' own span.
      sourceInformation.MinDate = intervalStart
      sourceInformation.MaxDate = intervalEnd

      Dim dbPlans As List(Of CalculationPlanData) = GetMissingPlansFromDatabase(sourceInformation)

      Dim allPlans As New List(Of IPlanValidationSource)(sourcePlans.Count + dbPlans.Count)
      allPlans.AddRange(sourcePlans) ' aufgrund der Sichtbarkeit müssen die Pläne in eine Liste. IEnumerable hat kein Add
      allPlans.AddRange(dbPlans)

      Return CalculateOverlappings(sourcePlans, allPlans)

    End Function

#Region "Helpers"

    ''' <summary>
    ''' Summarises plans for the lookup: earliest From day, latest Until day, distinct non-empty
    ''' employment ids and all plan ids. Dates are cut to their day. Plans without From or Until
    ''' leave the MaxValue/MinValue seeds in place.
    ''' </summary>
    Private Shared Function GetPlanListInformation(plans As IEnumerable(Of IPlanValidationSource)) As PlanListInformation

      ' extreme Werte werden so (fast) 1 zu 1 übernommen
      Dim sourceMinDate As Date = Date.MaxValue
      Dim sourceMaxDate As Date = Date.MinValue
      Dim sourceEmployments As New HashSet(Of Guid)
      Dim sourcePlanIds As New HashSet(Of Guid)

      For Each plan As IPlanValidationSource In plans
        If plan.From IsNot Nothing AndAlso plan.From.Value.Date < sourceMinDate Then
          sourceMinDate = plan.From.Value.Date
        End If
        If plan.Until IsNot Nothing AndAlso plan.Until.Value.Date > sourceMaxDate Then
          sourceMaxDate = plan.Until.Value.Date
        End If
        If plan.EmploymentId <> Guid.Empty Then
          sourceEmployments.Add(plan.EmploymentId)
        End If
        sourcePlanIds.Add(plan.PlanId)
      Next

      Return New PlanListInformation With {.EmploymentIds = sourceEmployments,
                                             .MaxDate = sourceMaxDate,
                                             .MinDate = sourceMinDate,
                                             .PlanIds = sourcePlanIds}

    End Function

    Private Shared Function CalculateOverlappings(sourcePlans As IEnumerable(Of IPlanValidationSource), allPlans As IEnumerable(Of IPlanValidationSource)) As IList(Of PlanOverlappingResult)

      Dim result As New List(Of PlanOverlappingResult)

      ' Groups every candidate, source plans included, by employment. Plans with Guid.Empty form
      ' their own group but are never examined, because source plans with an empty employment are
      ' skipped below.
      Dim valDic As Dictionary(Of Guid, List(Of IPlanValidationSource)) = (From p In allPlans
                                                                           Group By p.EmploymentId Into Group).ToDictionary(Function(x) x.EmploymentId, Function(x) x.Group.ToList())
      Dim singlePlans As List(Of IPlanValidationSource) = Nothing


      Dim overlappingResult As PlanOverlappingResult
      Dim overlapping As List(Of PlanOverlapDetails)
      Dim sOverlappingStart As Integer
      Dim sOverlappingEnd As Integer
      Dim overlappingType As OverlappingTypes

      For Each p As IPlanValidationSource In sourcePlans
        ' A group of exactly one holds only this plan itself, so there is nothing to compare.
        If Not p.EmploymentId = Guid.Empty AndAlso valDic.TryGetValue(p.EmploymentId, singlePlans) AndAlso singlePlans.Count <> 1 Then

          overlappingResult = New PlanOverlappingResult With {.PlanId = p.PlanId}
          sOverlappingStart = 0
          sOverlappingEnd = 0
          overlapping = New List(Of PlanOverlapDetails)

          For Each k As IPlanValidationSource In singlePlans
            ' Identity is by reference, so only the same object is skipped; two different objects
            ' with the same PlanId are compared with each other.
            If k IsNot p Then
              ' The other plan k is passed as the interval and the source plan p as the time, so
              ' the returned flags describe which side of p is overlapped.
              overlappingType = GetOverlappingType(k.From, k.Until, p.From, p.Until)
              If overlappingType.HasFlag(OverlappingTypes.OverlappingAtStart) Then sOverlappingStart += 1
              If overlappingType.HasFlag(OverlappingTypes.OverlappingAtEnd) Then sOverlappingEnd += 1
              If overlappingType <> OverlappingTypes.None Then
                overlapping.Add(New PlanOverlapDetails With {.OverlappingPlanId = k.PlanId, .OverlappingType = overlappingType})
              End If
            End If
          Next

          ' Any non-None type carries at least one flag, so this keeps exactly the plans with at
          ' least one overlap, together with their detail list.
          If sOverlappingStart > 0 OrElse sOverlappingEnd > 0 Then ' Plan in Ergebnis aufnehmen
            overlappingResult.IsEndOverlapping = sOverlappingEnd > 0
            overlappingResult.IsStartOverlapping = sOverlappingStart > 0
            overlappingResult.Overlappings = overlapping
            result.Add(overlappingResult)
          End If

        End If
      Next

      Return result

    End Function

    ''' <summary>
    ''' Reports which end of time (the plan under test) lies inside the other interval. Missing
    ''' bounds are treated as open ends; with both sides missing on either range the result is None.
    ''' Touching bounds do not overlap because of the strict comparisons. Example for interval
    ''' 08:00–12:00: time 10:00–14:00 gives OverlappingAtStart; 06:00–10:00 gives OverlappingAtEnd;
    ''' 12:00–14:00 gives None.
    ''' </summary>
    Private Shared Function GetOverlappingType(intervalStart As Date?, intervalEnd As Date?, timeStart As Date?, timeEnd As Date?) As OverlappingTypes

      If Not timeStart.HasValue And Not timeEnd.HasValue Then
        Return OverlappingTypes.None
      ElseIf Not intervalStart.HasValue And Not intervalEnd.HasValue Then
        Return OverlappingTypes.None
      ElseIf intervalStart.HasValue And Not intervalEnd.HasValue Then
        ' The interval has no end, so the time's first known bound decides. Example: interval from
        ' 10:00, time 11:00–13:00 gives AtStart (10 <= 11). Time 08:00–12:00 gives AtEnd (12 >
        ' 10). Time 08:00–09:00 gives None.
        Return If(intervalStart.Value <= If(timeStart, timeEnd.Value), OverlappingTypes.OverlappingAtStart, If(Not timeEnd.HasValue OrElse timeEnd.Value > intervalStart.Value, OverlappingTypes.OverlappingAtEnd, OverlappingTypes.None))
      ElseIf Not intervalStart.HasValue And intervalEnd.HasValue Then
        ' The interval has no start, so a time whose first known bound lies before the interval's
        ' end is overlapped at its end.
        Return If(If(timeStart, timeEnd.Value) < intervalEnd.Value, OverlappingTypes.OverlappingAtEnd, OverlappingTypes.None)
      ElseIf timeStart.HasValue And timeEnd.HasValue Then
        If timeStart.Value < intervalEnd.Value And timeEnd.Value > intervalStart.Value Then
          ' The time begins at or before the interval and ends inside it, so only its end part is
          ' covered.
          If timeStart.Value <= intervalStart.Value And timeEnd.Value <= intervalEnd.Value Then
            Return OverlappingTypes.OverlappingAtEnd
          ElseIf timeStart.Value <= intervalStart.Value And timeEnd.Value > intervalEnd.Value Then
            ' Both when the time encloses the interval and when the time lies within it, both of
            ' its sides are flagged.
            Return OverlappingTypes.OverlappingAtStart Or OverlappingTypes.OverlappingAtEnd
          ElseIf timeStart.Value > intervalStart.Value And timeEnd.Value <= intervalEnd.Value Then
            Return OverlappingTypes.OverlappingAtStart Or OverlappingTypes.OverlappingAtEnd
          Else
            Return OverlappingTypes.OverlappingAtStart
          End If
        Else
          Return OverlappingTypes.None
        End If
      ElseIf timeStart.HasValue Then
        ' The time has only a start: it is flagged at the start when that start lies before the
        ' interval's end.
        Return If(timeStart.Value < intervalEnd.Value, OverlappingTypes.OverlappingAtStart, OverlappingTypes.None)
      Else
        ' The time has only an end: it is flagged at the end when that end lies after the
        ' interval's start.
        Return If(timeEnd.Value > intervalStart.Value, OverlappingTypes.OverlappingAtEnd, OverlappingTypes.None)
      End If

    End Function

#End Region

#End Region

#Region "Private Subclasses"

    ''' <summary>
    ''' Carries the summary from GetPlanListInformation: the date range plus id sets for employments
    ''' and plans.
    ''' </summary>
    Private Structure PlanListInformation
      Public MinDate As Date
      Public MaxDate As Date
      Public EmploymentIds As IEnumerable(Of Guid)
      Public PlanIds As IEnumerable(Of Guid)
    End Structure

    ''' <summary>
    ''' Concrete IPlanValidationSource for plans loaded from the database, so they can sit in the
    ''' same list as the caller's plans. The overlap check reads only PlanId, EmploymentId, From and
    ''' Until.
    ''' </summary>
    Private Class CalculationPlanData
      Implements IPlanValidationSource

      Public Property PlanId As Guid Implements IPlanValidationSource.PlanId
      Public Property EmploymentId As Guid Implements IPlanValidationSource.EmploymentId
      Public Property Day As Date Implements IPlanValidationSource.Day
      Public Property From As Date? Implements IPlanValidationSource.From
      Public Property Until As Date? Implements IPlanValidationSource.Until
      Public Property Hours As Double Implements IPlanValidationSource.Hours
      Public Property Break As Double Implements IPlanValidationSource.Break
      Public Property ActivityId As Guid Implements IPlanValidationSource.ActivityId
      Public Property BusinessId As Guid Implements IPlanValidationSource.BusinessId
      Public Property DepartmentId As Guid Implements IPlanValidationSource.DepartmentId
      Public Property WorkplaceId As Guid Implements IPlanValidationSource.WorkplaceId
    End Class

#End Region

  End Class


End Namespace
