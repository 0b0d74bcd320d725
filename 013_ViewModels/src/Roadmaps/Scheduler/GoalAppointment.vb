' Presents a Goal to the scheduler as an appointment. Name, id, color and the planned start and
' end dates all come from the goal, and date edits made in the scheduler are written back to it.
' The type is always Goal. The optional content item passed to Create supplies the base class's
' point totals.
Option Explicit On
Option Infer Off
Option Strict On

Imports Models.Roadmaps
Imports Models.Roadmaps.Goals
Imports ViewModels.Roadmaps.Lists

Namespace Roadmaps.Scheduler
    Public Class GoalAppointment : Inherits AppointmentBase

        ''' <summary>
        ''' Passing no item leaves ContentItem Nothing, and the base then reports 0 for every point
        ''' property and for the percentage.
        ''' </summary>
        Public Overloads Shared Function Create(goal As Goal, Optional item As ContentItem = Nothing) As GoalAppointment
            Return New GoalAppointment(goal) With {
                .ContentItem = item
                }
        End Function


        Private _Goal As Goal
        Public ReadOnly Property Goal As Goal
            Get
                Return _Goal
            End Get
        End Property

        Public Sub New(goal As Goal)
            ' The null guard makes Goal safe to dereference in every override below.
            If goal Is Nothing Then Throw New ArgumentNullException(NameOf(goal))
            _Goal = goal
        End Sub

        Public Overrides ReadOnly Property Id As Guid
            Get
                Return Goal.Id
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                If Not TimeRangeCorrupted Then
                    Return Goal.Name
                Else
                    ' While TimeRangeCorrupted is set, a goal "Release" is shown as "Release
                    ' (Fehler: Von > Bis)". The goal's own name is not changed.
                    Return $"{Goal.Name} (Fehler: Von > Bis)"
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Color As Integer
            Get
                ' Overrides the base default of -1.
                Return Goal.Color
            End Get
        End Property

        Public Overrides ReadOnly Property Type As ContentTyp
            Get
                Return ContentTyp.Goal
            End Get
        End Property

        Public Overrides Property StartDate As Date?
            Get
                Return Goal.PlannedFrom
            End Get
            Set(value As Date?)
                ' The setter writes through only on a real change. Shared Equals also compares
                ' Nothing with Nothing as equal, so clearing an already empty date does nothing.
                If Not Equals(Goal.PlannedFrom, value) Then
                    Goal.PlannedFrom = value
                End If
            End Set
        End Property

        Public Overrides Property EndDate As Date?
            Get
                Return Goal.PlannedUntil
            End Get
            Set(value As Date?)
                If Not Equals(Goal.PlannedUntil, value) Then
                    Goal.PlannedUntil = value
                End If
            End Set
        End Property

    End Class
End Namespace
