Namespace EnumToEnumAssignments
    ''' <summary>
    ''' The group type that belongs to a category type: the reverse of the group-to-category mapping
    ''' of the group editor. A category type without a group of its own gets Abteilungen.
    ''' </summary>
    Public Class CategoryGroups
        Public Shared Function GetCategoryGroupTyp(typ As KategorieTypen) As GruppeTypen
            Select Case typ
                Case KategorieTypen.Taets
                    Return GruppeTypen.Tagesberichte
                Case KategorieTypen.Geldkonten
                    Return GruppeTypen.GeldkontoMetadaten
                Case KategorieTypen.FoodLeistungsarten
                    Return GruppeTypen.FoodAdnLeistungsarten
                Case KategorieTypen.Templates
                    Return GruppeTypen.DatenGrundlagenTemplates
                Case KategorieTypen.Dokumentenbereiche
                    Return GruppeTypen.DokumentenmanagementBereiche
                Case KategorieTypen.Dokumentenarten
                    Return GruppeTypen.DokumentenmanagementArten
                Case KategorieTypen.Fremdwörter
                    Return GruppeTypen.ÜbersetzungsassistentFremdwörter
                Case KategorieTypen.Arbeitsplatz
                    Return GruppeTypen.Arbeitsplätze
                Case KategorieTypen.Arbeitsbereich
                    Return GruppeTypen.Arbeitsbereiche
                Case KategorieTypen.Kundenart
                    Return GruppeTypen.DOSSEXPORT_KategorienKundenart
                Case KategorieTypen.Eigenfirmen
                    Return GruppeTypen.EigeneFirmen
                Case KategorieTypen.Deckungsart
                    Return GruppeTypen.Deckungsarten
                Case KategorieTypen.Korrespondenzart
                    Return GruppeTypen.Korrespondenzarten
            End Select
            ' The other pairs share their name, e.g. Klienten or Sprint.
            Dim group As GruppeTypen
            Return If([Enum].TryParse(typ.ToString, group), group, GruppeTypen.Abteilungen)
        End Function
    End Class
End Namespace
