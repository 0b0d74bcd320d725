''' <summary>
''' Holds one context record keyed by KontextUID, with optional ParentKontextUID, StammKontextUID
''' and SymbolUID keys, plus navigation properties to other TaskKontexte and to FST_Projekte,
''' TaskVorlagen, Termine, Tasks and Notizen. The constructor fills all seven collection properties
''' with empty HashSets, so they are not Nothing after construction.
''' </summary>
Public Class TaskKontexte
    Public Sub New()
        Me.TaskKontexte1 = New HashSet(Of TaskKontexte)
        Me.TaskKontexte11 = New HashSet(Of TaskKontexte)
        Me.FST_Projekte = New HashSet(Of FST_Projekte)
        Me.TaskVorlagen = New HashSet(Of TaskVorlagen)
        Me.Termine = New HashSet(Of Termine)
        Me.Tasks = New HashSet(Of Tasks)
        Me.Notizen = New HashSet(Of Notizen)
    End Sub

    Public Property KontextUID() As Guid
    Public Property ParentKontextUID() As Guid?
    Public Property StammKontextUID() As Guid?
    Public Property Bezeichnung() As String
    Public Property Kürzel() As String
    Public Property SortId() As Integer
    Public Property Farbe() As Integer
    ''' <summary>
    ''' Storno is a plain Boolean that starts as False; nothing in this class filters records on it.
    ''' </summary>
    Public Property Storno() As Boolean
    Public Property Notiz() As String
    Public Property SymbolUID() As Guid?

    ''' <summary>
    ''' TaskKontexte1 and TaskKontexte11 hold, and TaskKontexte2 and TaskKontexte3 point to, records
    ''' of this same type; this class never sets them from the parent or Stamm keys.
    ''' </summary>
    Public Overridable Property TaskKontexte1() As ICollection(Of TaskKontexte)

    Public Overridable Property TaskKontexte2() As TaskKontexte

    Public Overridable Property TaskKontexte11() As ICollection(Of TaskKontexte)

    Public Overridable Property TaskKontexte3() As TaskKontexte

    Public Overridable Property FST_Projekte() As ICollection(Of FST_Projekte)
    Public Overridable Property Symbole() As Symbole
    Public Overridable Property TaskVorlagen() As ICollection(Of TaskVorlagen)
    Public Overridable Property Termine() As ICollection(Of Termine)
    Public Overridable Property Tasks() As ICollection(Of Tasks)
    Public Overridable Property Notizen() As ICollection(Of Notizen)
End Class
