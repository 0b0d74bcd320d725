' Stores one record's settings as plain auto-properties: identifiers, text, Boolean flags,
' TimeSpan windows, factors, and option codes kept as Integers. Optional values use Nullable, so
' an unset value stays distinct from zero, midnight or an empty Guid. The Overridable properties
' link to related objects. Each collection-typed one starts as an empty HashSet, so a new instance
' can be iterated or added to without a Nothing check. The single-object references start as
' Nothing until assigned. Because the class is Partial, other declarations can add members to it
' without editing these.
Partial Public Class FST_Abrechnungsmodelle
    Public Property AbrechnungsmodellUID As System.Guid
    Public Property AbrechnungsmodellId As Integer
    Public Property Bezeichnung As String
    Public Property Storno As Boolean
    Public Property Kürzel As String
    Public Property Farbe As Integer
    Public Property SortId As Integer
    Public Property QuellTyp As Integer
    Public Property WerteTyp As Integer
    Public Property Wertefaktor As Single
    Public Property Mo As Boolean
    Public Property Di As Boolean
    Public Property Mi As Boolean
    Public Property [Do] As Boolean
    Public Property Fr As Boolean
    Public Property Sa As Boolean
    Public Property So As Boolean
    Public Property LohnartenSchlüssel As Integer
    Public Property LohnartenBezeichnung As String
    Public Property Anzeigegruppe As String
    Public Property AbhängigkeitenPrio As Nullable(Of Integer)
    Public Property NurWennBeginnAnVortag As Boolean
    Public Property IstEndzeitDesFolgetages As Boolean
    Public Property IntervallBeginn As TimeSpan
    Public Property IntervallEnde As TimeSpan
    Public Property NichtWennBeginnAnVortag As Boolean
    Public Property FT1 As Boolean
    Public Property FT2 As Boolean
    Public Property Faktorquelle As Integer
    Public Property AnzeigeSort As Nullable(Of Integer)
    Public Property MindestdauerInZeitraum As Nullable(Of Single)
    Public Property TagVorFT As Boolean
    Public Property TagVorFT2 As Boolean
    Public Property MehrarbeitsVergleich As Integer
    Public Property Pausenabzug As Boolean
    Public Property InklusivstundenAbziehen As Boolean
    Public Property VergleichsschwelleMin As Nullable(Of Decimal)
    Public Property VergleichsschwelleMax As Nullable(Of Decimal)
    Public Property GeldkontoUID As Nullable(Of System.Guid)
    Public Property KontoKategorieUID As Nullable(Of System.Guid)
    Public Property KontoGruppeUID As Nullable(Of System.Guid)
    Public Property KontenauswahlEinschränken As Boolean
    Public Property ZuschlagsgruppeUID As Nullable(Of System.Guid)
    Public Property WerteUmkehren As Integer
    Public Property BeginnOption As Integer
    Public Property EndeOption As Integer
    Public Property DauerOption As Integer
    Public Property BeginnZeit As TimeSpan
    Public Property EndeZeit As TimeSpan
    Public Property Dauer As Single
    Public Property KostenträgerQuelle As Integer
    Public Property KostenstellenQuelle As Integer
    Public Property Pausenabzugsmethode As Integer
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)
    Public Property QuellzeitraumVon As Integer
    Public Property QuellzeitraumBis As Integer
    Public Property BeschäftigungsstartTyp As Integer
    Public Property BeschäftigungsstartAb As Integer
    Public Property Kostenfaktor As Single
    Public Property TypUID As Nullable(Of System.Guid)
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Overridable Property Zuschlagsgruppen As Zuschlagsgruppen
    Public Overridable Property ADR_Abrechnungsmodelle As ICollection(Of ADR_Abrechnungsmodelle) = New HashSet(Of ADR_Abrechnungsmodelle)
    Public Overridable Property ADR_Beschäftigungen As ICollection(Of ADR_Beschäftigungen) = New HashSet(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_Fremdbeschäftigungen As ICollection(Of ADR_Fremdbeschäftigungen) = New HashSet(Of ADR_Fremdbeschäftigungen)
    Public Overridable Property ADR_ZeitkontoAusgleiche As ICollection(Of ADR_ZeitkontoAusgleiche) = New HashSet(Of ADR_ZeitkontoAusgleiche)
    Public Overridable Property FST_Abrechnungsmodelle_Fehlgründe As ICollection(Of FST_Abrechnungsmodelle_Fehlgründe) = New HashSet(Of FST_Abrechnungsmodelle_Fehlgründe)
    Public Overridable Property Geldkonten As Geldkonten
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property FST_Abrechnungsmodelle_Konten As ICollection(Of FST_Abrechnungsmodelle_Konten) = New HashSet(Of FST_Abrechnungsmodelle_Konten)
    Public Overridable Property FST_Abrechnungsmodelle_Standardzuweisungen As ICollection(Of FST_Abrechnungsmodelle_Standardzuweisungen) = New HashSet(Of FST_Abrechnungsmodelle_Standardzuweisungen)
    Public Overridable Property FST_Abrechnungsmodelle_Typen As ICollection(Of FST_Abrechnungsmodelle_Typen) = New HashSet(Of FST_Abrechnungsmodelle_Typen)
    Public Overridable Property Abrechnungen As ICollection(Of Abrechnungen) = New HashSet(Of Abrechnungen)
    Public Overridable Property FST_Lohnarten As ICollection(Of FST_Lohnarten) = New HashSet(Of FST_Lohnarten)
    Public Overridable Property FST_Lohnarten1 As ICollection(Of FST_Lohnarten) = New HashSet(Of FST_Lohnarten)
    Public Overridable Property Gruppen1 As Gruppen
    Public Overridable Property Kategorien1 As Kategorien
    Public Overridable Property Typen As Typen
    Public Overridable Property FST_Abrechnungsmodelle_Abschlussberechnungen As ICollection(Of FST_Abrechnungsmodelle_Abschlussberechnungen) = New HashSet(Of FST_Abrechnungsmodelle_Abschlussberechnungen)
    Public Overridable Property FST_Abrechnungsmodelle_Modellarten As ICollection(Of FST_Abrechnungsmodelle_Modellarten) = New HashSet(Of FST_Abrechnungsmodelle_Modellarten)
    Public Overridable Property FST_Abrechnungsmodelle_Exportoptionen As FST_Abrechnungsmodelle_Exportoptionen
    Public Overridable Property FST_Abrechnungsmodelle_Lohnbestandteile As ICollection(Of FST_Abrechnungsmodelle_Lohnbestandteile) = New HashSet(Of FST_Abrechnungsmodelle_Lohnbestandteile)
End Class
