' Presents a Chapter to the scheduler as an appointment. Id, color and the planned date range are
' read from the chapter and written straight back to it, and the type is always Chapter. Create
' also links an optional content item, and the base class reads the point totals from it. The name
' carries an error suffix while TimeRangeCorrupted is set.
Option Explicit On
Option Infer Off
Option Strict On

Imports Models.Roadmaps
Imports Models.Roadmaps.Chapters
Imports ViewModels.Roadmaps.Lists

Namespace Roadmaps.Scheduler
    Public Class ChapterAppointment : Inherits AppointmentBase

        ''' <summary>
        ''' The item is set after construction. With no item, every point property of the base
        ''' returns 0.
        ''' </summary>
        Public Overloads Shared Function Create(chapter As Chapter, Optional item As ContentItem = Nothing) As ChapterAppointment
            Return New ChapterAppointment(chapter) With {
                .ContentItem = item
                }
        End Function


        Private _Chapter As Chapter
        Public ReadOnly Property Chapter As Chapter
            Get
                Return _Chapter
            End Get
        End Property


        Public Sub New(chapter As Chapter)
            ' Rejecting Nothing here lets every member below use Chapter without a null check.
            If chapter Is Nothing Then Throw New ArgumentNullException(NameOf(chapter))
            _Chapter = chapter
        End Sub

        Public Overrides ReadOnly Property Id As Guid
            Get
                Return Chapter.Id
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                If Not TimeRangeCorrupted Then
                    Return Chapter.Name
                Else
                    ' Example: a chapter named "Design" with TimeRangeCorrupted set shows as
                    ' "Design (Fehler: Von > Bis)".
                    Return $"{Chapter.Name} (Fehler: Von > Bis)"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Replaces the base default of -1 with the chapter's own color.
        ''' </summary>
        Public Overrides ReadOnly Property Color As Integer
            Get
                Return Chapter.Color
            End Get
        End Property

        Public Overrides ReadOnly Property Type As ContentTyp
            Get
                Return ContentTyp.Chapter
            End Get
        End Property

        Public Overrides Property StartDate As Date?
            Get
                Return Chapter.PlannedFrom
            End Get
            Set(value As Date?)
                ' Shared Equals treats two Nothing values as equal, so the chapter's setter runs
                ' only when the date actually changes, including changes to or from Nothing.
                If Not Equals(Chapter.PlannedFrom, value) Then
                    Chapter.PlannedFrom = value
                End If
            End Set
        End Property

        Public Overrides Property EndDate As Date?
            Get
                Return Chapter.PlannedUntil
            End Get
            Set(value As Date?)
                If Not Equals(Chapter.PlannedUntil, value) Then
                    Chapter.PlannedUntil = value
                End If
            End Set
        End Property



    End Class
End Namespace
