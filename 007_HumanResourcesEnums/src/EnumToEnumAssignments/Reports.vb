' Translates a report identifier into the metadata used to classify it: a broad category, a finer
' group, the category that owns a group, and the fixed list of subreports a report is built from.
' Every function is a stateless Shared lookup made of a Select Case over enum values, so results
' depend only on the argument and calls can come in any order. A category can be reached two ways,
' directly through GetReportCategory or by passing the output of GetReportGroup into
' GetReportGroupCategory. These are separate tables, so a report that is added or moved has to be
' edited in each function that should know about it.
Imports Enums = HumanResourcesEnums

Namespace EnumToEnumAssignments
    ''' <summary>
    ''' Has no fields and every member is Shared, so it is used through the class name and never
    ''' needs an instance.
    ''' </summary>
    Public Class Reports
        ''' <summary>
        ''' Returns the top-level category for a report by direct lookup, without consulting
        ''' GetReportGroup. For example, Abrechnung maps straight to Abrechungen. The group route
        ''' gives the same result: GetReportGroup yields AbrechungsAblaufBezogen, and
        ''' GetReportGroupCategory maps that to Abrechungen.
        ''' </summary>
        Public Shared Function GetReportCategory(ByVal report As Enums.Reports) As Enums.ReportCategorys
            ' Many reports share a category, but each one is listed as its own Case. Merging them
            ' into one comma-separated Case would not change any result.
            Select Case report
                ' Abrechnung is the only listed report in the Abrechungen category, and it is also
                ' the only one in the AbrechungsAblaufBezogen group.
                Case Enums.Reports.Abrechnung
                    Return Enums.ReportCategorys.Abrechungen
                Case Enums.Reports.ArbeitsplätzeListe
                    Return Enums.ReportCategorys.Stammdaten
                ' The Beta, Hoch and Quer variants of the workplace weekly plan are separate enum
                ' values, so each must be listed. All three land in Dienstplan.
                Case Enums.Reports.ArbplWochenplanBeta
                    Return Enums.ReportCategorys.Dienstplan
                Case Enums.Reports.ArbplWochenplanHoch
                    Return Enums.ReportCategorys.Dienstplan
                Case Enums.Reports.ArbplWochenplanQuer
                    Return Enums.ReportCategorys.Dienstplan
                Case Enums.Reports.Befreiungsantrag
                    Return Enums.ReportCategorys.Stammdaten
                ' Betriebsstruktur goes to Erfassungsformulare rather than Stammdaten. This
                ' matches its group ErfassungStammdaten, which GetReportGroupCategory also maps to
                ' Erfassungsformulare.
                Case Enums.Reports.Betriebsstruktur
                    Return Enums.ReportCategorys.Erfassungsformulare
                Case Enums.Reports.Betriebstag
                    Return Enums.ReportCategorys.BerichteAuswertung
                Case Enums.Reports.Betriebswoche
                    Return Enums.ReportCategorys.BerichteAuswertung
                Case Enums.Reports.DienstplanTagAbteilung
                    Return Enums.ReportCategorys.Dienstplan
                Case Enums.Reports.FehlzeitenSummen
                    Return Enums.ReportCategorys.Mitarbeiter
                Case Enums.Reports.Geburtstagsliste
                    Return Enums.ReportCategorys.Stammdaten
                Case Enums.Reports.Jahresfehlzeiten
                    Return Enums.ReportCategorys.Mitarbeiter
                Case Enums.Reports.JahresfehlzeitenQuer
                    Return Enums.ReportCategorys.Mitarbeiter
                Case Enums.Reports.LoginCodes
                    Return Enums.ReportCategorys.Stammdaten
                Case Enums.Reports.MANachrichten
                    Return Enums.ReportCategorys.Stammdaten
                Case Enums.Reports.MAWochenplanHoch
                    Return Enums.ReportCategorys.Dienstplan
                Case Enums.Reports.MAWochenplanQuer
                    Return Enums.ReportCategorys.Dienstplan
                ' MAWunschbuch is classed under Mitarbeiter alongside the absence reports. Its
                ' group Fehlzeiten resolves to the same category.
                Case Enums.Reports.MAWunschbuch
                    Return Enums.ReportCategorys.Mitarbeiter
                Case Enums.Reports.MitarbeitereinsätzeHoch
                    Return Enums.ReportCategorys.Arbeitszeiten
                Case Enums.Reports.MitarbeitereinsätzeQuer
                    Return Enums.ReportCategorys.Arbeitszeiten
                Case Enums.Reports.MitarbeitereinsätzeSummen
                    Return Enums.ReportCategorys.Arbeitszeiten
                Case Enums.Reports.MitarbeiterErfassungsbogen
                    Return Enums.ReportCategorys.Erfassungsformulare
                Case Enums.Reports.MitarbeiterfehlzeitenListe
                    Return Enums.ReportCategorys.Mitarbeiter
                Case Enums.Reports.Mitarbeiterstammblatt
                    Return Enums.ReportCategorys.Stammdaten
                Case Enums.Reports.Monatszeiten
                    Return Enums.ReportCategorys.Arbeitszeiten
                Case Enums.Reports.NotwendigeDokumente
                    Return Enums.ReportCategorys.Stammdaten
                Case Enums.Reports.PlanzeitenMitarbeiter
                    Return Enums.ReportCategorys.Dienstplan
                Case Enums.Reports.PlanzeitenMitarbeiterWoche
                    Return Enums.ReportCategorys.Dienstplan
                Case Enums.Reports.Stempelzeiten
                    Return Enums.ReportCategorys.Arbeitszeiten
                Case Enums.Reports.TageseinsätzeHoch
                    Return Enums.ReportCategorys.Arbeitszeiten
                Case Enums.Reports.TageseinsätzeKostenstellensummen
                    Return Enums.ReportCategorys.Arbeitszeiten
                Case Enums.Reports.TageseinsätzeQuer
                    Return Enums.ReportCategorys.Arbeitszeiten
                Case Enums.Reports.TagesplanBeta
                    Return Enums.ReportCategorys.Dienstplan
                Case Enums.Reports.Telefonliste
                    Return Enums.ReportCategorys.Stammdaten
                Case Enums.Reports.TelefonlisteBild
                    Return Enums.ReportCategorys.Stammdaten
                Case Enums.Reports.TätigkeitenListe
                    Return Enums.ReportCategorys.Stammdaten
                Case Enums.Reports.Urlaubsantrag
                    Return Enums.ReportCategorys.Erfassungsformulare
                Case Enums.Reports.ZeitkontoMitarbeiter
                    Return Enums.ReportCategorys.Mitarbeiter
                Case Enums.Reports.ZeitkontoSummen
                    Return Enums.ReportCategorys.Mitarbeiter
                ' The reservation, event and meeting reports below use their own categories
                ' instead of the staff-planning ones above.
                Case Enums.Reports.Reservations
                    Return Enums.ReportCategorys.Reservierungen

                ' The five event reports here and EventLocations further down all yield Events.
                ' EventLocations sits after the meeting block, so search the whole Select when
                ' checking an event report.
                Case Enums.Reports.EventDetails
                    Return Enums.ReportCategorys.Events
                Case Enums.Reports.EventAgenda
                    Return Enums.ReportCategorys.Events
                Case Enums.Reports.EventFunctions
                    Return Enums.ReportCategorys.Events
                Case Enums.Reports.EventTaskList
                    Return Enums.ReportCategorys.Events
                Case Enums.Reports.EventTask
                    Return Enums.ReportCategorys.Events

                Case Enums.Reports.MeetingDetails
                    Return Enums.ReportCategorys.Meetings
                Case Enums.Reports.MeetingProtocolls
                    Return Enums.ReportCategorys.Meetings
                Case Enums.Reports.MeetingThemeCards
                    Return Enums.ReportCategorys.Meetings
                Case Enums.Reports.EventLocations
                    Return Enums.ReportCategorys.Events
                Case Enums.Reports.ArbeitszeitenListe
                    Return Enums.ReportCategorys.Arbeitszeiten
                Case Enums.Reports.ArbeitszeitenErfassen
                    Return Enums.ReportCategorys.Arbeitszeiten
                ' Notizen, EmploymentWebAccessInfo, SimpleListItemList, TreeList and
                ' Einsatzbestätigung return Allgemein, the same value Case Else gives, so deleting
                ' any of these Cases would not change its result. EmploymentsList, listed among
                ' them, is the exception and does need its Case to reach Stammdaten.
                Case Enums.Reports.Notizen
                    Return Enums.ReportCategorys.Allgemein
                Case Enums.Reports.EmploymentWebAccessInfo
                    Return Enums.ReportCategorys.Allgemein
                Case Enums.Reports.EmploymentsList
                    Return Enums.ReportCategorys.Stammdaten
                Case Enums.Reports.SimpleListItemList
                    Return Enums.ReportCategorys.Allgemein
                Case Enums.Reports.TreeList
                    Return Enums.ReportCategorys.Allgemein
                Case Enums.Reports.Einsatzbestätigung
                    Return Enums.ReportCategorys.Allgemein
                ' Any value without its own Case falls back to Allgemein instead of raising an
                ' error. This includes an integer cast to Reports that names no member, so callers
                ' always get a defined category.
                Case Else
                    Return Enums.ReportCategorys.Allgemein
            End Select
        End Function

        ''' <summary>
        ''' Returns the finer group of a report, one level below the category; passing the result to
        ''' GetReportGroupCategory yields a category. For example, Urlaubsantrag gives
        ''' ErfassungFehlzeiten here, and that group maps to Erfassungsformulare, the same value
        ''' GetReportCategory returns for it directly.
        ''' </summary>
        Public Shared Function GetReportGroup(ByVal report As Enums.Reports) As Enums.ReportGroups
            Select Case report
                Case Enums.Reports.Abrechnung
                    Return Enums.ReportGroups.AbrechungsAblaufBezogen
                Case Enums.Reports.ArbeitsplätzeListe
                    Return Enums.ReportGroups.Organisation
                Case Enums.Reports.ArbplWochenplanBeta
                    Return Enums.ReportGroups.Wochenpläne
                Case Enums.Reports.ArbplWochenplanHoch
                    Return Enums.ReportGroups.Wochenpläne
                Case Enums.Reports.ArbplWochenplanQuer
                    Return Enums.ReportGroups.Wochenpläne
                Case Enums.Reports.Befreiungsantrag
                    Return Enums.ReportGroups.StammdatenMitarbeiter
                ' Entry forms are split by subject. Betriebsstruktur and
                ' MitarbeiterErfassungsbogen go to ErfassungStammdaten, while Urlaubsantrag
                ' further down goes to ErfassungFehlzeiten.
                Case Enums.Reports.Betriebsstruktur
                    Return Enums.ReportGroups.ErfassungStammdaten
                Case Enums.Reports.Betriebstag
                    Return Enums.ReportGroups.Betrieb
                Case Enums.Reports.Betriebswoche
                    Return Enums.ReportGroups.Betrieb
                Case Enums.Reports.DienstplanTagAbteilung
                    Return Enums.ReportGroups.Tagespläne
                Case Enums.Reports.FehlzeitenSummen
                    Return Enums.ReportGroups.Fehlzeiten
                Case Enums.Reports.Geburtstagsliste
                    Return Enums.ReportGroups.StammdatenMitarbeiter
                Case Enums.Reports.Jahresfehlzeiten
                    Return Enums.ReportGroups.Fehlzeiten
                Case Enums.Reports.JahresfehlzeitenQuer
                    Return Enums.ReportGroups.Fehlzeiten
                Case Enums.Reports.LoginCodes
                    Return Enums.ReportGroups.StammdatenMitarbeiter
                Case Enums.Reports.MANachrichten
                    Return Enums.ReportGroups.StammdatenMitarbeiter
                Case Enums.Reports.MAWochenplanHoch
                    Return Enums.ReportGroups.Wochenpläne
                Case Enums.Reports.MAWochenplanQuer
                    Return Enums.ReportGroups.Wochenpläne
                ' MAWunschbuch is grouped with the absence reports under Fehlzeiten, not with the
                ' weekly plans listed just before it.
                Case Enums.Reports.MAWunschbuch
                    Return Enums.ReportGroups.Fehlzeiten
                Case Enums.Reports.MitarbeitereinsätzeHoch
                    Return Enums.ReportGroups.ArbeitszeitenMitarbeiter
                Case Enums.Reports.MitarbeitereinsätzeQuer
                    Return Enums.ReportGroups.ArbeitszeitenMitarbeiter
                Case Enums.Reports.MitarbeitereinsätzeSummen
                    Return Enums.ReportGroups.ArbeitszeitenMitarbeiter
                Case Enums.Reports.MitarbeiterErfassungsbogen
                    Return Enums.ReportGroups.ErfassungStammdaten
                Case Enums.Reports.MitarbeiterfehlzeitenListe
                    Return Enums.ReportGroups.Fehlzeiten
                Case Enums.Reports.Mitarbeiterstammblatt
                    Return Enums.ReportGroups.StammdatenMitarbeiter
                Case Enums.Reports.Monatszeiten
                    Return Enums.ReportGroups.ArbeitszeitenMitarbeiter
                Case Enums.Reports.NotwendigeDokumente
                    Return Enums.ReportGroups.StammdatenMitarbeiter
                ' The two Planzeiten reports share PersEinsatzplan, whose category is Dienstplan,
                ' matching the direct lookup for both.
                Case Enums.Reports.PlanzeitenMitarbeiter
                    Return Enums.ReportGroups.PersEinsatzplan
                Case Enums.Reports.PlanzeitenMitarbeiterWoche
                    Return Enums.ReportGroups.PersEinsatzplan
                Case Enums.Reports.Stempelzeiten
                    Return Enums.ReportGroups.ArbeitszeitenMitarbeiter
                Case Enums.Reports.TageseinsätzeHoch
                    Return Enums.ReportGroups.Tageseinsätze
                Case Enums.Reports.TageseinsätzeKostenstellensummen
                    Return Enums.ReportGroups.Tageseinsätze
                Case Enums.Reports.TageseinsätzeQuer
                    Return Enums.ReportGroups.Tageseinsätze
                Case Enums.Reports.TagesplanBeta
                    Return Enums.ReportGroups.Tagespläne
                Case Enums.Reports.Telefonliste
                    Return Enums.ReportGroups.StammdatenMitarbeiter
                Case Enums.Reports.TelefonlisteBild
                    Return Enums.ReportGroups.StammdatenMitarbeiter
                ' TätigkeitenListe shares Organisation with ArbeitsplätzeListe, and both resolve
                ' to Stammdaten through GetReportGroupCategory.
                Case Enums.Reports.TätigkeitenListe
                    Return Enums.ReportGroups.Organisation
                Case Enums.Reports.Urlaubsantrag
                    Return Enums.ReportGroups.ErfassungFehlzeiten
                Case Enums.Reports.ZeitkontoMitarbeiter
                    Return Enums.ReportGroups.Zeitkonto
                Case Enums.Reports.ZeitkontoSummen
                    Return Enums.ReportGroups.Zeitkonto
                Case Enums.Reports.Reservations
                    Return Enums.ReportGroups.RaumReservierungen

                Case Enums.Reports.EventDetails
                    Return Enums.ReportGroups.EventsCommon
                Case Enums.Reports.EventAgenda
                    Return Enums.ReportGroups.EventsCommon
                Case Enums.Reports.EventFunctions
                    Return Enums.ReportGroups.EventsCommon
                Case Enums.Reports.EventTaskList
                    Return Enums.ReportGroups.EventsCommon
                Case Enums.Reports.EventTask
                    Return Enums.ReportGroups.EventsCommon

                Case Enums.Reports.MeetingDetails
                    Return Enums.ReportGroups.MeetingsCommon
                Case Enums.Reports.MeetingProtocolls
                    Return Enums.ReportGroups.MeetingsCommon
                Case Enums.Reports.MeetingThemeCards
                    Return Enums.ReportGroups.MeetingsCommon
                ' EventLocations joins the event group even though it is listed after the meeting
                ' reports. The order of the Cases has no effect here, because each value matches
                ' exactly one Case.
                Case Enums.Reports.EventLocations
                    Return Enums.ReportGroups.EventsCommon
                ' Except for EmploymentsList, the remaining listed reports are put in Allgemein,
                ' the same group that Case Else returns.
                Case Enums.Reports.ArbeitszeitenListe
                    Return Enums.ReportGroups.Allgemein
                Case Enums.Reports.ArbeitszeitenErfassen
                    Return Enums.ReportGroups.Allgemein
                Case Enums.Reports.Notizen
                    Return Enums.ReportGroups.Allgemein
                Case Enums.Reports.EmploymentWebAccessInfo
                    Return Enums.ReportGroups.Allgemein
                Case Enums.Reports.EmploymentsList
                    Return Enums.ReportGroups.StammdatenMitarbeiter
                Case Enums.Reports.SimpleListItemList
                    Return Enums.ReportGroups.Allgemein
                Case Enums.Reports.TreeList
                    Return Enums.ReportGroups.Allgemein
                Case Enums.Reports.Einsatzbestätigung
                    Return Enums.ReportGroups.Allgemein
                ' Unlisted or out-of-range values default to Allgemein, mirroring the fallback in
                ' GetReportCategory.
                Case Else
                    Return Enums.ReportGroups.Allgemein
            End Select

        End Function

        ''' <summary>
        ''' Maps a group to the category that contains it, so callers holding only a group can place
        ''' it in the category tree. Several groups share a category: Tageseinsätze and
        ''' ArbeitszeitenMitarbeiter both give Arbeitszeiten, while Tagespläne, Wochenpläne and
        ''' PersEinsatzplan all give Dienstplan.
        ''' </summary>
        Public Shared Function GetReportGroupCategory(ByVal group As ReportGroups) As ReportCategorys
            Select Case group
                ' This Case could be dropped without changing the result, since Case Else returns
                ' the same category.
                Case Enums.ReportGroups.Allgemein
                    Return Enums.ReportCategorys.Allgemein
                Case Enums.ReportGroups.ArbeitszeitenMitarbeiter
                    Return Enums.ReportCategorys.Arbeitszeiten
                Case Enums.ReportGroups.Fehlzeiten
                    Return Enums.ReportCategorys.Mitarbeiter
                Case Enums.ReportGroups.PersEinsatzplan
                    Return Enums.ReportCategorys.Dienstplan
                Case Enums.ReportGroups.StammdatenMitarbeiter
                    Return Enums.ReportCategorys.Stammdaten
                Case Enums.ReportGroups.Tageseinsätze
                    Return Enums.ReportCategorys.Arbeitszeiten
                Case Enums.ReportGroups.Tagespläne
                    Return Enums.ReportCategorys.Dienstplan
                Case Enums.ReportGroups.Wochenpläne
                    Return Enums.ReportCategorys.Dienstplan
                Case Enums.ReportGroups.Zeitkonto
                    Return Enums.ReportCategorys.Mitarbeiter

                Case Enums.ReportGroups.AbrechungsAblaufBezogen
                    Return Enums.ReportCategorys.Abrechungen
                Case Enums.ReportGroups.Betrieb
                    Return Enums.ReportCategorys.BerichteAuswertung
                Case Enums.ReportGroups.ErfassungFehlzeiten
                    Return Enums.ReportCategorys.Erfassungsformulare
                Case Enums.ReportGroups.ErfassungStammdaten
                    Return Enums.ReportCategorys.Erfassungsformulare
                Case Enums.ReportGroups.EventsCommon
                    Return Enums.ReportCategorys.Events
                Case Enums.ReportGroups.Organisation
                    Return Enums.ReportCategorys.Stammdaten
                Case Enums.ReportGroups.RaumReservierungen
                    Return Enums.ReportCategorys.Reservierungen
                Case Enums.ReportGroups.MeetingsCommon
                    Return Enums.ReportCategorys.Meetings
                ' A group added to ReportGroups without a Case here is reported as Allgemein, so a
                ' new group needs an entry to be placed anywhere else.
                Case Else
                    Return Enums.ReportCategorys.Allgemein
            End Select
        End Function

        ''' <summary>
        ''' Lists the subreports that make up a report; only two reports have any. The result is
        ''' typed as IEnumerable, so callers should only enumerate it and not rely on it being an
        ''' array.
        ''' </summary>
        Public Shared Function GetSubreports(ByVal report As Enums.Reports) As IEnumerable(Of Subreport)
            Select Case report
                Case Enums.Reports.MeetingDetails
                    ' Six meeting subreports, returned in the order listed here, which is the
                    ' order an enumerating caller sees.
                    Return {Subreport.MeetingAgenda, Subreport.MeetingCompleteNotes, Subreport.MeetingDetail, Subreport.MeetingNotes, Subreport.MeetingParticipantList, Subreport.MeetingTasks}

                Case Enums.Reports.EmploymentWebAccessInfo
                    ' Cover, page and tutorial subreports for the web access info report, yielded
                    ' in this order.
                    Return {Subreport.EmploymentWebAccessInfoCover, Subreport.EmploymentWebAccessInfoPage, Subreport.EmploymentWebAccessInfoTutorial}
                Case Else
                    ' Every other report gets an empty array rather than Nothing, so a For Each
                    ' over the result runs zero times without any null check.
                    Return New Subreport() {}

            End Select
        End Function
    End Class
End Namespace
