''' <summary>
''' Holds one goal record keyed by GoalUID, with text, ordering, plan and actual dates, effort and
''' nullable Guid keys, plus navigation properties to related records and to other TaskGoals
''' instances. The constructor gives each of the six collection properties an empty HashSet, so
''' callers can add to them on a new object without a null check; single references start as
''' Nothing.
''' </summary>
Public Class TaskGoals
    Public Sub New()
        ' A HashSet ignores a second Add of an item it already holds, so each related object
        ' appears at most once unless a caller replaces the collection through the public setter.
        Me.Tasks = New HashSet(Of Tasks)
        Me.TaskGoals1 = New HashSet(Of TaskGoals)
        Me.TaskGoals11 = New HashSet(Of TaskGoals)
        Me.Aufgabenmappen = New HashSet(Of Aufgabenmappen)
        Me.Goalzuweisungen = New HashSet(Of Goalzuweisungen)
        Me.Epics = New HashSet(Of Epics)
    End Sub

    Public Property GoalUID() As Guid
    Public Property Bezeichnung() As String
    Public Property Kürzel() As String
    Public Property SortId() As Integer
    Public Property Farbe() As Integer
    ''' <summary>
    ''' Each nullable Guid is Nothing when no related record is set; this class never syncs these
    ''' keys with the matching reference properties below.
    ''' </summary>
    Public Property SymbolUID() As Guid?
    Public Property ParentUID() As Guid?
    Public Property RootUID() As Guid?
    Public Property TypUID() As Guid?
    Public Property StatusUID() As Guid?
    Public Property ProjektUID() As Guid?
    Public Property KategorieUID() As Guid?
    Public Property GruppeUID() As Guid?
    Public Property PlanStart() As Date?
    Public Property PlanEnde() As Date?
    Public Property Start() As Date?
    Public Property Ende() As Date?
    Public Property Prio() As Integer
    Public Property [Step]() As Integer
    Public Property PlanAufwand() As Single
    Public Property PlanAufwandIntervall() As Integer
    Public Property Notiz() As String

    Public Overridable Property Symbole() As Symbole
    Public Overridable Property Tasks() As ICollection(Of Tasks)
    Public Overridable Property Gruppen() As Gruppen
    Public Overridable Property Kategorien() As Kategorien
    Public Overridable Property Statuswerte() As Statuswerte
    Public Overridable Property Typen() As Typen
    Public Overridable Property Kundenprojekte() As Kundenprojekte
    ''' <summary>
    ''' TaskGoals1 and TaskGoals11 are collections and TaskGoals2 and TaskGoals3 single references
    ''' of this same type; nothing here ties them to ParentUID or RootUID.
    ''' </summary>
    Public Overridable Property TaskGoals1() As ICollection(Of TaskGoals)
    Public Overridable Property TaskGoals2() As TaskGoals
    Public Overridable Property TaskGoals11() As ICollection(Of TaskGoals)
    Public Overridable Property TaskGoals3() As TaskGoals
    Public Overridable Property Aufgabenmappen() As ICollection(Of Aufgabenmappen)
    Public Overridable Property Goalzuweisungen() As ICollection(Of Goalzuweisungen)
    Public Overridable Property Epics() As ICollection(Of Epics)
End Class
