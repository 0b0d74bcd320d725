''' <summary>
''' Entity row for an attached document that holds linking IDs, file location, visibility level and
''' validity dates, with Overridable navigation properties that Entity Framework can lazy-load.
''' CopyFrom overwrites every scalar property except AnhangUID with the values from the given
''' instance, so a copy keeps its own identity. Navigation properties such as Gruppen or
''' BinäreObjekte are not copied; the copy only carries the foreign-key values, and the related
''' objects must be resolved from those. Passing Nothing fails with a NullReferenceException on the
''' first property read, before anything has been assigned.
''' </summary>
Public Class Anhänge
#Region "Properties"
    Public Property AnhangUID As System.Guid
    Public Property ObjektUID As Nullable(Of System.Guid)
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Property LinkUID As System.Guid
    Public Property LinkTyp As Integer
    Public Property DokumentTyp As Integer
    Public Property SichtbarkeitsLevel As Integer
    Public Property Notiz As String
    Public Property Titel As String
    Public Property BasisordnerUID As Nullable(Of System.Guid)
    Public Property Unterordner As String
    Public Property Datei As String
    Public Property Bemerkung As String
    Public Property ErstellerUID As System.Guid
    Public Property ErstelltAm As Date
    Public Property GültigVon As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)
    Public Property Passwort As String
#End Region

#Region "Navigation Properties"
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Basisordner As Basisordner
    Public Overridable Property BinäreObjekte As BinäreObjekte
#End Region

#Region "Public Methods"
    Public Sub CopyFrom(document As Anhänge)
        DokumentTyp = document.DokumentTyp
        GruppeUID = document.GruppeUID
        KategorieUID = document.KategorieUID
        LinkUID = document.LinkUID
        Notiz = document.Notiz
        ObjektUID = document.ObjektUID
        SichtbarkeitsLevel = document.SichtbarkeitsLevel
        BasisordnerUID = document.BasisordnerUID
        Bemerkung = document.Bemerkung
        Datei = document.Datei
        ErstellerUID = document.ErstellerUID
        ErstelltAm = document.ErstelltAm
        GültigBis = document.GültigBis
        GültigVon = document.GültigVon
        LinkTyp = document.LinkTyp
        Passwort = document.Passwort
        Titel = document.Titel
        Unterordner = document.Unterordner
    End Sub
#End Region
End Class
