' Plain Entity Framework entity with no behavior: one record keyed by MappeUID, holding planning
' values, optional Guid keys to status, type, roadmap, goal, chapter, customer, project and
' employment, and matching navigation properties. The context fills the scalar columns. Because
' the navigations are Overridable, it can replace them with lazy-loading proxies. The Tasks
' collection links the record to its child rows.
Imports System.Data.Entity.Spatial

Public Class Aufgabenmappen

    Public Property MappeUID As Guid
    Public Property ErstellerUID As Guid
    Public Property StatusUID As Guid?
    Public Property TypUID As Guid?
    Public Property RoadmapUID As Guid?
    Public Property GoalUID As Guid?
    Public Property ChapterUID As Guid?
    Public Property KundeUID As Guid?
    Public Property ProjektUID As Guid?
    Public Property BeschäftigungUID As Guid?
    Public Property Farbe As Integer
    Public Property Markierung As Integer
    Public Property Prio As Integer
    Public Property SortId As Integer
    Public Property Typ As Integer
    Public Property Vorlage As Integer
    Public Property AufwandIntervall As Integer
    Public Property PlanAufwand As Single
    Public Property ErstelltAm As Date
    Public Property PlanStart As Date?
    Public Property PlanEnde As Date?
    Public Property Bezeichnung As String
    Public Property SortPrefix As String
    Public Property StoryId As String
    Public Property Text As String
    ''' <summary>
    ''' Both navigations use the type ADR_Beschäftigungen, so each one must be mapped to its own
    ''' foreign key column.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Typen As Typen
    Public Overridable Property Kunden As Kunden
    Public Overridable Property Kundenprojekte As Kundenprojekte
    Public Overridable Property TaskGoals As TaskGoals
    Public Overridable Property Roadmaps As Roadmaps
    ''' <summary>
    ''' Starts as an empty HashSet, so callers can add Tasks right after construction without a null
    ''' check.
    ''' </summary>
    Public Overridable Property Tasks As ICollection(Of Tasks) = New HashSet(Of Tasks)
    Public Overridable Property Epics As Epics

End Class
