''' <summary>
''' Values run from 0 in declaration order, so reordering or inserting members renumbers every
''' later one.
''' </summary>
Public Enum ZahlwegEnum
    Bar
    DTA
    Scheck
    Überweisung
    Einzug
End Enum

Public Enum ZeitVergleichsOptionen
    Keine
    Kleiner
    KleinerGleich
    IstGleich
    GroesserGleich
    Groesser
    Aus = Keine
    Nichtpruefen = Keine
    Gleich = IstGleich
    GroßerAls = Groesser
    GroßerAlsOderGleich = GroesserGleich
    KleinerAlsOderGleich = KleinerGleich
End Enum

''' <summary>
''' Values 4 to 10 have no member, so new actions can take them without moving MitLeitungKlären
''' off 11.
''' </summary>
Public Enum ZeitenMitarbeiterAktion
    OKKeineAktionNotwendig = 0
    Erfasst = 1
    DienstgangErfasst = 2
    DienstgangBestätigen = 3
    ''' <summary>
    ''' die Leitung will diese Zeiten haben
    ''' </summary>
    ''' <remarks>entweder unique und in Wunsch gebucht oder unique in Korrektur und noch nicht in Kommen oder Gehen</remarks>
    MitLeitungKlären = 11
    leer = OKKeineAktionNotwendig
End Enum

Public Enum ZeitenStatusEinsatz
    Erfasst = 0
    Bearbeitet = 5
    Klären = 10
    KorrekturInVorbereitung = 20
    KorrekturBeantragt = 23
    KorrekturZurückgezogen = 26
    KorrekturInPrüfung = 31
    KorrekturKlären = 32
    KorrekturAbgelehnt = 37
    KorrekturAngepasstÜbernommen = 38
    KorrekturÜbernommen = 39
    Merken = 98
    Genehmigt = 99
    Ausgewählt = Genehmigt
    Korrekturgenehmigt = KorrekturÜbernommen
    leer = 100
    Bestätigt = 101
    Geloescht = 102
End Enum

''' <summary>
''' Only ValueDifference has an explicit number, so HighestValue becomes 4 and the values 1 and
''' 2 belong to no member.
''' </summary>
Public Enum ZuschlagsgruppenAuswahl
    TimeDifference
    ValueDifference = 3
    HighestValue
    SFN_Zeitdifferenz = TimeDifference
    Wert_Differenz = ValueDifference
    Höchster_Wert = HighestValue
    KeinAuswahl = 5
    Einzeln = 6
    Differenzbetrachtung = 7
    Höchstbetrag = 8
    Alle = 9
End Enum

''' <summary>
''' Werte, die weiterverarbeitet werden, oder mit umgekehrtem Vorzeichen in eine andere Gruppe übertragen werden.
''' </summary>
''' <remarks>zum Beispiel Überstunden mit umgekehrtem Vorzeichen in Überstunden-Bezahlen oder Konto "Überstunden"</remarks>
Public Enum WerteUmkehren
    Keine
    NegativeWerte
    PositiveWerte
    Negative = NegativeWerte
    Positive = PositiveWerte
    NegativPositiv = 3
    PositivNegativ = 4
End Enum

Public Enum WunschartEnum
    Arbeitszeit = 0
    Freizeit = 1
    Unklar = 2
    Wunsch = Arbeitszeit
    Frei = Freizeit
    Vielleicht = Unklar
End Enum

''' <summary>
''' KeinZeitkonto is -1, so an uninitialised Zeitkontoart reads as Stundenbasis (0), not as
''' having no time account.
''' </summary>
Public Enum Zeitkontoart
    KeinZeitkonto = -1
    Stundenbasis = 0 'Minutenbasis
    Tagesbasis = 1
    TagesStundenbasis = 2
    TagesReststundenbasis = 3 'Mischung aus Tag und Stunde
End Enum
