''' <summary>
''' Holds one customer project as plain values plus navigation properties to related records. The
''' constructor prepares every collection navigation as an empty set. CopyFrom writes the editable
''' values of another instance onto this one, so a caller can apply changes from a separate copy.
''' The key, the customer link, TypUID and the document settings of this instance stay as they were.
''' </summary>
Public Class Kundenprojekte

    ''' <summary>
    ''' Every collection navigation starts as an empty HashSet, so related items can be added
    ''' without a null check. Single-reference navigations such as Kunden or Tasks1 are left as
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        Me.Termine = New HashSet(Of Termine)
        Me.Kundenprojektpartner = New HashSet(Of Kundenprojektpartner)
        Me.Kundenprojektteilnehmer = New HashSet(Of Kundenprojektteilnehmer)
        Me.KundenprojektEvents = New HashSet(Of KundenprojektEvents)
        Me.Buchungen = New HashSet(Of Buchungen)
        Me.Vorgänge = New HashSet(Of Vorgänge)
        Me.Tasks = New HashSet(Of Tasks)
        Me.Budgets = New HashSet(Of Budgets)
        Me.TaskGoals = New HashSet(Of TaskGoals)
        Me.Aufgabenmappen = New HashSet(Of Aufgabenmappen)
    End Sub

    '''<summary>
    '''Kopiert die nicht identitäts-bestimmenden Feldwerte von dem übergebenen Projekt in das diesem Projekt
    '''</summary>
    Public Sub CopyFrom(project As Kundenprojekte)

        ' Passing Nothing makes the call do nothing, and all current values remain.
        If project IsNot Nothing Then

            ' Only scalar values are copied. KundenprojektUID, KundeUID, TypUID, DokumenteOrdner,
            ' DokumentePräfix, DokumenteSuffix and every navigation property keep the values this
            ' instance already had.
            Beginn = project.Beginn
            Beschreibung = project.Beschreibung
            Bezeichnung = project.Bezeichnung
            Budget = project.Budget
            Ende = project.Ende
            Farbe = project.Farbe
            GeplanteDauer = project.GeplanteDauer
            GruppeUID = project.GruppeUID
            IstDauer = project.IstDauer
            KategorieUID = project.KategorieUID
            Kosten = project.Kosten
            KundenbetriebUID = project.KundenbetriebUID
            Kürzel = project.Kürzel
            Prio = project.Prio
            Sichtbarkeitslevel = project.Sichtbarkeitslevel
            SortId = project.SortId
            StatusUID = project.StatusUID
            StandardAufgabenprojektUID = project.StandardAufgabenprojektUID
            StandardOberaufgabeUID = project.StandardOberaufgabeUID
            Storniert = project.Storniert

        End If

    End Sub

    Public Property KundenprojektUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Farbe As Integer
    Public Property SortId As Integer
    Public Property Beschreibung As String
    ''' <summary>
    ''' Nullable keys such as this one may hold Nothing, and CopyFrom carries Nothing across
    ''' unchanged rather than skipping it.
    ''' </summary>
    Public Property StatusUID As Nullable(Of Guid)
    Public Property KundeUID As Guid
    Public Property KundenbetriebUID As Nullable(Of Guid)
    Public Property KategorieUID As Nullable(Of Guid)
    Public Property Beginn As Date
    ''' <summary>
    ''' Ende may be Nothing while Beginn always holds a date, because only Ende is declared
    ''' nullable.
    ''' </summary>
    Public Property Ende As Nullable(Of Date)
    Public Property Sichtbarkeitslevel As Integer
    Public Property GeplanteDauer As Single
    Public Property Budget As Single
    Public Property IstDauer As Single
    Public Property Kosten As Single
    Public Property GruppeUID As Nullable(Of Guid)
    Public Property Prio As Integer
    Public Property Storniert As Boolean
    Public Property TypUID As Nullable(Of Guid)
    Public Property StandardAufgabenprojektUID As Nullable(Of Guid)
    Public Property StandardOberaufgabeUID As Nullable(Of Guid)
    Public Property DokumenteOrdner As String
    Public Property DokumentePräfix As String
    Public Property DokumenteSuffix As String

    ''' <summary>
    ''' CopyFrom never touches the navigation properties, and Overridable lets a derived type supply
    ''' its own implementation of each.
    ''' </summary>
    Public Overridable Property Termine As ICollection(Of Termine)
    Public Overridable Property Kunden As Kunden
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Kundenbetriebe As Kundenbetriebe
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kundenprojektpartner As ICollection(Of Kundenprojektpartner)
    Public Overridable Property Kundenprojektteilnehmer As ICollection(Of Kundenprojektteilnehmer)
    Public Overridable Property Statuswerte As Statuswerte
    Public Overridable Property KundenprojektEvents As ICollection(Of KundenprojektEvents)
    Public Overridable Property Buchungen As ICollection(Of Buchungen)
    Public Overridable Property Vorgänge As ICollection(Of Vorgänge)
    Public Overridable Property Typen As Typen
    Public Overridable Property Tasks As ICollection(Of Tasks)
    Public Overridable Property FST_Projekte As FST_Projekte
    ''' <summary>
    ''' Tasks1 is a single Tasks reference, separate from the Tasks collection, and the constructor
    ''' does not set it.
    ''' </summary>
    Public Overridable Property Tasks1 As Tasks
    Public Overridable Property Budgets As ICollection(Of Budgets)
    Public Overridable Property TaskGoals As ICollection(Of TaskGoals)
    Public Overridable Property Aufgabenmappen As ICollection(Of Aufgabenmappen)

End Class
