' Maps values of many enums to German display texts through one overloaded shared function,
' GetGermanName, with one overload per enum type. The compiler picks the overload from the static
' type of the argument, so each call is an independent lookup with no shared state and no required
' call order. Each overload is a Select Case over the members it knows, and anything else reaches
' Case Else. Most Else branches return the value's own ToString; seven return a "Unbekannter Wert:
' " text instead. Two overloads can return a short acronym, and the EinsetzbarkeitTyp overload
' reads its argument as a bit set and joins the texts of all contained members.
Imports BaseMemberEnums

''' <summary>
''' Has only shared functions and no fields, so no instance is ever needed. Support for another enum
''' is added as one more GetGermanName overload with its own Select Case and fallback, leaving the
''' existing overloads unchanged.
''' </summary>
Public Class EnumNames
    ''' <summary>
    ''' The two handled members get texts equal to their member names, so for them the result
    ''' matches ToString; the explicit cases still let a text change here without renaming the enum
    ''' member.
    ''' </summary>
    Public Shared Function GetGermanName([base] As UrlaubsberechnungsbasisEnum) As String
        Select Case [base]
            Case UrlaubsberechnungsbasisEnum.Monat
                Return "Monat"
            Case UrlaubsberechnungsbasisEnum.Tag
                Return "Tag"
            Case Else
                ' Any member without a Case, or an integer cast to the enum that matches no
                ' member, lands here. Enum.ToString returns the member name, or the decimal number
                ' when no member matches (a cast value 7 gives "7"), so this branch never returns
                ' Nothing.
                Return [base].ToString
        End Select
    End Function

    ''' <summary>
    ''' Only Mitarbeiter has an explicit text; every other PropertyScope member is shown through its
    ''' identifier by the Else branch.
    ''' </summary>
    Public Shared Function GetGermanName(scope As PropertyScope) As String
        Select Case scope
            Case PropertyScope.Mitarbeiter
                Return "Mitarbeiter"
            Case Else
                Return scope.ToString
        End Select
    End Function

    ''' <summary>
    ''' Returns operator symbols rather than words: Gleich gives "=" and Ungleich gives "&lt;&gt;".
    ''' Every other operator member falls back to its identifier, so a list mixing them can show
    ''' symbols next to words.
    ''' </summary>
    Public Shared Function GetGermanName(op As Vergleichsoperatoren) As String
        Select Case op
            Case Vergleichsoperatoren.Gleich
                Return "="
            Case Vergleichsoperatoren.Ungleich
                Return "<>"
            Case Else
                Return op.ToString
        End Select
    End Function

    ''' <summary>
    ''' getAcronym is optional and defaults to False, so a one-argument call returns the long text.
    ''' With True each handled member returns a short form ending in a dot, for example Minimum
    ''' gives "Min." instead of "Minimum" and JustSkill gives "Komp." instead of "Nur Kompetenz".
    ''' </summary>
    Public Shared Function GetGermanName(
        type As TargetAllocationType,
        Optional getAcronym As Boolean = False
        ) As String
        Select Case type
            Case TargetAllocationType.Best
                Return If(getAcronym, "Bes.", "Beste")
            Case TargetAllocationType.JustSkill
                Return If(getAcronym, "Komp.", "Nur Kompetenz")
            Case TargetAllocationType.Minimum
                Return If(getAcronym, "Min.", "Minimum")
            Case TargetAllocationType.Normal
                Return If(getAcronym, "Nor.", "Normal")
            ' The fallback ignores getAcronym, so an unhandled value returns its full identifier
            ' whichever form was asked for.
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' All four handled status texts match their member names, umlauts included, since VB
    ''' identifiers may contain them.
    ''' </summary>
    Public Shared Function GetGermanName(status As BewerbungsterminStatusInternals) As String
        Select Case status
            Case BewerbungsterminStatusInternals.Abgesagt
                Return "Abgesagt"
            Case BewerbungsterminStatusInternals.Bestätigt
                Return "Bestätigt"
            Case BewerbungsterminStatusInternals.Fertig
                Return "Fertig"
            Case BewerbungsterminStatusInternals.Unbestätigt
                Return "Unbestätigt"
            Case Else
                Return status.ToString
        End Select
    End Function

    ''' <summary>
    ''' Several texts differ from the member names: MitBeschäftigung gives "Beschäftigt", ZurProbe
    ''' gives "Probearbeit" and Archiv gives "Im Bewerbungsarchiv". A displayed text therefore
    ''' cannot be turned back into the member with Enum.Parse.
    ''' </summary>
    Public Shared Function GetGermanName(employmentStatus As Beschäftigungsstatus) As String
        Select Case employmentStatus
            Case Beschäftigungsstatus.Alle
                Return "Alle"
            Case Beschäftigungsstatus.Keine
                Return "Keine"
            Case Beschäftigungsstatus.OhneBeschäftigung
                Return "Ohne Beschäftigung"
            Case Beschäftigungsstatus.MitBeschäftigung
                Return "Beschäftigt"
            Case Beschäftigungsstatus.ZurProbe
                Return "Probearbeit"
            Case Beschäftigungsstatus.Ruhend
                Return "Ruhend"
            Case Beschäftigungsstatus.InBewerbung
                Return "In Bewerbung"
            Case Beschäftigungsstatus.Archiv
                Return "Im Bewerbungsarchiv"
            Case Else
                Return employmentStatus.ToString
        End Select
    End Function

    ''' <summary>
    ''' Two answer states are mapped, and any other value is shown by its identifier.
    ''' </summary>
    Public Shared Function GetGermanName(questionAnswerStatus As FragenStatusInternals) As String
        Select Case questionAnswerStatus
            Case FragenStatusInternals.Beantwortet
                Return "Beantwortet"
            Case FragenStatusInternals.Offen
                Return "Offen"
            Case Else
                Return questionAnswerStatus.ToString
        End Select
    End Function

    ''' <summary>
    ''' Member names are split into separate words with the second word lower case, so
    ''' KomplettBesetzt becomes "Komplett besetzt" and AlleNichtBeendete becomes "Alle nicht
    ''' beendete".
    ''' </summary>
    Public Shared Function GetGermanName(vacancyState As StellenStatusEnum) As String
        Select Case vacancyState
            Case StellenStatusEnum.AlleNichtBeendete
                Return "Alle nicht beendete"
            Case StellenStatusEnum.Beendet
                Return "Beendet"
            Case StellenStatusEnum.KomplettBesetzt
                Return "Komplett besetzt"
            Case StellenStatusEnum.KomplettUnbesetzt
                Return "Komplett unbesetzt"
            Case StellenStatusEnum.TeilweiseBesetzt
                Return "Teilweise besetzt"
            Case StellenStatusEnum.VorbereitungAbgeschlossen
                Return "Vorbereitung abgeschlossen"
            Case StellenStatusEnum.VorbereitungGestartet
                Return "Vorbereitung gestartet"
            Case Else
                Return vacancyState.ToString
        End Select
    End Function

    ''' <summary>
    ''' Unlike the TargetAllocationType overload, the acronyms here carry no trailing dot. The
    ''' Bewerbung member maps to "Allgemein" / "Alg" rather than to its own name.
    ''' </summary>
    Public Shared Function GetGermanName(linkTyp As ProContraLinkTypen,
                                         Optional getAcronym As Boolean = False) As String
        Select Case linkTyp
            Case ProContraLinkTypen.Bewerbung
                Return If(getAcronym, "Alg", "Allgemein")
            Case ProContraLinkTypen.Lebenslaufstation
                Return If(getAcronym, "LL", "Lebenslauf")
            Case ProContraLinkTypen.Kompetenz
                Return If(getAcronym, "Kom", "Kompetenz")
            Case ProContraLinkTypen.Beschäftigung
                Return If(getAcronym, "Bes", "Beschäftigung")
            Case ProContraLinkTypen.Dokument
                Return If(getAcronym, "Dok", "Dokument")
            Case Else
                ' For unhandled members the acronym is the identifier with its first three
                ' characters removed by Substring(3). An eight-letter name keeps its last five
                ' letters, and a three-letter name gives an empty string. The identifier must be
                ' at least three characters long, or Substring throws ArgumentOutOfRangeException.
                Return If(getAcronym, linkTyp.ToString.Substring(3), linkTyp.ToString)
        End Select
    End Function

    ''' <summary>
    ''' Reads Status as a combination of bit flags and returns the texts of every handled member
    ''' whose bits are all set, joined by ", ". Unlike the other overloads there is no fallback to
    ''' ToString, so members without a Case contribute nothing.
    ''' </summary>
    Public Shared Function GetGermanName(Status As EinsetzbarkeitTyp) As String
        ' Collects the texts in the order the loop meets the members; the order of the Case lines
        ' below has no effect.
        Dim result As New List(Of String)
        ' Enum.GetValues returns every defined member sorted by value, so the joined text lists
        ' members from lowest to highest value.
        For Each s As EinsetzbarkeitTyp In [Enum].GetValues(GetType(EinsetzbarkeitTyp))
            ' The bitwise test holds when Status contains every bit of s. A composite member
            ' therefore matches only when all of its bits are present, and a member with value 0
            ' passes for any Status, because 0 And x is 0.
            If (Status And s) = s Then
                ' Only these five members add text; a member that passes the bit test but has no
                ' Case here is skipped silently.
                Select Case s
                    Case EinsetzbarkeitTyp.Unterbeschäftigung
                        result.Add("Unterbeschäftigung")
                    Case EinsetzbarkeitTyp.AzubiAbteilungsplan
                        result.Add("Azubi (Abteilungsplan)")
                    Case EinsetzbarkeitTyp.EinarbeitungProbe
                        result.Add("Einarbeitung / Probe")
                    Case EinsetzbarkeitTyp.Planzeile
                        result.Add("Planzeile")
                    Case EinsetzbarkeitTyp.EinsetzbarkeitFähigkeit
                        result.Add("Einsetzbarkeit (Fähigkeit)")
                End Select
            End If
        Next
        ' If Status contains the bits of, for example, Planzeile and Unterbeschäftigung, both
        ' texts appear in value order separated by ", ". If no handled member matches, String.Join
        ' over the empty list returns an empty string.
        Return String.Join(", ", result)
    End Function

    ''' <summary>
    ''' The fifteen texts here equal the member names, and the GruppeTypen and TypTypen overloads
    ''' below return the same fifteen texts for their members of the same names.
    ''' </summary>
    Public Shared Function GetGermanName(type As KategorieTypen) As String
        Select Case type
            Case KategorieTypen.Ressourcen
                Return "Ressourcen"
            Case KategorieTypen.Termine
                Return "Termine"
            Case KategorieTypen.Aufgaben
                Return "Aufgaben"
            Case KategorieTypen.Fragebögen
                Return "Fragebögen"
            Case KategorieTypen.Fragen
                Return "Fragen"
            Case KategorieTypen.Projekte
                Return "Projekte"
            Case KategorieTypen.Tasks
                Return "Tasks"
            Case KategorieTypen.Berufe
                Return "Berufe"
            Case KategorieTypen.Stellen
                Return "Stellen"
            Case KategorieTypen.TaskAction
                Return "TaskAction"
            Case KategorieTypen.TaskTag
                Return "TaskTag"
            Case KategorieTypen.Beschreibungen
                Return "Beschreibungen"
            Case KategorieTypen.Ausschreibungen
                Return "Ausschreibungen"
            Case KategorieTypen.Lebensläufe
                Return "Lebensläufe"
            Case KategorieTypen.Anhang
                Return "Anhang"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Six members are mapped to texts equal to their names; singular and plural are kept exactly
    ''' as the member names have them, for example "Termin" next to "Bewerbungen".
    ''' </summary>
    Public Shared Function GetGermanName(type As StatuswerteTypen) As String
        Select Case type
            Case StatuswerteTypen.Stellen
                Return "Stellen"
            Case StatuswerteTypen.Beschreibungen
                Return "Beschreibungen"
            Case StatuswerteTypen.Ausschreibungen
                Return "Ausschreibungen"
            Case StatuswerteTypen.Bewerbungen
                Return "Bewerbungen"
            Case StatuswerteTypen.Termin
                Return "Termin"
            Case StatuswerteTypen.Task
                Return "Task"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Same fifteen texts as the KategorieTypen overload; a wording change made there is not picked
    ''' up here, because each overload keeps its own literals.
    ''' </summary>
    Public Shared Function GetGermanName(type As GruppeTypen) As String
        Select Case type
            Case GruppeTypen.Ressourcen
                Return "Ressourcen"
            Case GruppeTypen.Termine
                Return "Termine"
            Case GruppeTypen.Aufgaben
                Return "Aufgaben"
            Case GruppeTypen.Fragebögen
                Return "Fragebögen"
            Case GruppeTypen.Fragen
                Return "Fragen"
            Case GruppeTypen.Projekte
                Return "Projekte"
            Case GruppeTypen.Tasks
                Return "Tasks"
            Case GruppeTypen.Berufe
                Return "Berufe"
            Case GruppeTypen.Stellen
                Return "Stellen"
            Case GruppeTypen.TaskAction
                Return "TaskAction"
            Case GruppeTypen.TaskTag
                Return "TaskTag"
            Case GruppeTypen.Beschreibungen
                Return "Beschreibungen"
            Case GruppeTypen.Ausschreibungen
                Return "Ausschreibungen"
            Case GruppeTypen.Lebensläufe
                Return "Lebensläufe"
            Case GruppeTypen.Anhang
                Return "Anhang"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Third copy of the fifteen category texts, again with its own literals, so the three
    ''' overloads stay in step only if all of them are edited together.
    ''' </summary>
    Public Shared Function GetGermanName(type As TypTypen) As String
        Select Case type
            Case TypTypen.Ressourcen
                Return "Ressourcen"
            Case TypTypen.Termine
                Return "Termine"
            Case TypTypen.Aufgaben
                Return "Aufgaben"
            Case TypTypen.Fragebögen
                Return "Fragebögen"
            Case TypTypen.Fragen
                Return "Fragen"
            Case TypTypen.Projekte
                Return "Projekte"
            Case TypTypen.Tasks
                Return "Tasks"
            Case TypTypen.Berufe
                Return "Berufe"
            Case TypTypen.Stellen
                Return "Stellen"
            Case TypTypen.TaskAction
                Return "TaskAction"
            Case TypTypen.TaskTag
                Return "TaskTag"
            Case TypTypen.Beschreibungen
                Return "Beschreibungen"
            Case TypTypen.Ausschreibungen
                Return "Ausschreibungen"
            Case TypTypen.Lebensläufe
                Return "Lebensläufe"
            Case TypTypen.Anhang
                Return "Anhang"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Keine returns the word "Keine" rather than an empty string, so an unset salutation still
    ''' shows a visible text.
    ''' </summary>
    Public Shared Function GetGermanName(salutation As AnredeEnum) As String
        Select Case salutation
            Case AnredeEnum.Frau
                Return "Frau"
            Case AnredeEnum.Herr
                Return "Herr"
            Case AnredeEnum.Keine
                Return "Keine"
            Case Else
                Return salutation.ToString
        End Select
    End Function

    ''' <summary>
    ''' Maps member names written in English to German country names, for example Austria gives
    ''' "Österreich" and Germany gives "Deutschland". The texts are fixed literals and do not depend
    ''' on the current culture.
    ''' </summary>
    Public Shared Function GetGermanName(countryCode As Ländercodes) As String
        Select Case countryCode
            Case Ländercodes.Austria
                Return "Österreich"
            Case Ländercodes.Belgium
                Return "Belgien"
            Case Ländercodes.Bulgaria
                Return "Bulgarien"
            Case Ländercodes.Cyprus
                Return "Zypern"
            Case Ländercodes.CzechRepublic
                Return "Tschechische Republik"
            Case Ländercodes.Denmark
                Return "Dänemark"
            Case Ländercodes.Estonia
                Return "Estland"
            Case Ländercodes.Finland
                Return "Finnland"
            Case Ländercodes.France
                Return "Frankreich"
            Case Ländercodes.GreatBritain
                Return "Großbrittanien"
            Case Ländercodes.Greece
                Return "Griechenland"
            Case Ländercodes.Hungary
                Return "Ungarn"
            Case Ländercodes.Iceland
                Return "Island"
            Case Ländercodes.Ireland
                Return "Irland"
            Case Ländercodes.Italy
                Return "Italien"
            Case Ländercodes.Latvia
                Return "Lettland"
            Case Ländercodes.Liechtenstein
                Return "Liechtenstein"
            Case Ländercodes.Lithuania
                Return "Littauen"
            Case Ländercodes.Luxembourg
                Return "Luxemburg"
            Case Ländercodes.Malta
                Return "Malta"
            Case Ländercodes.Netherlands
                Return "Niederlande"
            Case Ländercodes.Norway
                Return "Norwegen"
            Case Ländercodes.Poland
                Return "Polen"
            Case Ländercodes.Portugal
                Return "Portugal"
            Case Ländercodes.Romania
                Return "Romänien"
            Case Ländercodes.Slovakia
                Return "Slowakei"
            Case Ländercodes.Slovenia
                Return "Slowenien"
            Case Ländercodes.Spain
                Return "Spanien"
            Case Ländercodes.Sweden
                Return "Schweden"
            Case Ländercodes.Germany
                Return "Deutschland"
            ' Empty returns a zero-length string rather than a word, so a caller checking for a
            ' missing country must test for String.Empty; this Case keeps the identifier "Empty"
            ' from ever being shown.
            Case Ländercodes.Empty
                Return String.Empty
            Case Else
                Return countryCode.ToString
        End Select
    End Function

    ''' <summary>
    ''' Three visibility levels are mapped to texts equal to their names; other values show their
    ''' identifier.
    ''' </summary>
    Public Shared Function GetGermanName(level As Sichtbarkeitslevel) As String
        Select Case level
            Case Sichtbarkeitslevel.Jeder
                Return "Jeder"
            Case Sichtbarkeitslevel.Leiter
                Return "Leiter"
            Case Sichtbarkeitslevel.Manager
                Return "Manager"
            Case Else
                Return level.ToString
        End Select
    End Function

    ''' <summary>
    ''' Two texts describe how a notification appears rather than translating the level: Low gives
    ''' "In Liste" and Normal gives "Popup", while High, VeryHigh and NoNotification are translated
    ''' as levels.
    ''' </summary>
    Public Shared Function GetGermanName(level As NotificationLevel) As String
        Select Case level
            Case NotificationLevel.High
                Return "Hoch"
            Case NotificationLevel.Low
                Return "In Liste"
            Case NotificationLevel.NoNotification
                Return "Keine Erinnerung"
            Case NotificationLevel.Normal
                Return "Popup"
            Case NotificationLevel.VeryHigh
                Return "Sehr hoch"
            Case Else
                Return level.ToString
        End Select
    End Function

    ''' <summary>
    ''' NurIch is split into "Nur Ich" with a capital I; Jeder stays unchanged.
    ''' </summary>
    Public Shared Function GetGermanName(editFrom As NotizBearbeitbarDurch) As String
        Select Case editFrom
            Case NotizBearbeitbarDurch.Jeder
                Return "Jeder"
            Case NotizBearbeitbarDurch.NurIch
                Return "Nur Ich"
            Case Else
                Return editFrom.ToString
        End Select
    End Function

    ''' <summary>
    ''' The Korrektur prefix is dropped from the texts, which makes two pairs collide: Klären and
    ''' KorrekturKlären both give "Klären", and KorrekturAngepasstÜbernommen and KorrekturÜbernommen
    ''' both give "Übernommen". The text alone therefore does not identify the member.
    ''' </summary>
    Public Shared Function GetGermanName(Status As ZeitenStatusEinsatz) As String
        Select Case Status
            Case ZeitenStatusEinsatz.Erfasst
                Return "Erfasst"
            Case ZeitenStatusEinsatz.Bearbeitet
                Return "Bearbeitet"
            Case ZeitenStatusEinsatz.Klären
                Return "Klären"
            Case ZeitenStatusEinsatz.Merken
                Return "Merken"
            Case ZeitenStatusEinsatz.Genehmigt
                Return "Genehmigt"
            Case ZeitenStatusEinsatz.KorrekturAbgelehnt
                Return "Abgelehnt"
            Case ZeitenStatusEinsatz.KorrekturAngepasstÜbernommen
                Return "Übernommen"
            Case ZeitenStatusEinsatz.KorrekturÜbernommen
                Return "Übernommen"
            Case ZeitenStatusEinsatz.KorrekturBeantragt
                Return "Beantragt"
            Case ZeitenStatusEinsatz.KorrekturInPrüfung
                Return "In Prüfung"
            Case ZeitenStatusEinsatz.KorrekturInVorbereitung
                Return "In Vorbereitung"
            Case ZeitenStatusEinsatz.KorrekturKlären
                Return "Klären"
            Case ZeitenStatusEinsatz.KorrekturZurückgezogen
                Return "Zurückgezogen"
            Case Else
                ' Unlike most overloads, the fallback marks the value as unknown: the
                ' interpolation calls ToString, so an unhandled value 99 reads "Unbekannter Wert:
                ' 99" and an unhandled named member reads with its identifier.
                Return $"Unbekannter Wert: {Status}"
        End Select
    End Function

    ''' <summary>
    ''' Five actions are mapped to sentence-like texts; OKKeineAktionNotwendig becomes "OK / Kein
    ''' Aktion notwendig", with the slash separating its two parts.
    ''' </summary>
    Public Shared Function GetGermanName(Aktion As ZeitenMitarbeiterAktion) As String
        Select Case Aktion
            Case ZeitenMitarbeiterAktion.OKKeineAktionNotwendig
                Return "OK / Kein Aktion notwendig"
            Case ZeitenMitarbeiterAktion.Erfasst
                Return "Erfasst"
            Case ZeitenMitarbeiterAktion.DienstgangErfasst
                Return "Dienstgang erfaßt"
            Case ZeitenMitarbeiterAktion.DienstgangBestätigen
                Return "Dienstgang bestätigen"
            Case ZeitenMitarbeiterAktion.MitLeitungKlären
                Return "Mit Leitung klären"
            Case Else
                ' An unhandled action shows the "Unbekannter Wert: " prefix followed by its name
                ' or number, the same pattern as the ZeitenStatusEinsatz overload.
                Return $"Unbekannter Wert: {Aktion}"
        End Select
    End Function

    ''' <summary>
    ''' Each text is a filter phrase starting with "Mit"; AktuelleEinsaetze maps to "Mit aktuellen
    ''' Plänen", which does not repeat the member name.
    ''' </summary>
    Public Shared Function GetGermanName(x As DienstplanMitarbeiter) As String
        Select Case x
            Case DienstplanMitarbeiter.AktuelleEinsaetze
                Return "Mit aktuellen Plänen"
            Case DienstplanMitarbeiter.Einsetzbarkeiten
                Return "Mit Einsetzbarkeit"
            Case DienstplanMitarbeiter.Stammzuordnung
                Return "Mit Stammzuordnung"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' GreetingAndName joins the two parts with " + ", and None gives "Kein".
    ''' </summary>
    Public Shared Function GetGermanName(x As SpeechGreetingModes) As String
        Select Case x
            Case SpeechGreetingModes.Greeting
                Return "Gruß-Text"
            Case SpeechGreetingModes.GreetingAndName
                Return "Gruß-Text + Name"
            Case SpeechGreetingModes.None
                Return "Kein"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' All lists the three actions "Beginn, Pause, Ende", and WorkStartEnd lists the two of them
    ''' without the break, so the text spells out what each mode covers.
    ''' </summary>
    Public Shared Function GetGermanName(x As SpeechActionModes) As String
        Select Case x
            Case SpeechActionModes.All
                Return "Beginn, Pause, Ende"
            Case SpeechActionModes.Break
                Return "Pause"
            Case SpeechActionModes.None
                Return "Kein"
            Case SpeechActionModes.WorkStartEnd
                Return "Beginn, Ende"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' Window becomes "Fenster"; Info keeps its name.
    ''' </summary>
    Public Shared Function GetGermanName(x As WaitscreenParents) As String
        Select Case x
            Case WaitscreenParents.Window
                Return "Fenster"
            Case WaitscreenParents.Info
                Return "Info"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' Three sizes map to the adjectives "Groß", "Mittel" and "Klein".
    ''' </summary>
    Public Shared Function GetGermanName(x As CalendarSizes) As String
        Select Case x
            Case CalendarSizes.Big
                Return "Groß"
            Case CalendarSizes.Middle
                Return "Mittel"
            Case CalendarSizes.Small
                Return "Klein"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' Gradient becomes "Farbverlauf", Color "Farbe" and Image "Bild"; other background types show
    ''' their identifier.
    ''' </summary>
    Public Shared Function GetGermanName(x As BackgroundTypes) As String
        Select Case x
            Case BackgroundTypes.Color
                Return "Farbe"
            Case BackgroundTypes.Gradient
                Return "Farbverlauf"
            Case BackgroundTypes.Image
                Return "Bild"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' The combined member AfterIntervalAndAfterTime gets the two single texts joined by " + ", so
    ''' it reads as the sum of AfterInterval and AfterTime.
    ''' </summary>
    Public Shared Function GetGermanName(x As AutoLogoutMethods) As String
        Select Case x
            Case AutoLogoutMethods.AfterInterval
                Return "Nach Arbeitsdauer"
            Case AutoLogoutMethods.AfterIntervalAndAfterTime
                Return "Nach Arbeitsdauer + Nach Uhrzeit"
            Case AutoLogoutMethods.AfterTime
                Return "Nach Uhrzeit"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' The parameter shares its name with the enum type, so the Case labels name the members
    ''' through that identifier; the six handled reasons all return texts equal to their member
    ''' names.
    ''' </summary>
    Public Shared Function GetGermanName(FehlgrundTyp As FehlgrundTyp) As String
        Select Case FehlgrundTyp
            Case FehlgrundTyp.Feiertagsausgleich
                Return "Feiertagsausgleich"
            Case FehlgrundTyp.Fortbildung
                Return "Fortbildung"
            Case FehlgrundTyp.Krank
                Return "Krank"
            Case FehlgrundTyp.Schule
                Return "Schule"
            Case FehlgrundTyp.Sonstiges
                Return "Sonstiges"
            Case FehlgrundTyp.Urlaub
                Return "Urlaub"
            Case Else
                Return FehlgrundTyp.ToString
        End Select
    End Function

    ''' <summary>
    ''' The two long member names are shortened to the verb they describe, "ersetzen" or
    ''' "vermindern", each after "Sollzeiten".
    ''' </summary>
    Public Shared Function GetGermanName(MitarbeiterSollzeitenAusnahme As MitarbeiterSollzeitenAusnahmeEnum) As String
        Select Case MitarbeiterSollzeitenAusnahme
            Case MitarbeiterSollzeitenAusnahmeEnum.TageStundenInSollzeitenErsetzen
                Return "Sollzeiten ersetzen"
            Case MitarbeiterSollzeitenAusnahmeEnum.TageStundenVonSollzeitenVermindern
                Return "Sollzeiten vermindern"
            Case Else
                Return MitarbeiterSollzeitenAusnahme.ToString
        End Select
    End Function

    ''' <summary>
    ''' The two members give "Einsatz erzeugen" and "Einsatz nicht erzeugen"; any other value shows
    ''' its identifier.
    ''' </summary>
    Public Shared Function GetGermanName(SollzeitenAusnahmeEinsatzErzeugen As SollzeitenAusnahmeEinsatzErzeugenEnum) As String
        Select Case SollzeitenAusnahmeEinsatzErzeugen
            Case SollzeitenAusnahmeEinsatzErzeugenEnum.EinsatzNichtErzeugen
                Return "Einsatz nicht erzeugen"
            Case SollzeitenAusnahmeEinsatzErzeugenEnum.EinsatzErzeugen
                Return "Einsatz erzeugen"
            Case Else
                Return SollzeitenAusnahmeEinsatzErzeugen.ToString
        End Select
    End Function

    ''' <summary>
    ''' The Pro members become "Pro Woche", "Pro Monat" and "Pro Jahr"; the two OhneFeiertage
    ''' members append a clause saying that holidays do not reduce the total target.
    ''' </summary>
    Public Shared Function GetGermanName(SollschichtenmodellSollzeitenbasis As SollschichtenmodellSollzeitenbasisEnum) As String
        Select Case SollschichtenmodellSollzeitenbasis
            Case SollschichtenmodellSollzeitenbasisEnum.Fix
                Return "Fix"
            Case SollschichtenmodellSollzeitenbasisEnum.ProWoche
                Return "Pro Woche"
            Case SollschichtenmodellSollzeitenbasisEnum.ProMonat
                Return "Pro Monat"
            Case SollschichtenmodellSollzeitenbasisEnum.ProJahr
                Return "Pro Jahr"
            Case SollschichtenmodellSollzeitenbasisEnum.ProMonatOhneFeiertage
                Return "Pro Monat, Feiertage kürzen Gesamtsoll nicht"
            Case SollschichtenmodellSollzeitenbasisEnum.ProJahrOhneFeiertage
                Return "Pro Jahr, Feiertage kürzen Gesamtsoll nicht"
            Case Else
                Return SollschichtenmodellSollzeitenbasis.ToString
        End Select
    End Function

    ''' <summary>
    ''' AllesNull gives "Alles Null" and WieSollVorgabe gives "Wie Sollvorgabe"; Individuell keeps
    ''' its name.
    ''' </summary>
    Public Shared Function GetGermanName(SollschichtenmodellFehlvorgabe As SollschichtenmodellFehlvorgabeEnum) As String
        Select Case SollschichtenmodellFehlvorgabe
            Case SollschichtenmodellFehlvorgabeEnum.AllesNull
                Return "Alles Null"
            Case SollschichtenmodellFehlvorgabeEnum.WieSollVorgabe
                Return "Wie Sollvorgabe"
            Case SollschichtenmodellFehlvorgabeEnum.Individuell
                Return "Individuell"
            Case Else
                Return SollschichtenmodellFehlvorgabe.ToString
        End Select
    End Function

    ''' <summary>
    ''' The two combined bases are written with "Tages- &amp;", for example TagesReststundenbasis
    ''' gives "Tages- &amp; Reststundenbasis".
    ''' </summary>
    Public Shared Function GetGermanName(Art As Zeitkontoart) As String
        Select Case Art
            Case Zeitkontoart.KeinZeitkonto
                Return "Kein Zeitkonto"
            Case Zeitkontoart.Stundenbasis
                Return "Stundenbasis"
            Case Zeitkontoart.Tagesbasis
                Return "Tagesbasis"
            Case Zeitkontoart.TagesStundenbasis
                Return "Tages- & Stundenbasis"
            Case Zeitkontoart.TagesReststundenbasis
                Return "Tages- & Reststundenbasis"
            Case Else
                Return Art.ToString
        End Select
    End Function

    ''' <summary>
    ''' Stempeluhr is shown as "Aushang", so the text differs from the member name; Webseite stays
    ''' unchanged.
    ''' </summary>
    Public Shared Function GetGermanName(item As LoginCodeGültigkeitsbereiche) As String
        Select Case item
            Case LoginCodeGültigkeitsbereiche.Stempeluhr
                Return "Aushang"
            Case LoginCodeGültigkeitsbereiche.Webseite
                Return "Webseite"
            Case Else
                Return item.ToString
        End Select
    End Function

    ''' <summary>
    ''' The Auto members are spelled out as "Automatisch", with a slash pair naming both events, for
    ''' example "Automatisch Kommt/Geht".
    ''' </summary>
    Public Shared Function GetGermanName(Art As LoginCodeArt) As String
        Select Case Art
            Case LoginCodeArt.Manuell
                Return "Manuell"
            Case LoginCodeArt.AutoKommtGeht
                Return "Automatisch Kommt/Geht"
            Case LoginCodeArt.AutoPausenAnfangEnde
                Return "Automatisch Pausenanfang/-ende"
            Case Else
                ' Unhandled values are marked with the "Unbekannter Wert: " prefix instead of
                ' showing the bare identifier.
                Return $"Unbekannter Wert: {Art}"
        End Select
    End Function

    ''' <summary>
    ''' Aus is shown as "Dienstgang deaktiviert" and AnfangEnde as "Dienstgang Anfang &amp; Ende";
    ''' any other value is marked unknown.
    ''' </summary>
    Public Shared Function GetGermanName(LoginCodeDienstgang As LoginCodeDienstgang) As String
        Select Case LoginCodeDienstgang
            Case LoginCodeDienstgang.Aus
                Return "Dienstgang deaktiviert"
            Case LoginCodeDienstgang.AnfangEnde
                Return "Dienstgang Anfang & Ende"
            Case Else
                Return $"Unbekannter Wert: {LoginCodeDienstgang}"
        End Select
    End Function

    ''' <summary>
    ''' Each texts spells out what the setting permits; the two members ending in MitKlären produce
    ''' "mit Klärung" texts, and Aus becomes "Deaktiviert".
    ''' </summary>
    Public Shared Function GetGermanName(LoginCodeTauschen As LoginCodeTauschen) As String
        Select Case LoginCodeTauschen
            Case LoginCodeTauschen.Aus
                Return "Deaktiviert"
            Case LoginCodeTauschen.NurFreigeben
                Return "Nur Freigabe"
            Case LoginCodeTauschen.NurAnnehemenMitKlären
                Return "Nur Annahme mit Klärung"
            Case LoginCodeTauschen.FreigebenAnnehemenMitKlären
                Return "Freigabe / Annahme mit Klärung"
            Case LoginCodeTauschen.EinsätzeÜbernehmen
                Return "Einsätze übernehmen"
            Case LoginCodeTauschen.EinsätzeAndererTauschen
                Return "Einsätze Anderer tauschen"
            Case Else
                ' Unhandled swap settings show the "Unbekannter Wert: " prefix followed by the
                ' name or number.
                Return $"Unbekannter Wert: {LoginCodeTauschen}"
        End Select
    End Function

    ''' <summary>
    ''' The parameter is named like the enum, so the Case labels use the namespace-qualified path
    ''' HumanResourcesEnums.Geschlecht to refer to the type, while the Else branch uses the
    ''' parameter value.
    ''' </summary>
    Public Shared Function GetGermanName(Geschlecht As Geschlecht) As String
        Select Case Geschlecht
            Case HumanResourcesEnums.Geschlecht.Männlich
                Return "Männlich"
            Case HumanResourcesEnums.Geschlecht.Weiblich
                Return "Weiblich"
            Case Else
                Return Geschlecht.ToString
        End Select
    End Function

    ''' <summary>
    ''' Twelve categories are mapped; Azubi is written out as "Auszubildender" and FestTeilzeit as
    ''' "Fest / Teilzeit", and the rest keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(Kategorie As MitarbeiterKategorie) As String
        Select Case Kategorie
            Case MitarbeiterKategorie.OhneBeschäftigung
                Return "Ohne Beschäftigung"
            Case MitarbeiterKategorie.Freelancer
                Return "Freelancer"
            Case MitarbeiterKategorie.Leiharbeiter
                Return "Leiharbeiter"
            Case MitarbeiterKategorie.Aushilfe
                Return "Aushilfe"
            Case MitarbeiterKategorie.Azubi
                Return "Auszubildender"
            Case MitarbeiterKategorie.FestTeilzeit
                Return "Fest / Teilzeit"
            Case MitarbeiterKategorie.Leiter
                Return "Leiter"
            Case MitarbeiterKategorie.Manager
                Return "Manager"
            Case MitarbeiterKategorie.Kurzfristiger
                Return "Kurzfristiger"
            Case MitarbeiterKategorie.Student
                Return "Student"
            Case MitarbeiterKategorie.Praktikant
                Return "Praktikant"
            Case MitarbeiterKategorie.Schüler
                Return "Schüler"
            Case Else
                Return Kategorie.ToString
        End Select
    End Function

    ''' <summary>
    ''' The two KeinePrüfung members get the matching Extern text with "(keine Prüfung)" appended,
    ''' so the pairs differ in the text only by that suffix.
    ''' </summary>
    Public Shared Function GetGermanName(Typ As MitarbeiterTyp) As String
        Select Case Typ
            Case MitarbeiterTyp.Intern
                Return "Intern"
            Case MitarbeiterTyp.ExternFreelancer
                Return "Extern Freelancer"
            Case MitarbeiterTyp.ExternLeiharbeiter
                Return "Extern Leiharbeiter"
            Case MitarbeiterTyp.ExternFreelanzerKeinePrüfung
                Return "Extern Freelancer (keine Prüfung)"
            Case MitarbeiterTyp.ExternLeiharbeiterKeinePrüfung
                Return "Extern Leiharbeiter (keine Prüfung)"
            Case Else
                Return Typ.ToString
        End Select
    End Function

    ''' <summary>
    ''' The five payment ways keep their member names as text, including the abbreviation "DTA".
    ''' </summary>
    Public Shared Function GetGermanName(Zahlweg As ZahlwegEnum) As String
        Select Case Zahlweg
            Case ZahlwegEnum.Bar
                Return "Bar"
            Case ZahlwegEnum.DTA
                Return "DTA"
            Case ZahlwegEnum.Scheck
                Return "Scheck"
            Case ZahlwegEnum.Überweisung
                Return "Überweisung"
            Case ZahlwegEnum.Einzug
                Return "Einzug"
            Case Else
                Return Zahlweg.ToString
        End Select
    End Function

    ''' <summary>
    ''' Unfall and Verletzung are prefixed with "Bei"; Keine stays "Keine".
    ''' </summary>
    Public Shared Function GetGermanName(level As FamilienBenachrichtigungslevel) As String
        Select Case level
            Case FamilienBenachrichtigungslevel.Keine
                Return "Keine"
            Case FamilienBenachrichtigungslevel.Unfall
                Return "Bei Unfall"
            Case FamilienBenachrichtigungslevel.Verletzung
                Return "Bei Verletzung"
            Case Else
                Return level.ToString
        End Select
    End Function

    ''' <summary>
    ''' Members spelled without umlauts gain them in the text, for example Bestaetigt gives
    ''' "Bestätigt"; OKVeroeffentlicht is shown only as "Veröffentlicht" and Vorlaeufig as
    ''' "Vorläufige Planung".
    ''' </summary>
    Public Shared Function GetGermanName(x As EventStatus) As String
        Select Case x
            Case EventStatus.Angefragt
                Return "Angefragt"
            Case EventStatus.InVorbereitung
                Return "In Vorbereitung"
            Case EventStatus.Bestaetigt
                Return "Bestätigt"
            Case EventStatus.Vorlaeufig
                Return "Vorläufige Planung"
            Case EventStatus.OK
                Return "OK"
            Case EventStatus.OKVeroeffentlicht
                Return "Veröffentlicht"
            Case EventStatus.Beendet
                Return "Beendet"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' NichtGesetzt becomes "Nicht gesetzt"; the other five statuses keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(Status As NotwendigeUnterlageStatus) As String
        Select Case Status
            Case NotwendigeUnterlageStatus.NichtGesetzt
                Return "Nicht gesetzt"
            Case NotwendigeUnterlageStatus.Angefragt
                Return "Angefragt"
            Case NotwendigeUnterlageStatus.Angemahnt
                Return "Angemahnt"
            Case NotwendigeUnterlageStatus.Erhalten
                Return "Erhalten"
            Case NotwendigeUnterlageStatus.Abgelehnt
                Return "Abgelehnt"
            Case NotwendigeUnterlageStatus.OK
                Return "OK"
            Case Else
                Return Status.ToString
        End Select
    End Function

    ''' <summary>
    ''' Eight members are mapped to texts equal to their names; an unhandled value is shown with the
    ''' "Unbekannter Wert: " prefix rather than its bare identifier.
    ''' </summary>
    Public Shared Function GetGermanName(WichtigFür As DokumentartWichtigFür) As String
        Select Case WichtigFür
            Case DokumentartWichtigFür.Allgemein
                Return "Allgemein"
            Case DokumentartWichtigFür.Bewerbung
                Return "Bewerbung"
            Case DokumentartWichtigFür.Eintritt
                Return "Eintritt"
            Case DokumentartWichtigFür.Planung
                Return "Planung"
            Case DokumentartWichtigFür.Einsatz
                Return "Einsatz"
            Case DokumentartWichtigFür.Erfassung
                Return "Erfassung"
            Case DokumentartWichtigFür.Abrechnung
                Return "Abrechnung"
            Case DokumentartWichtigFür.Austritt
                Return "Austritt"
            Case Else
                Return $"Unbekannter Wert: {WichtigFür}"
        End Select
    End Function

    ''' <summary>
    ''' Five importance levels from Keine to Hoch are mapped; unhandled values are marked unknown.
    ''' </summary>
    Public Shared Function GetGermanName(Wichtigkeit As DokumentartWichtigkeit) As String
        Select Case Wichtigkeit
            Case DokumentartWichtigkeit.Keine
                Return "Keine"
            Case DokumentartWichtigkeit.Niedrig
                Return "Niedrig"
            Case DokumentartWichtigkeit.Normal
                Return "Normal"
            Case DokumentartWichtigkeit.Mittel
                Return "Mittel"
            Case DokumentartWichtigkeit.Hoch
                Return "Hoch"
            Case Else
                Return $"Unbekannter Wert: {Wichtigkeit}"
        End Select
    End Function

    ''' <summary>
    ''' Dezimalzahl2Nachkommastellen is written out as "Dezimalzahl, 2 Nachkommastellen", and the
    ''' member JaNeinHäckchen is shown as "Ja/Nein-Häkchen", so the text does not match the member
    ''' name letter for letter.
    ''' </summary>
    Public Shared Function GetGermanName(WertTyp As PropertyWertTyp) As String
        Select Case WertTyp
            Case PropertyWertTyp.Zeichenfolge
                Return "Zeichenfolge"
            Case PropertyWertTyp.Ganzzahl
                Return "Ganzzahl"
            Case PropertyWertTyp.Dezimalzahl2Nachkommastellen
                Return "Dezimalzahl, 2 Nachkommastellen"
            Case PropertyWertTyp.Datum
                Return "Datum"
            Case PropertyWertTyp.JaNeinHäckchen
                Return "Ja/Nein-Häkchen"
            Case PropertyWertTyp.Werteliste
                Return "Werteliste"
            Case Else
                Return WertTyp.ToString
        End Select
    End Function

    ''' <summary>
    ''' Eigenschaft and Kompetenz keep their names; other property types show their identifier.
    ''' </summary>
    Public Shared Function GetGermanName(Kategorie As PropertyTyp) As String
        Select Case Kategorie
            Case PropertyTyp.Eigenschaft
                Return "Eigenschaft"
            Case PropertyTyp.Kompetenz
                Return "Kompetenz"
            Case Else
                Return Kategorie.ToString
        End Select
    End Function

    ''' <summary>
    ''' The two-letter member codes are expanded to full state names, for example BY gives "Bayern";
    ''' Kein, which is not a code, gives "Kein".
    ''' </summary>
    Public Shared Function GetGermanName(Land As BundeslandEnum) As String
        Select Case Land
            Case BundeslandEnum.BB
                Return "Brandenburg"
            Case BundeslandEnum.BE
                Return "Berlin"
            Case BundeslandEnum.BW
                Return "Baden-Württemberg"
            Case BundeslandEnum.BY
                Return "Bayern"
            Case BundeslandEnum.HB
                Return "Bremen"
            Case BundeslandEnum.HE
                Return "Hessen"
            Case BundeslandEnum.HH
                Return "Hamburg"
            Case BundeslandEnum.Kein
                Return "Kein"
            Case BundeslandEnum.MV
                Return "Mecklenburg-Vorpommern"
            Case BundeslandEnum.ND
                Return "Niedersachsen"
            Case BundeslandEnum.NW
                Return "Nordrhein-Westfalen"
            Case BundeslandEnum.RP
                Return "Rheinland-Pfalz"
            Case BundeslandEnum.SH
                Return "Schleswig-Holstein"
            Case BundeslandEnum.SL
                Return "Saarland"
            Case BundeslandEnum.SN
                Return "Sachsen"
            Case BundeslandEnum.ST
                Return "Sachsen-Anhalt"
            Case BundeslandEnum.TH
                Return "Thüringen"
            Case Else
                Return Land.ToString
        End Select
    End Function

    ''' <summary>
    ''' InBetrieb becomes "In Betrieb"; Inaktiv keeps its name.
    ''' </summary>
    Public Shared Function GetGermanName(Status As TerminalStatuswerte) As String
        Select Case Status
            Case TerminalStatuswerte.Inaktiv
                Return "Inaktiv"
            Case TerminalStatuswerte.InBetrieb
                Return "In Betrieb"
            Case Else
                Return Status.ToString
        End Select
    End Function

    ''' <summary>
    ''' Each day-change type reads as an instruction, "Auf nächsten Tag setzen" or "Auf Vortag
    ''' setzen".
    ''' </summary>
    Public Shared Function GetGermanName(type As Tageswechseltypen) As String
        Select Case type
            Case Tageswechseltypen.NaechsterTag
                Return "Auf nächsten Tag setzen"
            Case Tageswechseltypen.Vortag
                Return "Auf Vortag setzen"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' NichtInTauschbörse and ZumTauschFreigegeben are split into words; Getauscht keeps its name.
    ''' </summary>
    Public Shared Function GetGermanName(Status As PlanTauschstatus) As String
        Select Case Status
            Case PlanTauschstatus.NichtInTauschbörse
                Return "Nicht in Tauschbörse"
            Case PlanTauschstatus.Getauscht
                Return "Getauscht"
            Case PlanTauschstatus.ZumTauschFreigegeben
                Return "Zum Tausch freigegeben"
            Case Else
                Return Status.ToString
        End Select
    End Function

    ''' <summary>
    ''' The three UnterVorbehalt members read as "Unter Vorbehalt/..." with the outcome after the
    ''' slash.
    ''' </summary>
    Public Shared Function GetGermanName(Status As PlanMitarbeiterstatus) As String
        Select Case Status
            Case PlanMitarbeiterstatus.KeineBestätigungNotwendig
                Return "Keine Bestätigung notwendig"
            Case PlanMitarbeiterstatus.UnterVorbehaltAbgelehnt
                Return "Unter Vorbehalt/Abgelehnt"
            Case PlanMitarbeiterstatus.UnterVorbehaltBestätigt
                Return "Unter Vorbehalt/Bestätigt"
            Case PlanMitarbeiterstatus.UnterVorbehaltUnbestätigt
                Return "Unter Vorbehalt/Unbestätigt"
            Case Else
                Return Status.ToString
        End Select
    End Function

    ''' <summary>
    ''' The FreierEinsatz prefix is dropped for the two filled states, giving "Besetzt" and
    ''' "Unbesetzt", while KeinFreierEinsatz is spelled out in full.
    ''' </summary>
    Public Shared Function GetGermanName(Status As PlanFreierEinsatzStatus) As String
        Select Case Status
            Case PlanFreierEinsatzStatus.FreierEinsatzBesetzt
                Return "Besetzt"
            Case PlanFreierEinsatzStatus.FreierEinsatzUnbesetzt
                Return "Unbesetzt"
            Case PlanFreierEinsatzStatus.KeinFreierEinsatz
                Return "Kein freier Einsatz"
            Case Else
                Return Status.ToString
        End Select
    End Function


    ''' <summary>
    ''' The two GeplantGeprüft members are shown as "OK" with the approving party in parentheses,
    ''' and VeröffentlichtBrauchtMitarbeiterbestätigung shortens to "Veröffentlicht, braucht
    ''' Bestätigung".
    ''' </summary>
    Public Shared Function GetGermanName(PlanStatus As PlanStatus) As String
        Select Case PlanStatus
            Case PlanStatus.GeplantGeprüftBetriebsrat
                Return "OK (Betriebsrat)"
            Case PlanStatus.GeplantGeprüftLeitung
                Return "OK (Leitung)"
            Case PlanStatus.GeplantInPrüfung
                Return "In Prüfung"
            Case PlanStatus.InPlanung
                Return "In Planung"
            Case PlanStatus.Veröffentlicht
                Return "Veröffentlicht"
            Case PlanStatus.VeröffentlichtBrauchtMitarbeiterbestätigung
                Return "Veröffentlicht, braucht Bestätigung"
            Case PlanStatus.Vorschlag
                Return "Vorschlag"
            Case Else
                Return PlanStatus.ToString
        End Select
    End Function


    ''' <summary>
    ''' Three importance levels keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(x As NachrichtenWichtigkeit) As String
        Select Case x
            Case NachrichtenWichtigkeit.Normal
                Return "Normal"
            Case NachrichtenWichtigkeit.Niedrig
                Return "Niedrig"
            Case NachrichtenWichtigkeit.Hoch
                Return "Hoch"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' NormaleAnzeige is shortened to "Normal", and AnzeigeAuchAutoStamp is shown as "Auch bei
    ''' Auto-Stempeln".
    ''' </summary>
    Public Shared Function GetGermanName(x As NachrichtenNotify) As String
        Select Case x
            Case NachrichtenNotify.NormaleAnzeige
                Return "Normal"
            Case NachrichtenNotify.nichtHinweisen
                Return "Nicht hinweisen"
            Case NachrichtenNotify.AnzeigeAuchAutoStamp
                Return "Auch bei Auto-Stempeln"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' FileLink becomes "Datei", and the lower-case member kein becomes "Keiner".
    ''' </summary>
    Public Shared Function GetGermanName(x As NachrichtenLinkTyp) As String
        Select Case x
            Case NachrichtenLinkTyp.FileLink
                Return "Datei"
            Case NachrichtenLinkTyp.kein
                Return "Keiner"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' The three statuses keep their names, including the ß spelling of Erfaßt.
    ''' </summary>
    Public Shared Function GetGermanName(LebenslaufStatus As LebenslaufStatusEnum) As String
        Select Case LebenslaufStatus
            Case LebenslaufStatusEnum.Erfaßt
                Return "Erfaßt"
            Case LebenslaufStatusEnum.Klären
                Return "Klären"
            Case LebenslaufStatusEnum.Geprüft
                Return "Geprüft"
            Case Else
                Return LebenslaufStatus.ToString
        End Select
    End Function

    ''' <summary>
    ''' Only Markierung1 is listed, and its text equals the member name; every other marker goes
    ''' through ToString.
    ''' </summary>
    Public Shared Function GetGermanName(LebenslaufMarkierung As LebenslaufMarkierung) As String
        Select Case LebenslaufMarkierung
            Case LebenslaufMarkierung.Markierung1
                Return "Markierung1"
            Case Else
                Return LebenslaufMarkierung.ToString
        End Select
    End Function

    ''' <summary>
    ''' Haupt and Neben keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(LebenslaufStationstyp As LebenslaufStationstyp) As String
        Select Case LebenslaufStationstyp
            Case LebenslaufStationstyp.Haupt
                Return "Haupt"
            Case LebenslaufStationstyp.Neben
                Return "Neben"
            Case Else
                Return LebenslaufStationstyp.ToString
        End Select
    End Function

    ''' <summary>
    ''' AusbildungLehre is split into "Ausbildung / Lehre"; the other three types keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(LebenslaufOrganisationstyp As LebenslaufOrganisationstyp) As String
        Select Case LebenslaufOrganisationstyp
            Case LebenslaufOrganisationstyp.Schule
                Return "Schule"
            Case LebenslaufOrganisationstyp.AusbildungLehre
                Return "Ausbildung / Lehre"
            Case LebenslaufOrganisationstyp.Beruf
                Return "Beruf"
            Case LebenslaufOrganisationstyp.Hochschule
                Return "Hochschule"
            Case Else
                Return LebenslaufOrganisationstyp.ToString
        End Select
    End Function

    ''' <summary>
    ''' Markers without umlauts in the member name gain them in the text, for example GrueneFahne
    ''' gives "Grüne Fahne".
    ''' </summary>
    Public Shared Function GetGermanName(marker As TaskMarkierungen) As String
        Select Case marker
            Case TaskMarkierungen.Alarm
                Return "Alarm"
            Case TaskMarkierungen.BlaueFahne
                Return "Blaue Fahne"
            Case TaskMarkierungen.Frage
                Return "Frage"
            Case TaskMarkierungen.GrueneFahne
                Return "Grüne Fahne"
            Case TaskMarkierungen.Idee
                Return "Idee"
            Case TaskMarkierungen.Info
                Return "Info"
            Case TaskMarkierungen.Internet
                Return "Internet"
            Case TaskMarkierungen.RoteFahne
                Return "Rote Fahne"
            ' Keine returns a zero-length string, so a task without a marker shows no text at all
            ' rather than the word "Keine".
            Case TaskMarkierungen.Keine
                Return String.Empty
            Case TaskMarkierungen.Termin
                Return "Termin"
            Case Else
                Return marker.ToString
        End Select
    End Function

    ''' <summary>
    ''' The six priorities produce the same texts as the KundenprojektPrioritäten overload; SehrHoch
    ''' is the only one split into two words.
    ''' </summary>
    Public Shared Function GetGermanName(prio As TaskPrioritäten) As String
        Select Case prio
            Case TaskPrioritäten.Akut
                Return "Akut"
            Case TaskPrioritäten.Hoch
                Return "Hoch"
            Case TaskPrioritäten.Keine
                Return "Keine"
            Case TaskPrioritäten.Mittel
                Return "Mittel"
            Case TaskPrioritäten.Niedrig
                Return "Niedrig"
            Case TaskPrioritäten.SehrHoch
                Return "Sehr hoch"
            Case Else
                Return prio.ToString
        End Select
    End Function

    ''' <summary>
    ''' InArbeit is split into "In Arbeit"; the other three states keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(state As TaskActionStatus) As String
        Select Case state
            Case TaskActionStatus.Erfasst
                Return "Erfasst"
            Case TaskActionStatus.Erledigt
                Return "Erledigt"
            Case TaskActionStatus.InArbeit
                Return "In Arbeit"
            Case TaskActionStatus.Wartend
                Return "Wartend"
            Case Else
                Return state.ToString
        End Select
    End Function

    ''' <summary>
    ''' The four reminder types keep their names, including the abbreviation "SMS".
    ''' </summary>
    Public Shared Function GetGermanName(type As TaskActionErinnerungstypen) As String
        Select Case type
            Case TaskActionErinnerungstypen.Email
                Return "Email"
            Case TaskActionErinnerungstypen.Keine
                Return "Keine"
            Case TaskActionErinnerungstypen.Popup
                Return "Popup"
            Case TaskActionErinnerungstypen.SMS
                Return "SMS"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Aktiv is widened to "Aktiv / In Arbeit", and FertigMitRestaufgaben adds "o. Fragen" in its
    ''' parenthetical text.
    ''' </summary>
    Public Shared Function GetGermanName(state As SprintStatuswerte) As String
        Select Case state
            Case SprintStatuswerte.Aktiv
                Return "Aktiv / In Arbeit"
            Case SprintStatuswerte.Fertig
                Return "Fertig"
            Case SprintStatuswerte.FertigMitRestaufgaben
                Return "Fertig (Mit Restaufgaben o. Fragen)"
            Case SprintStatuswerte.Vorbereitung
                Return "Vorbereitung"
            Case SprintStatuswerte.Wartend
                Return "Wartend"
            Case Else
                Return state.ToString
        End Select
    End Function

    ''' <summary>
    ''' The lower-case member öffentlich is shown capitalised as "Öffentlich".
    ''' </summary>
    Public Shared Function GetGermanName(privacy As PrivatStatus) As String
        Select Case privacy
            Case PrivatStatus.öffentlich
                Return "Öffentlich"
            Case PrivatStatus.Privat
                Return "Privat"
            Case Else
                Return privacy.ToString
        End Select
    End Function

    ''' <summary>
    ''' VonAufruf gives "Aufrufer Projekt" and Vorgabe gives "Aus Vorgabe", so neither text repeats
    ''' its member name.
    ''' </summary>
    Public Shared Function GetGermanName(selection As VorlagenProjektauswahl) As String
        Select Case selection
            Case VorlagenProjektauswahl.Auswahl
                Return "Auswahl"
            Case VorlagenProjektauswahl.VonAufruf
                Return "Aufrufer Projekt"
            Case VorlagenProjektauswahl.Vorgabe
                Return "Aus Vorgabe"
            Case Else
                Return selection.ToString
        End Select
    End Function

    Public Shared Function GetGermanName(kind As TaskArten) As String
        Select Case kind
            Case TaskArten.Memo
                Return "Memo"
            Case TaskArten.Task
                Return "Aufgabe"
            Case TaskArten.ToDo
                Return "ToDo"
            Case TaskArten.Support
                Return "Supportfall"
            Case TaskArten.WikiEintrag
                Return "Wikieintrag"
            Case Else
                Return kind.ToString
        End Select
    End Function

    ''' <summary>
    ''' Each AufgabenStatusGewechseltIn member gives "Status gewechselt in" followed by the target
    ''' status in single quotes, for example "Status gewechselt in 'Wartend'".
    ''' </summary>
    Public Shared Function GetGermanName(action As TaskHistorieAktionen) As String
        Select Case action
            Case TaskHistorieAktionen.Bearbeitet
                Return "Bearbeitet"
            Case TaskHistorieAktionen.Erstellt
                Return "Erstellt"
            Case TaskHistorieAktionen.StatusGewechselt
                Return "Status gewechselt"
            Case TaskHistorieAktionen.BearbeiterGewechselt
                Return "Bearbeiter gewechselt"
            Case TaskHistorieAktionen.AufgabenStatusGewechseltInArchiv
                Return "Status gewechselt in 'Archiv'"
            Case TaskHistorieAktionen.AufgabenStatusGewechseltInFertig
                Return "Status gewechselt in 'Fertig'"
            Case TaskHistorieAktionen.AufgabenStatusGewechseltInFertigFuerTest
                Return "Status gewechselt in 'Fertig für Test'"
            Case TaskHistorieAktionen.AufgabenStatusGewechseltInInArbeit
                Return "Status gewechselt in 'In Arbeit'"
            Case TaskHistorieAktionen.AufgabenStatusGewechseltInKeinenStatus
                Return "Status gewechselt in 'Kein Status'"
            Case TaskHistorieAktionen.AufgabenStatusGewechseltInVorbereitung
                Return "Status gewechselt in 'In Vorbereitung'"
            Case TaskHistorieAktionen.AufgabenStatusGewechseltInWartend
                Return "Status gewechselt in 'Wartend'"
            Case Else
                Return action.ToString
        End Select
    End Function

    ''' <summary>
    ''' Meeting and Termin keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(x As TerminArten) As String
        Select Case x
            Case TerminArten.Meeting
                Return "Meeting"
            Case TerminArten.Termin
                Return "Termin"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' Two members are split into words, InArbeit and InVorbereitung; the rest keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(x As TerminAgendaStatus) As String
        Select Case x
            Case TerminAgendaStatus.Erledigt
                Return "Erledigt"
            Case TerminAgendaStatus.InArbeit
                Return "In Arbeit"
            Case TerminAgendaStatus.InVorbereitung
                Return "In Vorbereitung"
            Case TerminAgendaStatus.Wartend
                Return "Wartend"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' The three participation answers keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(x As TerminTeilnahmeStatus) As String
        Select Case x
            Case TerminTeilnahmeStatus.Abgesagt
                Return "Abgesagt"
            Case TerminTeilnahmeStatus.Unsicher
                Return "Unsicher"
            Case TerminTeilnahmeStatus.Zugesagt
                Return "Zugesagt"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' Haus becomes "Im Haus" and AusserHaus becomes "Außer Haus" with ß.
    ''' </summary>
    Public Shared Function GetGermanName(x As TerminLocations) As String
        Select Case x
            Case TerminLocations.AusserHaus
                Return "Außer Haus"
            Case TerminLocations.Haus
                Return "Im Haus"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' The report-recipient members put visibility in parentheses, for example
    ''' SichtbarerReportEmpfaenger gives "Reportempfänger (Sichtbar)".
    ''' </summary>
    Public Shared Function GetGermanName(x As TeilnehmerTypen) As String
        Select Case x
            Case TeilnehmerTypen.Assistent
                Return "Assistent"
            Case TeilnehmerTypen.AssistentHintergrund
                Return "Assistent (Hintergrund)"
            Case TeilnehmerTypen.SichtbarerReportEmpfaenger
                Return "Reportempfänger (Sichtbar)"
            Case TeilnehmerTypen.Teilnehmer
                Return "Teilnehmer"
            Case TeilnehmerTypen.UnsichtbarerReportEmpfaenger
                Return "Reportempfänger (Unsichtbar)"
            Case Else
                Return x.ToString
        End Select
    End Function

