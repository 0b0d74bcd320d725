' Defines an article record with net, tax and gross amounts, account numbers and optional Guid
' links to account, category, group and GL records, each paired with a reference property.
Imports System.ComponentModel.DataAnnotations

Public Class FST_Vertragsartikel

    ''' <summary>
    ''' Starts Vertragsobjekte as an empty set, so code can add to it right after construction
    ''' without a Nothing check.
    ''' </summary>
    Public Sub New()
        Me.Vertragsobjekte = New HashSet(Of Vertragsobjekte)()

    End Sub

    Public Property ArtikelUID As Guid
    Public Property ArtikelNr As Int32

    Public Property Bezeichnung As String
    Public Property Kürzel As String

    
    Public Property SortId As Int32
    Public Property Farbe As Int32


    ''' <summary>
    ''' The three amounts are stored independently; nothing here derives Brutto from Netto and MwSt.
    ''' </summary>
    Public Property StandardBetragNetto As Single

    Public Property StandardBetragMwSt As Single
    Public Property StandardBetragBrutto As Single
    Public Property GültigAb As Date

    Public Property GültigBis As Date?


    Public Property Erlöskonto As Int32

    Public Property Notiz As String
    Public Property FibuKonto As Int32

    Public Property GeldkontoUID As Guid?

    Public Property KategorieUID As Guid?
    Public Property GruppeUID As Guid?
    Public Property GLKontoUID As Guid?



    Public Property Storno As Boolean

    Public Property Exportkonto As Int32?

    Public Overridable Property Vertragsobjekte As ICollection(Of Vertragsobjekte)
    Public Overridable Property Geldkonten As Geldkonten
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property GLKonten As GLKonten

End Class
