' Entity for an article used in processes. It holds three descriptions, gross, net and tax prices,
' cost of goods and staff hours and costs. It carries three tax rates with matching account
' numbers for normal, out-of-house and EU cases, an optional validity range and an optional base
' article key. Group, category and general-ledger account links are nullable Guid keys with
' Overridable navigations that Entity Framework can lazy-load. The constructor starts
' Vorgangspositionen as an empty HashSet so that new positions can be attached at once.
Partial Public Class Vorgangsartikel

    Public Sub New()
        Me.Vorgangspositionen = New HashSet(Of Vorgangspositionen)
    End Sub

    Public Property ArtikelUID As Guid
    Public Property KategorieUID As Nullable(Of Guid)
    Public Property GruppeUID As Nullable(Of Guid)
    Public Property ArtikelId As Integer
    Public Property Bezeichnung1 As String
    Public Property Bezeichnung2 As String
    Public Property BezeichnungLang As String
    Public Property PreisBrutto As Decimal
    Public Property PreisNetto As Decimal
    Public Property PreisMwSt As Decimal
    Public Property Wareneinsatz As Decimal
    Public Property PersonaleinsatzStunden As Decimal
    Public Property PersonaleinsatzKosten As Decimal
    Public Property MwStSatzNormal As Decimal
    Public Property MwStSatzAusserHaus As Decimal
    Public Property MwStSatzEU As Decimal
    Public Property MwStKontoNormal As Integer
    Public Property MwStKontoAusserHaus As Integer
    Public Property MwStKontoEU As Integer
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)
    Public Property BasisArtikelUID As Nullable(Of Guid)
    Public Property Auflage As String
    Public Property Typ As Integer
    Public Property Art As Integer
    Public Property Zusatz1 As String
    Public Property Zusatz2 As String
    Public Property Zusatz3 As String
    Public Property Kürzel As String
    Public Property IstFavorit As Boolean
    Public Property GLKontoUID As Nullable(Of Guid)

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property GLKonten As GLKonten
    Public Overridable Property Vorgangspositionen As ICollection(Of Vorgangspositionen)

End Class
