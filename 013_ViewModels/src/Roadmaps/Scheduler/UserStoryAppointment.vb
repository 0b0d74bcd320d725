' Presents a UserStory to the scheduler as an appointment. The story's name, id and color are
' shown, and its planned dates act as the appointment's range; writing either date changes the
' story itself. The type is always UserStory. A content item linked through Create gives the base
' class the points on hold, in work and completed.
Option Explicit On
Option Infer Off
Option Strict On

Imports Models.Roadmaps
Imports Models.TaskManagement
Imports ViewModels.Roadmaps.Lists

Namespace Roadmaps.Scheduler
    Public Class UserStoryAppointment : Inherits AppointmentBase

        ''' <summary>
        ''' An omitted item gives a ContentItem of Nothing, so all points and the completed
        ''' percentage are 0.
        ''' </summary>
        Public Overloads Shared Function Create(story As UserStory, Optional item As ContentItem = Nothing) As UserStoryAppointment
            Return New UserStoryAppointment(story) With {
                .ContentItem = item
            }
        End Function


        Private _UserStory As UserStory

        Public ReadOnly Property UserStory As UserStory
            Get
                Return _UserStory
            End Get
        End Property

        Public Sub New(story As UserStory)
            ' After this guard, UserStory is never Nothing for the life of the object.
            If story Is Nothing Then Throw New ArgumentNullException(NameOf(story))
            _UserStory = story
        End Sub

        Public Overrides ReadOnly Property Id As Guid
            Get
                Return UserStory.Id
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                If Not TimeRangeCorrupted Then
                    Return UserStory.Name
                Else
                    ' Example: a story "Login" with TimeRangeCorrupted set appears as "Login
                    ' (Fehler: Von > Bis)". When the flag is cleared, the plain name is shown
                    ' again.
                    Return $"{UserStory.Name} (Fehler: Von > Bis)"
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Color As Integer
            Get
                ' Takes the story's color in place of the base's -1.
                Return UserStory.Color
            End Get
        End Property

        Public Overrides ReadOnly Property Type As ContentTyp
            Get
                Return ContentTyp.UserStory
            End Get
        End Property

        Public Overrides Property StartDate As Date?
            Get
                Return UserStory.PlannedFrom
            End Get
            Set(value As Date?)
                ' The story is only written when the value differs. Shared Equals handles Nothing
                ' on either side, so Nothing compared with Nothing counts as unchanged and is
                ' skipped.
                If Not Equals(UserStory.PlannedFrom, value) Then
                    UserStory.PlannedFrom = value
                End If
            End Set
        End Property

        Public Overrides Property EndDate As Date?
            Get
                Return UserStory.PlannedUntil
            End Get
            Set(value As Date?)
                If Not Equals(UserStory.PlannedUntil, value) Then
                    UserStory.PlannedUntil = value
                End If
            End Set
        End Property

    End Class
End Namespace
