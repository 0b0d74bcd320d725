Option Explicit On
Option Infer Off
Option Strict On

Imports ViewModels.Roadmaps.Lists

Namespace Roadmaps.Scheduler
    ''' <summary>
    ''' Base for items shown in the scheduler. Point values come from the linked ContentItem and are
    ''' 0 when none is linked.
    ''' </summary>
    Public MustInherit Class AppointmentBase

#Region "Abstract Members"

        ''' <summary>
        ''' Eindeutige Kennung des Termins
        ''' </summary>
        Public MustOverride ReadOnly Property Id As Guid

        ''' <summary>
        ''' Bezeichnung des Termins
        ''' </summary>
        Public MustOverride ReadOnly Property Name As String

        ''' <summary>
        ''' Gibt an um welchen Typ von Terminen es sich handelt
        ''' </summary>
        Public MustOverride ReadOnly Property Type As ContentTyp

        ''' <summary>
        ''' Startdatum des Termins
        ''' </summary>
        Public MustOverride Property StartDate As Date?

        ''' <summary>
        ''' Enddatum des Termins
        ''' </summary>
        Public MustOverride Property EndDate As Date?

#End Region

#Region "Virtual Properties"

        ''' <summary>
        ''' Erzeugt einen neuen Termin
        ''' </summary>
        Protected Sub New()

        End Sub

        ''' <summary>
        ''' Individuelle Farbe des Termins
        ''' </summary>
        Public Overridable ReadOnly Property Color As Integer
            Get
                ' Default when a subclass supplies no colour of its own.
                Return -1
            End Get
        End Property

        ''' <summary>
        ''' Gibt an, ob die Zeitspanne nicht korrekt ist (Von > Bis)  
        ''' </summary>
        Public Property TimeRangeCorrupted As Boolean

        Private _ContentItem As ContentItem
        ''' <summary>
        ''' Eine Referenz auf das verknüpfte Inhaltselement, sofern bekannt
        ''' </summary>
        Public Overridable Property ContentItem As ContentItem
            Get
                Return _ContentItem
            End Get
            Set(value As ContentItem)
                _ContentItem = value
            End Set
        End Property

        Public Overridable ReadOnly Property PointsOnHold As Integer
            Get
                Return If(ContentItem?.PointsOnHold, 0)
            End Get
        End Property

        Public Overridable ReadOnly Property PointsInWork As Integer
            Get
                Return If(ContentItem?.PointsInWork, 0)
            End Get
        End Property

        Public Overridable ReadOnly Property PointsCompleted As Integer
            Get
                Return If(ContentItem?.PointsCompleted, 0)
            End Get
        End Property

        Public Overridable ReadOnly Property PointsCompletedPercentage As Integer
            Get
                Dim totalPoints As Integer = PointsOnHold + PointsInWork + PointsCompleted
                ' Guards the division against a zero total; no completed points also gives 0.
                If totalPoints = 0 OrElse PointsCompleted = 0 Then Return 0

                ' "/" on Integers yields a Double, and CInt rounds half to even: 3 of 8 gives 37.5
                ' → 38, 1 of 8 gives 12.5 → 12. PointsCompleted above 21474836 overflows the
                ' Integer product.
                Return CInt((PointsCompleted * 100) / totalPoints)
            End Get
        End Property

#End Region

    End Class

End Namespace