#Region "Internal Enums"
    ''' <summary>
    ''' InArbeit is shown as "Aktuell" and FertigFuerTest as "Fertig zum Test", so two texts differ
    ''' from their member names.
    ''' </summary>
    Public Shared Function GetGermanName([internal] As AufgabenStatusInternals) As String
        Select Case [internal]
            Case AufgabenStatusInternals.Archiv
                Return "Archiv"
            Case AufgabenStatusInternals.Fertig
                Return "Fertig"
            Case AufgabenStatusInternals.FertigFuerTest
                Return "Fertig zum Test"
            Case AufgabenStatusInternals.InArbeit
                Return "Aktuell"
            Case AufgabenStatusInternals.InVorbereitung
                Return "In Vorbereitung"
            Case AufgabenStatusInternals.Wartend
                Return "Wartend"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' ErfasstInteressent and VerkaufPruefung are shown with a slash, for example "Verkauf /
    ''' Prüfung".
    ''' </summary>
    Public Shared Function GetGermanName([internal] As KundenStatusInternals) As String
        Select Case [internal]
            Case KundenStatusInternals.Aktuell
                Return "Aktuell"
            Case KundenStatusInternals.Archiv
                Return "Archiv"
            Case KundenStatusInternals.ErfasstInteressent
                Return "Erfasst / Interessent"
            Case KundenStatusInternals.NichtAktuell
                Return "Nicht aktuell"
            Case KundenStatusInternals.VerkaufPruefung
                Return "Verkauf / Prüfung"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' Fertig is shown as "Erledigt", and Wartend is spelled out as "Wartet auf jemand anderen".
    ''' </summary>
    Public Shared Function GetGermanName(x As TerminStatusInternals) As String
        Select Case x
            Case TerminStatusInternals.Fertig
                Return "Erledigt"
            Case TerminStatusInternals.InBearbeitung
                Return "In Bearbeitung"
            Case TerminStatusInternals.InVorbereitung
                Return "Vorbereitung / Nicht begonnen"
            Case TerminStatusInternals.Wartend
                Return "Wartet auf jemand anderen"
            Case TerminStatusInternals.Zurückgestellt
                Return "Zurückgestellt"
            Case Else
                Return x.ToString
        End Select
    End Function

    ''' <summary>
    ''' The five project statuses keep their names, with InVorbereitung split into "In
    ''' Vorbereitung".
    ''' </summary>
    Public Shared Function GetGermanName([internal] As ProjektStatusInternals) As String
        Select Case [internal]
            Case ProjektStatusInternals.Aktuell
                Return "Aktuell"
            Case ProjektStatusInternals.Archiv
                Return "Archiv"
            Case ProjektStatusInternals.Erledigt
                Return "Erledigt"
            Case ProjektStatusInternals.InVorbereitung
                Return "In Vorbereitung"
            Case ProjektStatusInternals.Wartend
                Return "Wartend"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' Besetzt is shown as "Erledigt", the same text the AusschreibungenStatusInternals overload
    ''' gives for its Besetzt member.
    ''' </summary>
    Public Shared Function GetGermanName([internal] As StellenStatusInternals) As String
        Select Case [internal]
            Case StellenStatusInternals.Aktuell
                Return "Aktuell"
            Case StellenStatusInternals.Archiv
                Return "Archiv"
            Case StellenStatusInternals.Besetzt
                Return "Erledigt"
            Case StellenStatusInternals.InVorbereitung
                Return "In Vorbereitung"
            Case StellenStatusInternals.Wartend
                Return "Wartend"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' Identical texts to the StellenStatusInternals overload, member for member, but kept as
    ''' separate literals.
    ''' </summary>
    Public Shared Function GetGermanName([internal] As AusschreibungenStatusInternals) As String
        Select Case [internal]
            Case AusschreibungenStatusInternals.Aktuell
                Return "Aktuell"
            Case AusschreibungenStatusInternals.Archiv
                Return "Archiv"
            Case AusschreibungenStatusInternals.Besetzt
                Return "Erledigt"
            Case AusschreibungenStatusInternals.InVorbereitung
                Return "In Vorbereitung"
            Case AusschreibungenStatusInternals.Wartend
                Return "Wartend"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' Five event statuses; only InVorbereitung is split into words.
    ''' </summary>
    Public Shared Function GetGermanName([internal] As EventStatusInternals) As String
        Select Case [internal]
            Case EventStatusInternals.Angefragt
                Return "Angefragt"
            Case EventStatusInternals.InVorbereitung
                Return "In Vorbereitung"
            Case EventStatusInternals.Vorbereitet
                Return "Vorbereitet"
            Case EventStatusInternals.Beendet
                Return "Beendet"
            Case EventStatusInternals.Gestoppt
                Return "Gestoppt"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' Aktuell, Alt and InVorbereitung map to texts equal to their names, with the last split into
    ''' words.
    ''' </summary>
    Public Shared Function GetGermanName([internal] As FeedStatusInternals) As String
        Select Case [internal]
            Case FeedStatusInternals.Aktuell
                Return "Aktuell"
            Case FeedStatusInternals.Alt
                Return "Alt"
            Case FeedStatusInternals.InVorbereitung
                Return "In Vorbereitung"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' The Beendet and InBewerbung prefixes are dropped from most texts, for example
    ''' BeendetHatAbgesagt gives "Hat abgesagt". InBewerbungAblehnen is shown as the question
    ''' "Ablehnen?".
    ''' </summary>
    Public Shared Function GetGermanName([internal] As BewerbungenStatusInternals) As String
        Select Case [internal]
            Case BewerbungenStatusInternals.Eingang
                Return "Eingang"
            Case BewerbungenStatusInternals.InErfassung
                Return "In Erfassung"
            Case BewerbungenStatusInternals.InBewerbung
                Return "In Bewerbung"
            Case BewerbungenStatusInternals.InBewerbungEingeladen
                Return "Eingeladen"
            Case BewerbungenStatusInternals.InBewerbungEinstellungsgesprächDurchgeführt
                Return "Gespräch durchgeführt"
            Case BewerbungenStatusInternals.InBewerbungAblehnen
                Return "Ablehnen?"
            Case BewerbungenStatusInternals.BeendetWiedervorlage
                Return "Wiedervorlage"
            Case BewerbungenStatusInternals.BeendetAbgelehnt
                Return "Abgelehnt"
            Case BewerbungenStatusInternals.BeendetAngenommen
                Return "Angenommen"
            Case BewerbungenStatusInternals.BeendetHatAbgesagt
                Return "Hat abgesagt"
            Case BewerbungenStatusInternals.Archiv
                Return "Archiv"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' Three statuses keep their names, with InVorbereitung split into words.
    ''' </summary>
    Public Shared Function GetGermanName([internal] As BesondereTageStatusInternals) As String
        Select Case [internal]
            Case BesondereTageStatusInternals.Aktuell
                Return "Aktuell"
            Case BesondereTageStatusInternals.Archiv
                Return "Archiv"
            Case BesondereTageStatusInternals.InVorbereitung
                Return "In Vorbereitung"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    Public Shared Function GetGermanName([internal] As AnsprechpartnerStatusInternals)
        Select Case [internal]
            Case AnsprechpartnerStatusInternals.Aktuell
                Return "Aktuell"
            Case AnsprechpartnerStatusInternals.Archiv
                Return "Archiv"
            Case AnsprechpartnerStatusInternals.InZukunft
                Return "In Zukunft"
            Case AnsprechpartnerStatusInternals.Ruhend
                Return "Nicht aktuell / Ruhend"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' Five statuses keep their names, with the two-word members split.
    ''' </summary>
    Public Shared Function GetGermanName([internal] As SysteminfoStatusInternals) As String
        Select Case [internal]
            Case SysteminfoStatusInternals.Aktuell
                Return "Aktuell"
            Case SysteminfoStatusInternals.Archiv
                Return "Archiv"
            Case SysteminfoStatusInternals.InVorbereitung
                Return "In Vorbereitung"
            Case SysteminfoStatusInternals.NichtAktuell
                Return "Nicht aktuell"
            Case SysteminfoStatusInternals.Wartend
                Return "Wartend"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' Offen is widened to "Zugestellt / Offen" and Ruhend to "Gestoppt / Ruhend".
    ''' </summary>
    Public Shared Function GetGermanName([internal] As VertragStatusInternals) As String
        Select Case [internal]
            Case VertragStatusInternals.Aktuell
                Return "Aktuell"
            Case VertragStatusInternals.Archiv
                Return "Archiv"
            Case VertragStatusInternals.InVorbereitung
                Return "In Vorbereitung"
            Case VertragStatusInternals.Offen
                Return "Zugestellt / Offen"
            Case VertragStatusInternals.Ruhend
                Return "Gestoppt / Ruhend"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' Erfasst is shown as "Erfasst / Interessent" and Verkauf as "Verkauf / Prüfung"; "Nicht
    ''' Aktuell" keeps a capital A here, unlike the KundenStatusInternals overload.
    ''' </summary>
    Public Shared Function GetGermanName([internal] As KundenpartnerStatusInternals) As String
        Select Case [internal]
            Case KundenpartnerStatusInternals.Aktuell
                Return "Aktuell"
            Case KundenpartnerStatusInternals.Archiv
                Return "Archiv"
            Case KundenpartnerStatusInternals.Erfasst
                Return "Erfasst / Interessent"
            Case KundenpartnerStatusInternals.NichtAktuell
                Return "Nicht Aktuell"
            Case KundenpartnerStatusInternals.Verkauf
                Return "Verkauf / Prüfung"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' InZukunft and NichtAktuell are split into words; Aktuell and Archiv keep their names.
    ''' </summary>
    Public Shared Function GetGermanName([internal] As AnsprechpartnerKontaktStatusInternals) As String
        Select Case [internal]
            Case AnsprechpartnerKontaktStatusInternals.Aktuell
                Return "Aktuell"
            Case AnsprechpartnerKontaktStatusInternals.Archiv
                Return "Archiv"
            Case AnsprechpartnerKontaktStatusInternals.InZukunft
                Return "In Zukunft"
            Case AnsprechpartnerKontaktStatusInternals.NichtAktuell
                Return "Nicht aktuell"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' InPruefung gains its umlaut as "In Prüfung".
    ''' </summary>
    Public Shared Function GetGermanName([internal] As FamilienmitgliedStatusInternals) As String
        Select Case [internal]
            Case FamilienmitgliedStatusInternals.Aktuell
                Return "Aktuell"
            Case FamilienmitgliedStatusInternals.Archiv
                Return "Archiv"
            Case FamilienmitgliedStatusInternals.Erfasst
                Return "Erfasst"
            Case FamilienmitgliedStatusInternals.InPruefung
                Return "In Prüfung"
            Case FamilienmitgliedStatusInternals.NichtAktuell
                Return "Nicht aktuell"
            Case Else
                Return [internal].ToString
        End Select
    End Function

    ''' <summary>
    ''' Erledigt is shown as "Abgeschlossen", while the ProjektStatusInternals overload shows its
    ''' Erledigt member as "Erledigt".
    ''' </summary>
    Public Shared Function GetGermanName([internal] As KundenprojektStatusInternals) As String
        Select Case [internal]
            Case KundenprojektStatusInternals.Aktuell
                Return "Aktuell"
            Case KundenprojektStatusInternals.Archiv
                Return "Archiv"
            Case KundenprojektStatusInternals.Erledigt
                Return "Abgeschlossen"
            Case KundenprojektStatusInternals.InVorbereitung
                Return "In Vorbereitung"
            Case KundenprojektStatusInternals.Wartend
                Return "Wartend"
            Case Else
                Return [internal].ToString
        End Select
    End Function

