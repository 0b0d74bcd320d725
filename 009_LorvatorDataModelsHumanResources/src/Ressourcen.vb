''' <summary>
''' Represents a resource record with links to related entities. One constructor starts with empty
''' collections; the other copies descriptive fields from an existing instance under a new identity.
''' </summary>
Public Class Ressourcen
	Public Sub New()
		Me.ReservierteRessourcen = New HashSet(Of ReservierteRessourcen)()
		Me.RessourcenPlanRessourcen = New HashSet(Of RessourcenPlanRessourcen)()
		Me.RessourcenSichtbarkeiten = New HashSet(Of RessourcenSichtbarkeiten)()
	End Sub

	''' <summary>
	''' Copies fields from reservierung, but gives the copy a fresh RessourceUID and uses
	''' ressourceId for both Id and SortId. Its three collections start empty and are not shared
	''' with the source, and its navigation properties are not copied.
	''' </summary>
	Public Sub New(reservierung As Ressourcen, ressourceId As Integer)
		Me.ReservierteRessourcen = New HashSet(Of ReservierteRessourcen)()
		Me.RessourcenPlanRessourcen = New HashSet(Of RessourcenPlanRessourcen)()
		Me.RessourcenSichtbarkeiten = New HashSet(Of RessourcenSichtbarkeiten)()

		' reservierung must not be Nothing, because each property read here would then throw a
		' NullReferenceException.
		Bezeichnung = reservierung.Bezeichnung
		Id = ressourceId
		TypUID = reservierung.TypUID
		RessourceUID = Guid.NewGuid()
		SortId = ressourceId
		AnzahlGäste	= reservierung.AnzahlGäste
		BetriebUID	= reservierung.BetriebUID
		Farbe = reservierung.Farbe
		GruppeUID= reservierung.GruppeUID
		KategorieUID = reservierung.KategorieUID
		MinutenJeZeiteinheit = reservierung.MinutenJeZeiteinheit
		Notiz = reservierung.Notiz
		PreisJeZeiteinheit = reservierung.PreisJeZeiteinheit
		RessourceBereichUID = reservierung.RessourceBereichUID

	End Sub

	Public Property RessourceUID As System.Guid
	Public Property RessourceBereichUID As Nullable(Of System.Guid)
	Public Property GruppeUID As Nullable(Of System.Guid)
	Public Property KategorieUID As Nullable(Of System.Guid)
	Public Property TypUID As System.Guid
	Public Property BetriebUID As System.Guid
	Public Property Bezeichnung As String
	Public Property PreisJeZeiteinheit As Decimal
	Public Property MinutenJeZeiteinheit As Integer
	Public Property AnzahlGäste As Integer
	Public Property Id As Integer
	Public Property SortId As Integer
	Public Property Farbe As Integer
	Public Property Notiz As String

	''' <summary>
	''' Neither constructor sets these Overridable members; only the three collections are
	''' initialised.
	''' </summary>
	Public Overridable Property FST_Betriebe As FST_Betriebe
	Public Overridable Property Gruppen As Gruppen
	Public Overridable Property Kategorien As Kategorien
	Public Overridable Property ReservierteRessourcen As ICollection(Of ReservierteRessourcen)
	Public Overridable Property RessourcenBereiche As RessourcenBereiche
	Public Overridable Property RessourceTypen As RessourceTypen
	Public Overridable Property RessourcenPlanRessourcen As ICollection(Of RessourcenPlanRessourcen)
	Public Overridable Property RessourcenSichtbarkeiten As ICollection(Of RessourcenSichtbarkeiten)

End Class
