''' <summary>
''' Holds one booking account as plain data: numeric codes, display text, tax, fee and default
''' settings, and links to related records. Each optional link is a Guid? key, which is Nothing when
''' unset, alongside an object reference. No code here keeps a key and its reference in step, so
''' whoever fills the object must set both. Each collection starts as an empty HashSet, so a new
''' instance never returns Nothing for it.
''' </summary>
Public Class Konten
    ''' <summary>
    ''' This key is non-nullable, so a new instance holds Guid.Empty until it is assigned.
    ''' </summary>
    Public Property BuchungskontoUID As Guid
    ''' <summary>
    ''' Guid? keys like this one are Nothing when there is no link, and their matching reference
    ''' properties below are assigned separately.
    ''' </summary>
    Public Property KategorieUID As Guid?
    Public Property GruppeUID As Guid?
    Public Property GLKontoUID As Guid?
    Public Property SymbolUID As Guid?
    Public Property KontoNr As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property MwSt As Single
    Public Property MwStKonto As Integer
    Public Property Tageslosung As Integer
    Public Property DATEVKonto As Integer
    Public Property DATEVMwStSchlüssel As Integer
    Public Property StandardTyp As Integer
    Public Property StandardBetrag As Single
    Public Property Aktiv As Boolean
    Public Property Sichtbarkeitslevel As Integer
    Public Property ImportNr As Integer
    Public Property ExportNr As Integer
    Public Property ZeitreihenObjekt As Integer

    Public Property GebührTyp As Integer
    Public Property Gebührenfaktor As Single
    Public Property Gebührenpauschale As Single

    Public Property Leistungsanpassung As Integer
    Public Property Mitarbeiterauswahl As Integer
    Public Property Standardmitarbeiter As Guid?
    Public Property Partnerauswahl As Integer
    Public Property Standardpartner As Guid?

    Public Property Auswertungsberücksichtigung As Integer

    ''' <summary>
    ''' Unlike the optional keys, the firm key is a plain Guid and starts as Guid.Empty.
    ''' </summary>
    Public Property FirmaUID As Guid
    Public Property TagesberichtgruppeUID As Guid?

    Public Property AnGeldkontenGebunden As Boolean

    ''' <summary>
    ''' Navigation properties are Overridable, so a derived class can replace how they are read and
    ''' set.
    ''' </summary>
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property CockpitElemente As ICollection(Of CockpitElemente) = New HashSet(Of CockpitElemente)
    Public Overridable Property GLKonten As GLKonten
    Public Overridable Property Symbole As Symbole
    Public Overridable Property Splittbuchungen As ICollection(Of Splittbuchungen) = New HashSet(Of Splittbuchungen)
    Public Overridable Property Planzahlen As ICollection(Of Planzahlen) = New HashSet(Of Planzahlen)
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Partner As Partner
    Public Overridable Property Buchungen As ICollection(Of Buchungen) = New HashSet(Of Buchungen)
    Public Overridable Property FST_Firmen As FST_Firmen
    ''' <summary>
    ''' This second reference of type Gruppen sits beside Gruppen, and this class does not tie it to
    ''' any of the key fields.
    ''' </summary>
    Public Overridable Property Gruppen1 As Gruppen
    Public Overridable Property BuchungsvorlagenElemente As ICollection(Of BuchungsvorlagenElemente) = New HashSet(Of BuchungsvorlagenElemente)
    Public Overridable Property FST_Abrechnungsmodelle_Konten As ICollection(Of FST_Abrechnungsmodelle_Konten) = New HashSet(Of FST_Abrechnungsmodelle_Konten)
    Public Overridable Property KontoGeldkonten As ICollection(Of KontoGeldkonten) = New HashSet(Of KontoGeldkonten)
    Public Overridable Property FST_Abrechnungsmodelle_Exportoptionen As ICollection(Of FST_Abrechnungsmodelle_Exportoptionen) = New HashSet(Of FST_Abrechnungsmodelle_Exportoptionen)

End Class
