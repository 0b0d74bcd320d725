''' <summary>
''' Plain property containers with no behaviour: each class pairs a Guid import key with a
''' BestandId, its own integer id and a GeändertAm timestamp, the article class also holds nullable
''' ids matching the id fields of the group and category classes, and each other class has
''' Bezeichnung, Kürzel and SortId.
''' </summary>
Public Class ZeitraumUmsätzeArtikel

#Region "Properties"

    Public Property ImportArtikelUID As Guid
    Public Property BestandId As Integer
    Public Property ArtikelId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    ''' <summary>
    ''' These four ids are nullable, unlike the other ids, so an article can be left without them;
    ''' they default to Nothing rather than 0.
    ''' </summary>
    Public Property WarengruppeId As Integer?
    Public Property HauptgruppeId As Integer?
    Public Property HauptkategorieId As Integer?
    Public Property KategorieId As Integer?
    ''' <summary>
    ''' Decimal keeps both tax values exact; nothing here limits their range or scale.
    ''' </summary>
    Public Property MwStImHaus As Decimal
    Public Property MwStAusserHaus As Decimal
    ''' <summary>
    ''' With no constructor, this DateTime and the Guid key stay at DateTime.MinValue and Guid.Empty
    ''' until assigned.
    ''' </summary>
    Public Property GeändertAm As DateTime

#End Region

End Class

Public Class ZeitraumUmsätzeBediener

#Region "Properties"

    Public Property ImportBedienerUID As Guid
    Public Property BestandId As Integer
    Public Property BedienerId As Integer
    Public Property Name As String
    Public Property Vorname As String
    Public Property Rufname As String
    Public Property Gruppe As Integer
    ''' <summary>
    ''' Nullable, so an operator may have no key number, while SchlüsselKey is a separate String.
    ''' </summary>
    Public Property Schlüssel As Integer?
    Public Property SchlüsselKey As String
    Public Property Passwort As String
    Public Property GeändertAm As DateTime

#End Region

End Class

Public Class ZeitraumUmsätzeHauptgruppen

#Region "Properties"

    Public Property ImportHauptgruppeUID As Guid
    Public Property BestandId As Integer
    Public Property HauptgruppeId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property GeändertAm As DateTime

#End Region

End Class

Public Class ZeitraumUmsätzeHauptkategorien

#Region "Properties"

    Public Property ImportHauptkategorieUID As Guid
    Public Property BestandId As Integer
    Public Property HauptkategorieId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property GeändertAm As DateTime

#End Region

End Class

''' <summary>
''' Same shape as the Hauptgruppen, Hauptkategorien, Kategorien and Kostenstellen classes, differing
''' only in the names of the import key and id properties.
''' </summary>
Public Class ZeitraumUmsätzeKassen

#Region "Properties"

    Public Property ImportKasseUID As Guid
    Public Property BestandId As Integer
    Public Property KasseId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property GeändertAm As DateTime

#End Region

End Class

Public Class ZeitraumUmsätzeKategorien

#Region "Properties"

    Public Property ImportKategorieUID As Guid
    Public Property BestandId As Integer
    Public Property KategorieId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property GeändertAm As DateTime

#End Region

End Class

Public Class ZeitraumUmsätzeKostenstellen

#Region "Properties"

    Public Property ImportKostenstelleUID As Guid
    Public Property BestandId As Integer
    Public Property KostenstelleId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    ''' <summary>
    ''' SortId is kept apart from the id, and nothing in this class enforces its uniqueness.
    ''' </summary>
    Public Property SortId As Integer
    Public Property GeändertAm As DateTime

#End Region

End Class