#End Region

    ''' <summary>
    ''' VonAufPlanWennVorher is spelled out as a rule: an earlier start is cut to the planned start
    ''' time.
    ''' </summary>
    Public Shared Function GetGermanName(VonZeitenRunden As EVonZeitenRunden) As String
        Select Case VonZeitenRunden
            Case EVonZeitenRunden.Keine
                Return "Kein Runden"
            Case EVonZeitenRunden.Runden
                Return "Runden"
            Case EVonZeitenRunden.VonAufPlanWennVorher
                Return "Wenn früher, auf Planzeit-Anfang kürzen"
            Case Else
                Return VonZeitenRunden.ToString
        End Select
    End Function

    ''' <summary>
    ''' Mirrors the start-time overload: BisAufPlanWennLänger describes cutting a later end to the
    ''' planned end time.
    ''' </summary>
    Public Shared Function GetGermanName(BisZeitenRunden As EBisZeitenRunden) As String
        Select Case BisZeitenRunden
            Case EBisZeitenRunden.Keine
                Return "Kein Runden"
            Case EBisZeitenRunden.Runden
                Return "Runden"
            Case EBisZeitenRunden.BisAufPlanWennLänger
                Return "Wenn später, auf Planzeit-Ende kürzen"
            Case Else
                Return BisZeitenRunden.ToString
        End Select
    End Function

    ''' <summary>
    ''' Eight members are mapped; the two StempelPausenWennGrößer members spell out which pause they
    ''' are compared with.
    ''' </summary>
    Public Shared Function GetGermanName(Pausenberücksichtigung As EPausenberücksichtigung) As String
        Select Case Pausenberücksichtigung
            Case EPausenberücksichtigung.Keine
                Return "Keine Pausenberücksichtigung"
            Case EPausenberücksichtigung.PlanPausen
                Return "Plan-Pausen"
            Case EPausenberücksichtigung.StempelPausenGerundet
                Return "Stempelpausen runden"
            Case EPausenberücksichtigung.StempelPausenWennGrößerPlanpausen
                Return "Stempelpausen, wenn größer als Planpausen"
            Case EPausenberücksichtigung.Arbeitsabhängig
                Return "Arbeitszeitabhängige Pausen"
            Case EPausenberücksichtigung.StempelpausenWennGrößerArbeitsabhängig
                Return "Stempelpausen, wenn größer als arbeitszeitabhängige Pausen"
            Case EPausenberücksichtigung.Manuell
                Return "Manuelle Pausen"
            Case EPausenberücksichtigung.StempelPausen
                Return "Stempelpausen"
            Case Else
                Return Pausenberücksichtigung.ToString
        End Select
    End Function

    ''' <summary>
    ''' Both members return a text with "Pausen" added, even Keine, which gives "Keine
    ''' Pausenrundung".
    ''' </summary>
    Public Shared Function GetGermanName(PausenRunden As EPausenRunden) As String
        Select Case PausenRunden
            Case EPausenRunden.Keine
                Return "Keine Pausenrundung"
            Case EPausenRunden.Runden
                Return "Pausen runden"
            Case Else
                Return PausenRunden.ToString
        End Select
    End Function

    ''' <summary>
    ''' The DP members are written out as "Wie Dienstplan" followed by the number, and AusStamm is
    ''' shown as "Aus Stammzuordnung".
    ''' </summary>
    Public Shared Function GetGermanName(ArbeitsplatzTätigkeitsbestimmung As EArbeitsplatzTätigkeitsbestimmung) As String
        Select Case ArbeitsplatzTätigkeitsbestimmung
            Case EArbeitsplatzTätigkeitsbestimmung.AusPlandaten
                Return "Aus Plandaten"
            Case EArbeitsplatzTätigkeitsbestimmung.WieDP4
                Return "Wie Dienstplan 4"
            Case EArbeitsplatzTätigkeitsbestimmung.WieDP4inklWochentagsfilter
                Return "Wie Dienstplan 4, incl. Wochentagsfilter"
            Case EArbeitsplatzTätigkeitsbestimmung.WieDP5
                Return "Wie Dienstplan 5"
            Case EArbeitsplatzTätigkeitsbestimmung.AusStamm
                Return "Aus Stammzuordnung"
            Case Else
                Return ArbeitsplatzTätigkeitsbestimmung.ToString
        End Select
    End Function

    ''' <summary>
    ''' Ausgleiche is shown as "Zeitkontoausgleiche"; the other six data sources keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(dataSource As AbrechnungsmodellDatenquellen) As String
        Select Case dataSource
            Case AbrechnungsmodellDatenquellen.Arbeitszeiten
                Return "Arbeitszeiten"
            Case AbrechnungsmodellDatenquellen.Ausgleiche
                Return "Zeitkontoausgleiche"
            Case AbrechnungsmodellDatenquellen.Buchungen
                Return "Buchungen"
            Case AbrechnungsmodellDatenquellen.Fehlzeiten
                Return "Fehlzeiten"
            Case AbrechnungsmodellDatenquellen.Leistungen
                Return "Leistungen"
            Case AbrechnungsmodellDatenquellen.Lohnbestandteile
                Return "Lohnbestandteile"
            Case AbrechnungsmodellDatenquellen.Mehrarbeit
                Return "Mehrarbeit"
            Case Else
                Return dataSource.ToString
        End Select
    End Function

    ''' <summary>
    ''' BetragNachBerechnung is shown as "Endbetrag nach Berechnung".
    ''' </summary>
    Public Shared Function GetGermanName(factorSource As AbrechnungsmodellFaktorquellen) As String
        Select Case factorSource
            Case AbrechnungsmodellFaktorquellen.Fix
                Return "Fix"
            Case AbrechnungsmodellFaktorquellen.Stundenlohn
                Return "Stundenlohn"
            Case AbrechnungsmodellFaktorquellen.BetragNachBerechnung
                Return "Endbetrag nach Berechnung"
            Case Else
                Return factorSource.ToString
        End Select
    End Function

    ''' <summary>
    ''' Only Keiner is listed; every other member is shown through its identifier.
    ''' </summary>
    Public Shared Function GetGermanName(type As GeldkontoKassensturzTypen) As String
        Select Case type
            Case GeldkontoKassensturzTypen.Keiner
                Return "Keiner"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Same pattern as the cash-count overload: Keiner is listed and everything else falls back to
    ''' ToString.
    ''' </summary>
    Public Shared Function GetGermanName(type As GeldkontoAbschlussTypen) As String
        Select Case type
            Case GeldkontoAbschlussTypen.Keiner
                Return "Keiner"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Again only Keiner is handled explicitly.
    ''' </summary>
    Public Shared Function GetGermanName(type As GeldkontoEndbestandTypen) As String
        Select Case type
            Case GeldkontoEndbestandTypen.Keiner
                Return "Keiner"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Einnahme and Ausgabe keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(type As BuchungsTypen) As String
        Select Case type
            Case BuchungsTypen.Einnahme
                Return "Einnahme"
            Case BuchungsTypen.Ausgabe
                Return "Ausgabe"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Both members are split into words, "Nicht in Losung" and "In Losung".
    ''' </summary>
    Public Shared Function GetGermanName(losung As KontoTageslosungen) As String
        Select Case losung
            Case KontoTageslosungen.NichtInLosung
                Return "Nicht in Losung"
            Case KontoTageslosungen.InLosung
                Return "In Losung"
            Case Else
                Return losung.ToString
        End Select
    End Function

    ''' <summary>
    ''' Leiter and Alle keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(level As ClosedDayLevel) As String
        Select Case level
            Case ClosedDayLevel.Leiter
                Return "Leiter"
            Case ClosedDayLevel.Alle
                Return "Alle"
            Case Else
                Return level.ToString
        End Select
    End Function

    ''' <summary>
    ''' Four intervals; the VertragsIntervalle overload returns the same texts for these and adds
    ''' Woche and Halbjahr.
    ''' </summary>
    Public Shared Function GetGermanName(interval As PlanzahlIntervalle) As String
        Select Case interval
            Case PlanzahlIntervalle.Jahr
                Return "Jahr"
            Case PlanzahlIntervalle.Monat
                Return "Monat"
            Case PlanzahlIntervalle.Quartal
                Return "Quartal"
            Case PlanzahlIntervalle.Tag
                Return "Tag"
            Case Else
                Return interval.ToString
        End Select
    End Function

    ''' <summary>
    ''' Each member is split into a lower-case phrase, for example "Weniger ist besser".
    ''' </summary>
    Public Shared Function GetGermanName(type As Verbesserungstypen) As String
        Select Case type
            Case Verbesserungstypen.WenigerIstBesser
                Return "Weniger ist besser"
            Case Verbesserungstypen.MehrIstBesser
                Return "Mehr ist besser"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' NichtBerücksichtigen is split into "Nicht berücksichtigen".
    ''' </summary>
    Public Shared Function GetGermanName(type As Auswertungsberücksichtigungen) As String
        Select Case type
            Case Auswertungsberücksichtigungen.Berücksichtigen
                Return "Berücksichtigen"
            Case Auswertungsberücksichtigungen.NichtBerücksichtigen
                Return "Nicht berücksichtigen"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' The three customer types keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(type As Kundentypen) As String
        Select Case type
            Case Kundentypen.Kunde
                Return "Kunde"
            Case Kundentypen.Lieferant
                Return "Lieferant"
            Case Kundentypen.Partner
                Return "Partner"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Four levels keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(level As KundenVIPLevel) As String
        Select Case level
            Case KundenVIPLevel.Hoch
                Return "Hoch"
            Case KundenVIPLevel.Niedrig
                Return "Niedrig"
            Case KundenVIPLevel.Normal
                Return "Normal"
            Case KundenVIPLevel.Premium
                Return "Premium"
            Case Else
                Return level.ToString
        End Select
    End Function

    ''' <summary>
    ''' NichtAktiv is split into "Nicht aktiv".
    ''' </summary>
    Public Shared Function GetGermanName(state As AnsprechpartnerStatus) As String
        Select Case state
            Case AnsprechpartnerStatus.Aktiv
                Return "Aktiv"
            Case AnsprechpartnerStatus.NichtAktiv
                Return "Nicht aktiv"
            Case Else
                Return state.ToString
        End Select
    End Function

    ''' <summary>
    ''' Qualifiers become parenthetical: FestPrivat gives "Fest (Privat)", MailPlan gives "E-Mail
    ''' (Plan)", and Mail alone becomes "E-Mail" with a hyphen.
    ''' </summary>
    Public Shared Function GetGermanName(type As KontaktTypen) As String
        Select Case type
            Case KontaktTypen.Fax
                Return "Fax"
            Case KontaktTypen.FestGeschäftlich
                Return "Fest (Geschäftlich)"
            Case KontaktTypen.FestPrivat
                Return "Fest (Privat)"
            Case KontaktTypen.Mail
                Return "E-Mail"
            Case KontaktTypen.Mobil
                Return "Mobil"
            Case KontaktTypen.MobilGeschäftlich
                Return "Mobil (Geschäftlich)"
            Case KontaktTypen.MobilPrivat
                Return "Mobil (Privat)"
            Case KontaktTypen.SMSPlan
                Return "SMS (Plan)"
            Case KontaktTypen.MailPlan
                Return "E-Mail (Plan)"
            Case KontaktTypen.FacebookPosten
                Return "Facebook (posten)"
            Case KontaktTypen.GooglePosten
                Return "Google (posten)"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' The three contact ways keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(contactWay As KontaktwegeEnum) As String
        Select Case contactWay
            Case KontaktwegeEnum.Email
                Return "Email"
            Case KontaktwegeEnum.Schriftlich
                Return "Schriftlich"
            Case KontaktwegeEnum.Telefon
                Return "Telefon"
            Case Else
                Return contactWay.ToString
        End Select
    End Function

    ''' <summary>
    ''' TeamViewer and RDP keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(type As Fernzugriffstypen) As String
        Select Case type
            Case Fernzugriffstypen.TeamViewer
                Return "TeamViewer"
            Case Fernzugriffstypen.RDP
                Return "RDP"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Version digits are separated from "Windows" by a space, so Windows81 gives "Windows 8.1";
    ''' WindowsServer2008R2 keeps R2 joined to the year.
    ''' </summary>
    Public Shared Function GetGermanName(os As Betriebssysteme) As String
        Select Case os
            Case Betriebssysteme.Windows10
                Return "Windows 10"
            Case Betriebssysteme.Windows7
                Return "Windows 7"
            Case Betriebssysteme.Windows8
                Return "Windows 8"
            Case Betriebssysteme.Windows81
                Return "Windows 8.1"
            Case Betriebssysteme.WindowsServer2008
                Return "Windows Server 2008"
            Case Betriebssysteme.WindowsServer2008R2
                Return "Windows Server 2008R2"
            Case Betriebssysteme.WindowsServer2012
                Return "Windows Server 2012"
            Case Betriebssysteme.WindowsXP
                Return "Windows XP"
            Case Else
                Return os.ToString
        End Select
    End Function

    ''' <summary>
    ''' AppServer becomes "App-Server" and TerminalServer "Terminal Server".
    ''' </summary>
    Public Shared Function GetGermanName(type As TerminalServerTypen) As String
        Select Case type
            Case TerminalServerTypen.AppServer
                Return "App-Server"
            Case TerminalServerTypen.Keiner
                Return "Keiner"
            Case TerminalServerTypen.TerminalServer
                Return "Terminal Server"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Six intervals from Tag to Jahr keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(interval As VertragsIntervalle) As String
        Select Case interval
            Case VertragsIntervalle.Jahr
                Return "Jahr"
            Case VertragsIntervalle.Monat
                Return "Monat"
            Case VertragsIntervalle.Quartal
                Return "Quartal"
            Case VertragsIntervalle.Tag
                Return "Tag"
            Case VertragsIntervalle.Woche
                Return "Woche"
            Case VertragsIntervalle.Halbjahr
                Return "Halbjahr"
            Case Else
                Return interval.ToString
        End Select
    End Function

    Public Shared Function GetGermanName(paymentType As VertragsZahlungsTypen) As String
        Select Case paymentType
            ' The lower-case type name still resolves to VertragsZahlungsTypen, since VB
            ' identifiers ignore case.
            Case vertragszahlungstypen.Überweisung
                Return "Überweisung"
            Case vertragszahlungstypen.Bankeinzug
                Return "Bankeinzug"
            Case Else
                Return paymentType.ToString
        End Select
    End Function

    ''' <summary>
    ''' Most legal forms keep their abbreviation as text; EK is shown as "e.K." and the two Verein
    ''' members are split into words.
    ''' </summary>
    Public Shared Function GetGermanName(type As Unternehmensformen) As String
        Select Case type
            Case Unternehmensformen.AG
                Return "AG"
            Case Unternehmensformen.EK
                Return "e.K."
            Case Unternehmensformen.gAG
                Return "gAG"
            Case Unternehmensformen.GbR
                Return "GbR"
            Case Unternehmensformen.GGmbH
                Return "GGmbH"
            Case Unternehmensformen.GmbH
                Return "GmbH"
            Case Unternehmensformen.InvAG
                Return "InvAG"
            Case Unternehmensformen.KG
                Return "KG"
            Case Unternehmensformen.KGaA
                Return "KGaA"
            Case Unternehmensformen.NichtEingetragenerVerein
                Return "Nicht eingetragener Verein"
            Case Unternehmensformen.OHG
                Return "OHG"
            Case Unternehmensformen.Partenreederei
                Return "Partenreederei"
            Case Unternehmensformen.PartG
                Return "PartG"
            Case Unternehmensformen.PartGmbH
                Return "PartGmbH"
            Case Unternehmensformen.UG
                Return "UG"
            Case Unternehmensformen.VVaG
                Return "VVaG"
            Case Unternehmensformen.WirtschaftlicherVerein
                Return "Wirtschaftlicher Verein"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Keine and Gehalt keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(type As VertragBuchungsarten) As String
        Select Case type
            Case VertragBuchungsarten.Keine
                Return "Keine"
            Case VertragBuchungsarten.Gehalt
                Return "Gehalt"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Ausgang and Eingang keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(type As Vorgangsarten) As String
        Select Case type
            Case Vorgangsarten.Ausgang
                Return "Ausgang"
            Case Vorgangsarten.Eingang
                Return "Eingang"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Five document types keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(type As Vorgangstypen) As String
        Select Case type
            Case Vorgangstypen.Auftrag
                Return "Auftrag"
            Case Vorgangstypen.Angebot
                Return "Angebot"
            Case Vorgangstypen.Gutschrift
                Return "Gutschrift"
            Case Vorgangstypen.Lieferung
                Return "Lieferung"
            Case Vorgangstypen.Rechnung
                Return "Rechnung"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' AusserHaus is written "Außer Haus" with ß, the same text as the TerminLocations overload.
    ''' </summary>
    Public Shared Function GetGermanName(type As VorgangMwStTypen) As String
        Select Case type
            Case VorgangMwStTypen.AusserHaus
                Return "Außer Haus"
            Case VorgangMwStTypen.EU
                Return "EU"
            Case VorgangMwStTypen.Normal
                Return "Normal"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Kein is widened to "Keine Ausgabe", so it is not confused with the Ausgabe text.
    ''' </summary>
    Public Shared Function GetGermanName(type As VorgangspositionAusgabetypen) As String
        Select Case type
            Case VorgangspositionAusgabetypen.Kein
                Return "Keine Ausgabe"
            Case VorgangspositionAusgabetypen.Ausgabe
                Return "Ausgabe"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' The two Trennzeile members put their kind in parentheses, for example "Trennzeile (Option)".
    ''' </summary>
    Public Shared Function GetGermanName(type As VorgangspositionZeilentypen) As String
        Select Case type
            Case VorgangspositionZeilentypen.Gruppensumme
                Return "Gruppensumme"
            Case VorgangspositionZeilentypen.Leerzeile
                Return "Leerzeile"
            Case VorgangspositionZeilentypen.Position
                Return "Position"
            Case VorgangspositionZeilentypen.Seitenumbruch
                Return "Seitenumbruch"
            Case VorgangspositionZeilentypen.TrennzeileEinfach
                Return "Trennzeile (Einfach)"
            Case VorgangspositionZeilentypen.TrennzeileOption
                Return "Trennzeile (Option)"
            Case VorgangspositionZeilentypen.Zwischensumme
                Return "Zwischensumme"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' InOption and NichtInSumme are split into words.
    ''' </summary>
    Public Shared Function GetGermanName(type As VorgangspositionSummierungen) As String
        Select Case type
            Case VorgangspositionSummierungen.Gesamt
                Return "Gesamt"
            Case VorgangspositionSummierungen.InOption
                Return "In Option"
            Case VorgangspositionSummierungen.NichtInSumme
                Return "Nicht in Summe"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' EineStufeEingerueckt gains its umlaut as "Eine Stufe eingerückt".
    ''' </summary>
    Public Shared Function GetGermanName(type As VorgangspositionEinschublevel) As String
        Select Case type
            Case VorgangspositionEinschublevel.Hauptebene
                Return "Hauptebene"
            Case VorgangspositionEinschublevel.EineStufeEingerueckt
                Return "Eine Stufe eingerückt"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Aktiv and Inaktiv keep their names.
    ''' </summary>
    Public Shared Function GetGermanName(state As SystemOrdnerStatuswerte) As String
        Select Case state
            Case SystemOrdnerStatuswerte.Aktiv
                Return "Aktiv"
            Case SystemOrdnerStatuswerte.Inaktiv
                Return "Inaktiv"
            Case Else
                Return state.ToString
        End Select
    End Function

    ''' <summary>
    ''' Returns the same six texts as the TaskPrioritäten overload, each through its own literal.
    ''' </summary>
    Public Shared Function GetGermanName(prio As KundenprojektPrioritäten) As String
        Select Case prio
            Case KundenprojektPrioritäten.Akut
                Return "Akut"
            Case KundenprojektPrioritäten.Hoch
                Return "Hoch"
            Case KundenprojektPrioritäten.Keine
                Return "Keine"
            Case KundenprojektPrioritäten.Mittel
                Return "Mittel"
            Case KundenprojektPrioritäten.Niedrig
                Return "Niedrig"
            Case KundenprojektPrioritäten.SehrHoch
                Return "Sehr hoch"
            Case Else
                Return prio.ToString
        End Select
    End Function

    ''' <summary>
    ''' Only Keiner is listed; other bottom styles show their identifier.
    ''' </summary>
    Public Shared Function GetGermanName(type As PrintStyleBottomTypen) As String
        Select Case type
            Case PrintStyleBottomTypen.Keiner
                Return "Keiner"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' Same as the bottom-style overload: only Keiner is mapped.
    ''' </summary>
    Public Shared Function GetGermanName(type As PrintStyleTopTypen) As String
        Select Case type
            Case PrintStyleTopTypen.Keiner
                Return "Keiner"
            Case Else
                Return type.ToString
        End Select
    End Function

    ''' <summary>
    ''' The parameter shares its name with the TaxClass type, which VB matches regardless of case.
    ''' Roman-numeral members return themselves, and NoInformation, NoCard and Flat become "Keine
    ''' Angabe", "Keine Karte" and "Pauschal".
    ''' </summary>
    Public Shared Function GetGermanName(taxClass As TaxClass) As String
        Select Case taxClass
            Case taxClass.NoInformation
                Return "Keine Angabe"
            Case taxClass.I
                Return "I"
            Case taxClass.II
                Return "II"
            Case taxClass.III
                Return "III"
            Case taxClass.IV
                Return "IV"
            Case taxClass.V
                Return "V"
            Case taxClass.VI
                Return "VI"
            Case taxClass.NoCard
                Return "Keine Karte"
            Case taxClass.Flat
                Return "Pauschal"
            Case Else
                Return taxClass.ToString
        End Select
    End Function

    ''' <summary>
    ''' The labels use the namespace-qualified HumanResourcesEnums.Confession because the parameter
    ''' has the same name as the type. Keine is shown as "--", and every other listed member returns
    ''' its own name.
    ''' </summary>
    Public Shared Function GetGermanName(confession As Confession) As String
        Select Case confession
            Case HumanResourcesEnums.Confession.Kammerbeitrag
                Return "Kammerbeitrag"
            Case HumanResourcesEnums.Confession.Keine
                Return "--"
            Case HumanResourcesEnums.Confession.EV
                Return "EV"
            Case HumanResourcesEnums.Confession.RK
                Return "RK"
            Case HumanResourcesEnums.Confession.AK
                Return "AK"
            Case HumanResourcesEnums.Confession.LT
                Return "LT"
            Case HumanResourcesEnums.Confession.FR
                Return "FR"
            Case HumanResourcesEnums.Confession.FA
                Return "FA"
            Case HumanResourcesEnums.Confession.FB
                Return "FB"
            Case HumanResourcesEnums.Confession.FM
                Return "FM"
            Case HumanResourcesEnums.Confession.FG
                Return "FG"
            Case HumanResourcesEnums.Confession.FS
                Return "FS"
            Case HumanResourcesEnums.Confession.IB
                Return "IB"
            Case HumanResourcesEnums.Confession.IL
                Return "IL"
            Case HumanResourcesEnums.Confession.IS
                Return "IS"
            Case HumanResourcesEnums.Confession.IW
                Return "IW"
            Case HumanResourcesEnums.Confession.JD
                Return "JD"
            Case HumanResourcesEnums.Confession.RF
                Return "RF"
            Case HumanResourcesEnums.Confession.UN
                Return "UN"
            Case HumanResourcesEnums.Confession.JH
                Return "JH"
            Case HumanResourcesEnums.Confession.IH
                Return "IH"
            Case Else
                Return confession.ToString
        End Select
    End Function

End Class
