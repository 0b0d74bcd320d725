Imports HumanResourcesEnums
Imports Xunit

Namespace HumanResourcesEnumsTests
    Public Class EnumNamesTests
        <Fact>
        Public Sub GermanNamesShortFormsAndFlagListsAreShown()
            Assert.Equal("Beschäftigt", EnumNames.GetGermanName(Beschäftigungsstatus.MitBeschäftigung))
            Assert.Equal("Auszubildender", EnumNames.GetGermanName(MitarbeiterKategorie.Azubi))
            Assert.Equal("Österreich", EnumNames.GetGermanName(Ländercodes.Austria))
            Assert.Equal(String.Empty, EnumNames.GetGermanName(Ländercodes.Empty))
            Assert.Equal("Nur Kompetenz", EnumNames.GetGermanName(TargetAllocationType.JustSkill))
            ' Passing True as the second argument selects the short form, so JustSkill yields
            ' "Komp." here instead of the "Nur Kompetenz" from the line above.
            Assert.Equal("Komp.", EnumNames.GetGermanName(TargetAllocationType.JustSkill, True))
            ' A combined flag value yields the label of each set flag, joined by ", ". The result
            ' lists Planzeile first although it is the second Or operand, so the output order does
            ' not follow the order in which flags are written.
            Assert.Equal("Planzeile, Unterbeschäftigung",
                         EnumNames.GetGermanName(EinsetzbarkeitTyp.Unterbeschäftigung Or EinsetzbarkeitTyp.Planzeile))
            Assert.Equal(String.Empty, EnumNames.GetGermanName(CType(0, EinsetzbarkeitTyp)))
        End Sub

        <Fact>
        Public Sub ValuesWithoutLabelFallBackToTheirNameOrNumber()
            ' How an unlabelled value is shown depends on the enum type. For Geschlecht it is the
            ' bare number, while ZeitenStatusEinsatz and LoginCodeArt put "Unbekannter Wert: "
            ' before it.
            Assert.Equal("99", EnumNames.GetGermanName(CType(99, Geschlecht)))
            Assert.Equal("Unbekannter Wert: 42", EnumNames.GetGermanName(CType(42, ZeitenStatusEinsatz)))
            Assert.Equal("Unbekannter Wert: 9", EnumNames.GetGermanName(CType(9, LoginCodeArt)))
            ' The expected text "Im Haus" has a space that the member name ImHaus lacks.
            Assert.Equal("Im Haus", EnumNames.GetGermanName(TerminLocations.ImHaus))
        End Sub
    End Class
End Namespace
