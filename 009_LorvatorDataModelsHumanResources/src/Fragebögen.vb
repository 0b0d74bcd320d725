''' <summary>
''' Plain data classes describe questionnaires, the points in time they apply to, their assignment
''' to organisational units, and their questions. Fragebögen is the hub: FragebogenZeitpunkte,
''' FragebogenZuordnungen and Fragen each hold a FragebogenUID plus an Overridable reference back to
''' it, while Fragebögen exposes collections of them. The classes hold no logic, so changing a UID
''' property leaves its matching reference untouched, and the reverse. The constructors only give
''' the collection properties empty sets.
''' </summary>
Public Class FragebogenZeitpunkte

    Public Property ZeitpunktUID As System.Guid
    Public Property FragebogenUID As System.Guid
    Public Property Zeitpunkt As Integer
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)
    Public Property HinweisTyp As Integer
    Public Property ZeitBisAbgabe As Integer
    Public Property IntervallTyp As Integer
    Public Property IntervallWert As Integer

    Public Overridable Property Fragebögen As Fragebögen

End Class

Public Class FragebogenZuordnungen

    ''' <summary>
    ''' All four unit keys are non-nullable Guids, unlike the nullable category and group keys on
    ''' Fragebögen, so an assignment carries a value at every level; an unset one keeps the Guid
    ''' default rather than Nothing.
    ''' </summary>
    Public Property ZuordnungUID As System.Guid
    Public Property FragebogenUID As System.Guid
    Public Property OrganisationUID As System.Guid
    Public Property FirmaUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property FST_Organisationen As FST_Organisationen
    Public Overridable Property Fragebögen As Fragebögen

End Class

Public Class Fragebögen
    Public Property FragebogenUID As System.Guid
    Public Property KategorieUID As Nullable(Of Guid)
    Public Property GruppeUID As Nullable(Of Guid)
    Public Property ModellUID As Nullable(Of Guid)
    Public Property BezeichnungExtern As String
    Public Property BezeichnungIntern As String
    Public Property Kürzel As String
    Public Property IdPrefix As String
    Public Property ID As Integer
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Storno As Boolean
    Public Property ErfassenBei As Integer
    ''' <summary>
    ''' Unlike GültigAb and GültigBis on FragebogenZeitpunkte, which are declared as Date, these use
    ''' DateTime; in Visual Basic both name the same type.
    ''' </summary>
    Public Property GültigAb As Nullable(Of DateTime)
    Public Property GültigBis As Nullable(Of DateTime)
    Public Property ErstelltAm As DateTime
    Public Property ErstelltVon As Guid
    Public Property GeändertAm As Nullable(Of DateTime)
    Public Property GeändertVon As Nullable(Of Guid)
    Public Property Hinweis As String
    Public Property Bemerkung As String

    ''' <summary>
    ''' Each collection starts as an empty HashSet, so callers can Add to a new questionnaire
    ''' without a null check. Fragen, FragebogenZuordnungen and FragebogenZeitpunkte do not override
    ''' Equals, so these sets tell items apart by reference only: two separate objects with the same
    ''' UID both stay in the set.
    ''' </summary>
    Public Sub New()
        Me.Stellenfragebögen = New HashSet(Of Stellenfragebögen)()
        Me.FragebogenZuordnungen = New HashSet(Of FragebogenZuordnungen)()
        Me.Fragen = New HashSet(Of Fragen)()
        Me.FragebogenErfassungen = New HashSet(Of FragebogenErfassungen)()
        Me.FragebogenZeitpunkte = New HashSet(Of FragebogenZeitpunkte)()
    End Sub

    Public Overridable Property Stellenfragebögen As ICollection(Of Stellenfragebögen)
    ''' <summary>
    ''' Both user references have the same type and differ only by name; nothing here ties either
    ''' one to ErstelltVon or GeändertVon.
    ''' </summary>
    Public Overridable Property FST_Benutzer As FST_Benutzer
    Public Overridable Property FST_Benutzer1 As FST_Benutzer
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property FragebogenBilder As FragebogenBilder
    Public Overridable Property Neigungsmodelle As Neigungsmodelle
    Public Overridable Property FragebogenZuordnungen As ICollection(Of FragebogenZuordnungen)
    Public Overridable Property Fragen As ICollection(Of Fragen)
    Public Overridable Property FragebogenErfassungen As ICollection(Of FragebogenErfassungen)
    Public Overridable Property FragebogenZeitpunkte As ICollection(Of FragebogenZeitpunkte)

End Class

Public Class Fragen
    Public Property FrageUID As System.Guid
    Public Property FragebogenUID As System.Guid
    ''' <summary>
    ''' Category and group are optional here as on Fragebögen; nothing checks that a question's
    ''' values match those of its questionnaire.
    ''' </summary>
    Public Property KategorieUID As Nullable(Of Guid)
    Public Property GruppeUID As Nullable(Of Guid)
    Public Property Titel As String
    Public Property Kürzel As String
    Public Property IdPrefix As String
    Public Property Id As Integer
    Public Property SortId As Integer
    Public Property Frage As String
    Public Property Bemerkung As String
    Public Property Storno As Boolean
    Public Property ErstelltAm As DateTime
    Public Property ErstelltVon As Guid
    Public Property GeändertAm As Nullable(Of DateTime)
    Public Property GeändertVon As Nullable(Of Guid)
    Public Property MaxPunkte As Decimal
    Public Property PunkteFaktor As Decimal
    Public Property MöglicheAntworten As Integer
    Public Property LeiterFrage As String
    Public Property LeiterBemerkung As String
    Public Overridable Property FST_Benutzer As FST_Benutzer
    Public Overridable Property FST_Benutzer1 As FST_Benutzer
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Durchführungsantworten As ICollection(Of Durchführungsantworten)
    Public Overridable Property Fragebögen As Fragebögen
    Public Overridable Property Antwortmöglichkeiten As ICollection(Of Antwortmöglichkeiten)

    ''' <summary>
    ''' Same empty-set setup as on Fragebögen: both collections are usable on a freshly constructed
    ''' question unless a caller later assigns Nothing.
    ''' </summary>
    Public Sub New()
        Me.Durchführungsantworten = New HashSet(Of Durchführungsantworten)()
        Me.Antwortmöglichkeiten = New HashSet(Of Antwortmöglichkeiten)()
    End Sub
End Class
