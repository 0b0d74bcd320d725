' Describes a set of plans over a date interval and builds one DayPlans entry for each calendar
' day in it. Id, IntervalStart and IntervalEnd must be set before SetDays is called, because
' SetDays replaces Days with a new collection stamped with those values. EmploymentGroupedPlans
' adds default business, department, workplace and activity ids to the same structure.
Imports System.Collections.ObjectModel
Imports ExtensionMethods

Namespace Planning
    Public Class GroupedPlans
        Public Sub New()
        End Sub

        Public Property Id As Guid
        Public Property Sort As Integer
        Public Property Type As GroupTypes
        Public Property Titel As String
        Public Property IntervalStart As Date
        Public Property IntervalEnd As Date
        ''' <summary>
        ''' Days stays Nothing until SetDays runs, unlike the collections in DayPlans and Group,
        ''' which start empty.
        ''' </summary>
        Public Property Days As ObservableCollection(Of DayPlans)

        ''' <summary>
        ''' If the end date falls before the start date, the loop never runs and an empty collection
        ''' is returned.
        ''' </summary>
        Private Shared Function GetDayGroups(id As Guid, intervalStart As Date, intervalEnd As Date) As ObservableCollection(Of Models.Planning.DayPlans)
            Dim dayGroups = New ObservableCollection(Of DayPlans)()
            Dim day As Date = intervalStart
            Dim index As Integer = 0
            While day.Date <= intervalEnd.Date
                dayGroups.Add(New DayPlans() With { _
                     .GroupId = id, _
                     .Day = day, _
                     .Index = index _
                 })

                ' AddDays keeps the time of day, so the loop compares calendar dates only. With a
                ' start of 1 March 10:00 and an end of 3 March 08:00, three entries are built.
                day = day.AddDays(1)
                ' Counts from zero, so each entry's Index equals its number of days after the
                ' start.
                index += 1
            End While

            Return dayGroups
        End Function

        Public Sub SetDays()
            Days = GetDayGroups(Id, IntervalStart, IntervalEnd)
        End Sub
    End Class

    Public Class EmploymentGroupedPlans
        Inherits GroupedPlans
        Public Sub New()
            MyBase.New()
        End Sub

        Public Property DefaultBusinessId As Guid
        Public Property DefaultDepartmentId As Guid
        Public Property DefaultWorkplaceId As Guid
        Public Property DefaultActivityId As Guid
    End Class
End Namespace
