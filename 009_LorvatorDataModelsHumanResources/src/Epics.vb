' Holds one record that can point to other records of its own class through the nullable
' ParentEpicUID and StammEpicUID keys, alongside further optional Guid keys, dates and text. The
' constructor fills all four collection properties with empty sets, while single related objects
' start as Nothing.
Imports System
Imports System.Collections.Generic

Public Class Epics
    ''' <summary>
    ''' Each collection starts as an empty HashSet, so adding items after New needs no Nothing
    ''' check, and adding an item already present leaves the set unchanged.
    ''' </summary>
    Public Sub New()
        Me.Aufgabenmappen = New HashSet(Of Aufgabenmappen)()
        Me.Epics1 = New HashSet(Of Epics)()
        Me.Epics11 = New HashSet(Of Epics)()
        Me.Tasks = New HashSet(Of Tasks)()
    End Sub

    Public Property EpicUID As System.Guid
    ''' <summary>
    ''' A Guid? of Nothing means no link; EpicUID and ErstellerUID are the only Guids here that
    ''' cannot be Nothing.
    ''' </summary>
    Public Property ProjektUID As System.Guid?
    Public Property ParentEpicUID As System.Guid?
    Public Property StammEpicUID As System.Guid?
    Public Property StandardBearbeiterUID As System.Guid?
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Storno As Boolean
    Public Property Hinweis As String
    Public Property GoalUID As System.Guid?
    Public Property StatusUID As System.Guid?
    Public Property TypUID As System.Guid?
    Public Property KategorieUID As System.Guid?
    Public Property GruppeUID As System.Guid?
    Public Property ErstellerUID As System.Guid
    Public Property Prio As Integer
    Public Property Markierung As Integer
    Public Property ErstelltAm As Date
    Public Property Start As Date?
    Public Property Ende As Date?
    Public Property PlanStart As Date?
    Public Property PlanEnde As Date?

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property FST_Projekte As FST_Projekte
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property Typen As Typen
    Public Overridable Property Aufgabenmappen As ICollection(Of Aufgabenmappen)
    ''' <summary>
    ''' Epics1 and Epics11 hold sets of this same class and Epics2 and Epics3 single instances of
    ''' it, so records of this class can link to one another.
    ''' </summary>
    Public Overridable Property Epics1 As ICollection(Of Epics)
    Public Overridable Property Epics2 As Epics
    Public Overridable Property Epics11 As ICollection(Of Epics)
    Public Overridable Property Epics3 As Epics
    Public Overridable Property TaskGoals As TaskGoals
    Public Overridable Property Tasks As ICollection(Of Tasks)

End Class
