' Stamping flow: StampNewTime starts a time from a preset or a plan. StampBreakStart returns a
' break Worktime, which StampBreakEnd then ends, and StampEndTime ends the time; each stamp takes
' an optional dayTime. ChangeTime, UpdateBreaks and Delete adjust existing times, and the read
' methods fetch an employment's or events' times.
Imports Models.Plans

Namespace WorktimesStamping
Public Interface IWorktimesStampingRepository

#Region "Create"

    Function StampNewTime(ByVal preset As WorktimeAssignmentPreset, Optional ByVal dayTime As DateTime? = Nothing) As Worktime
    Function StampNewTime(ByVal plan As Plan, Optional dayTime As Date? = Nothing) As Worktime
    ''' <summary>
    ''' ByRef lets the implementation swap the caller's Worktime, so keep using the passed variable
    ''' afterwards rather than an earlier copy. The same holds for StampBreakEnd, UpdateBreaks and
    ''' ChangeTime.
    ''' </summary>
    Sub StampEndTime(ByRef time As Worktime, Optional ByVal dayTime As DateTime? = Nothing)
    Function StampBreakStart(ByVal time As Worktime, Optional ByVal dayTime As DateTime? = Nothing) As Worktime
    Sub StampBreakEnd(ByRef break As Worktime, Optional ByVal dayTime As DateTime? = Nothing)

#End Region

    Sub UpdateBreaks(ByRef worktime As Worktime, Optional deletedBreaks As IEnumerable(Of Guid) = Nothing)

    Sub ChangeTime(ByRef time As Worktime,
                   ByRef currentTimes As IList(Of Worktime),
                   ByVal newStart As Date?,
                   ByVal newEnd As Date?,
                   ByVal newBreak As Double?)

    Sub Delete(ByVal time As Worktime)

    Sub MarkAsChanged(ByVal time As Worktime)

    Sub ClearChanges()

    Sub SaveChanges()

#Region "Read"

    Function GetEmploymentTimes(employmentId As Guid, from As Date, until As Date) As IList(Of Worktime)

    Function GetEventsWorktimes(ByVal eventIds As IEnumerable(Of Guid), day As DateTime) As IList(Of Worktime)

    Function CalculateHours(startTime As Date?, endTime As Date?) As Double

#End Region

End Interface
End Namespace
