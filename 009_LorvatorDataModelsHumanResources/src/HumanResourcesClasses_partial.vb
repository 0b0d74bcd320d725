' Adds CopyFrom methods to three entity classes. Each method overwrites the receiving instance's
' scalar properties with the values of another instance of the same type. The primary keys
' ArtikelUID, SetUID and PrintStyleUID are not copied, and neither are navigation properties or
' collections, so the target keeps its own identity and its relationships. Only the foreign key
' values move across. Callers can therefore refresh an existing tracked row from a template or
' edited copy without replacing the object.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure

Imports Lorvator
Imports Lorvator.Enums

Partial Public Class Vorgangsartikel

    ''' <summary>
    ''' Foreign keys such as GruppeUID, KategorieUID, GLKontoUID and BasisArtikelUID are copied, but
    ''' the Gruppen, Kategorien and GLKonten references on this instance are not touched. Code that
    ''' reads those navigations straight after the copy can still see the related rows loaded before
    ''' the copy.
    ''' </summary>
    Public Sub CopyFrom(article As Vorgangsartikel)

        With article
            Art = .Art
            ArtikelId = .ArtikelId
            Auflage = .Auflage
            BasisArtikelUID = .BasisArtikelUID
            Bezeichnung1 = .Bezeichnung1
            Bezeichnung2 = .Bezeichnung2
            BezeichnungLang = .BezeichnungLang
            GLKontoUID = .GLKontoUID
            GruppeUID = .GruppeUID

            ' The nullable validity dates are copied as they are, so a source with no end date
            ' also clears GültigBis on the target.
            GültigAb = .GültigAb
            GültigBis = .GültigBis
            IstFavorit = .IstFavorit
            KategorieUID = .KategorieUID

            Kürzel = .Kürzel
            MwStKontoAusserHaus = .MwStKontoAusserHaus
            MwStKontoEU = .MwStKontoEU
            MwStKontoNormal = .MwStKontoNormal
            MwStSatzAusserHaus = .MwStSatzAusserHaus
            MwStSatzEU = .MwStSatzEU
            MwStSatzNormal = .MwStSatzNormal
            ' The three price fields are taken as stored in the source. None is recalculated from
            ' MwStSatzNormal or the other rates, so they agree with each other only as far as they
            ' did in the source.
            PersonaleinsatzKosten = .PersonaleinsatzKosten
            PersonaleinsatzStunden = .PersonaleinsatzStunden
            PreisBrutto = .PreisBrutto
            PreisMwSt = .PreisMwSt
            PreisNetto = .PreisNetto
            Typ = .Typ
            Wareneinsatz = .Wareneinsatz
            Zusatz1 = .Zusatz1
            Zusatz2 = .Zusatz2
            Zusatz3 = .Zusatz3

        End With

    End Sub

End Class

Partial Public Class VorgangsSets

    Public Sub CopyFrom(processSet As VorgangsSets)
        ' A Nothing argument leaves every property of the target unchanged.
        If processSet Is Nothing Then
            Exit Sub
        End If
        With processSet
            Bezeichnung = .Bezeichnung
            Farbe = .Farbe
            GruppeUID = .GruppeUID
            ' The numeric Id is copied while SetUID is not, so after the copy both sets can carry
            ' the same Id under different keys.
            Id = .Id
            KategorieUID = .KategorieUID
            KundeUID = .KundeUID

        End With
    End Sub

End Class

Partial Public Class PrintStyles

    Public Sub CopyFrom(style As PrintStyles)
        ' Same early return as in VorgangsSets: Nothing leaves the target unchanged.
        If style Is Nothing Then Exit Sub

        With style
            Bezeichnung = .Bezeichnung
            BottomFarbe = .BottomFarbe
            BottomGröße = .BottomGröße
            BottomTyp = .BottomTyp
            Durchgestrichen = .Durchgestrichen
            Farbe = .Farbe
            Fett = .Fett
            Hintergrundfarbe = .Hintergrundfarbe
            Kursiv = .Kursiv
            Kürzel = .Kürzel
            Schriftart = .Schriftart
            Schriftfarbe = .Schriftfarbe
            Schriftgröße = .Schriftgröße
            TopFarbe = .TopFarbe
            TopGröße = .TopGröße
            TopTyp = .TopTyp
            Unterstrichen = .Unterstrichen
        End With
    End Sub

End Class
