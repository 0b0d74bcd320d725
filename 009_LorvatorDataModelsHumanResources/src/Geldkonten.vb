''' <summary>
''' Holds one money account's record: its identifying and grouping keys, display settings, validity
''' dates, balance thresholds, voucher-number and document-filing options. It also holds references
''' to related objects and collections of dependent records. The constructor makes every collection
''' an empty set, while single references start as Nothing until assigned. The class refers to its
''' own type through two collections and two single references.
''' </summary>
Public Class Geldkonten

    ''' <summary>
    ''' An empty HashSet for each collection lets callers add to or count a new instance without a
    ''' null check. Single-object references such as FST_Betriebe, Typen, Geldkonten2 and
    ''' Geldkonten3 are not created here.
    ''' </summary>
    Public Sub New()
        Me.AbgeschlosseneTage = New HashSet(Of AbgeschlosseneTage)
        Me.Bestandsausgleiche = New HashSet(Of Bestandsausgleiche)
        Me.CockpitElemente = New HashSet(Of CockpitElemente)
        Geldkonten1 = New HashSet(Of Geldkonten)
        Geldkonten11 = New HashSet(Of Geldkonten)
        Me.FST_Vertragsartikel = New HashSet(Of FST_Vertragsartikel)
        Me.Buchungen = New HashSet(Of Buchungen)
        Me.Buchungsvorlagen = New HashSet(Of Buchungsvorlagen)
        Me.Nebenkassen = New HashSet(Of Nebenkassen)
        Me.FST_Abrechnungsmodelle = New HashSet(Of FST_Abrechnungsmodelle)
        Me.KontoGeldkonten = New HashSet(Of KontoGeldkonten)
        Me.StandardGeldkonten = New HashSet(Of StandardGeldkonten)
        Me.FST_Abrechnungsmodelle_Exportoptionen = New HashSet(Of FST_Abrechnungsmodelle_Exportoptionen)
        Me.KassenbuchMatchings = New HashSet(Of KassenbuchMatchings)
    End Sub

    Public Property GeldkontoUID As Guid
    ''' <summary>
    ''' Nullable Guid keys and dates hold Nothing when no value is set, unlike BetriebUID and
    ''' AbteilungUID, which always carry a Guid.
    ''' </summary>
    Public Property ParentUID As Guid?
    Public Property StammUID As Guid?
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid
    Public Property TypUID As Guid?
    Public Property SymbolUID As Guid?
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Farbe As Integer
    ''' <summary>
    ''' Both validity bounds are optional; the class itself neither checks that GültigAb precedes
    ''' GültigBis nor applies them anywhere.
    ''' </summary>
    Public Property GültigAb As Date?
    Public Property GültigBis As Date?
    Public Property FiBuKonto As Integer
    Public Property Warnbestand As Single
    Public Property Mindestbestand As Single
    ''' <summary>
    ''' Without an access modifier, a property in a Visual Basic class is Public, so Dimension,
    ''' StrdKontoDivMinus, StrdKontoDivPlus and KategorieUID are as reachable as the others.
    ''' </summary>
    Property Dimension As String
    Public Property KassensturzTyp As Integer
    Public Property EndbestandTyp As Integer
    Public Property AbschlussTyp As Integer
    Public Property Sichtbarkeitslevel As Integer
    Property StrdKontoDivMinus As Single?
    Property StrdKontoDivPlus As Single?
    Property KategorieUID As Guid?
    Public Property GruppeUID As Guid?
    Public Property BelegNrAuto As Integer
    Public Property BelegNrIntervall As Integer
    Public Property BelegNrOption As Integer
    Public Property BelegNrPräfix As String
    Public Property BelegNrSuffix As String
    Public Property BuchungenProTag As Integer
    Public Property Typ As Integer
    Public Property KontoNr As Integer
    Public Property DokumenteOrdner As String
    Public Property DokumentePräfix As String
    Public Property DokumenteSuffix As String

    ''' <summary>
    ''' Overridable lets a derived class replace these reference and collection properties, for
    ''' example to fill them on first access.
    ''' </summary>
    Overridable Property FST_Abteilungen As FST_Abteilungen
    Overridable Property FST_Betriebe As FST_Betriebe
    Overridable Property Gruppen As Gruppen
    Overridable Property Kategorien As Kategorien
    Overridable Property Typen As Typen
    Overridable Property AbgeschlosseneTage As ICollection(Of AbgeschlosseneTage)
    Overridable Property Bestandsausgleiche As ICollection(Of Bestandsausgleiche)
    Overridable Property CockpitElemente As ICollection(Of CockpitElemente)
    ''' <summary>
    ''' Geldkonten1 and Geldkonten11 are collections of other accounts, while Geldkonten2 and
    ''' Geldkonten3 each point to one account.
    ''' </summary>
    Overridable Property Geldkonten1 As ICollection(Of Geldkonten)
    Overridable Property Geldkonten2 As Geldkonten
    Overridable Property Geldkonten11 As ICollection(Of Geldkonten)
    Overridable Property Geldkonten3 As Geldkonten
    Overridable Property Symbole As Symbole
    Overridable Property FST_Vertragsartikel As ICollection(Of FST_Vertragsartikel)
    Overridable Property Buchungen As ICollection(Of Buchungen)
    Overridable Property Buchungsvorlagen As ICollection(Of Buchungsvorlagen)
    Overridable Property Nebenkassen As ICollection(Of Nebenkassen)
    Overridable Property FST_Abrechnungsmodelle As ICollection(Of FST_Abrechnungsmodelle)
    Overridable Property KontoGeldkonten As ICollection(Of KontoGeldkonten)
    Overridable Property StandardGeldkonten As ICollection(Of StandardGeldkonten)
    Overridable Property FST_Abrechnungsmodelle_Exportoptionen As ICollection(Of FST_Abrechnungsmodelle_Exportoptionen)
    Overridable Property KassenbuchMatchings As ICollection(Of KassenbuchMatchings)

End Class
