' Turns enum values from many areas of the program (staff, tasks, meetings, mail, payroll,
' exports, setups) into display labels, mostly German with a few English ones. It does this
' through one GetName overload per enum type, plus four GetShortName overloads for abbreviated
' labels. The argument's declared enum type picks the overload, so a new enum needs an overload
' here and a matching member on IEnumNamesService or IExportsEnumNamesService. Some overloads hand
' the value to EnumNames.GetGermanName. The rest use a Select Case whose Case Else returns the
' value's ToString, so an unlisted or undefined value shows its member name or its number. The
' class keeps no fields, so each result depends only on the argument and on what EnumNames
' returns.
Imports HumanResourcesEnums
Imports DevExpressHelpers

Namespace Services
''' <summary>
''' One class serves both interfaces. The four export overloads (ExporterTypes, AbsenceFields,
''' TimeFields and ExportTypes) implement IExportsEnumNamesService, and every other GetName and
''' GetShortName implements IEnumNamesService. A caller holding either interface therefore gets its
''' labels from the same code.
''' </summary>
Public Class GermanEnumNamesService
	Implements IEnumNamesService
	Implements IExportsEnumNamesService

#Region "Getname"
	''' <summary>
	''' Delegating overloads such as this one pass the value straight to EnumNames.GetGermanName and
	''' add no fallback of their own. The label, and whatever an undefined value yields, come wholly
	''' from that helper, so changing the text for these enums means changing it there rather than
	''' in this class.
	''' </summary>
	Public Function GetName(defaultAbsenceType As SollschichtenmodellFehlvorgabeEnum) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(defaultAbsenceType)
	End Function
	Public Function GetName(defaultWorkingTimeType As SollschichtenmodellSollzeitenbasisEnum) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(defaultWorkingTimeType)
	End Function
	Public Function GetName(timeAccountType As Zeitkontoart) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(timeAccountType)
	End Function
	Public Function GetName(paymentMethod As ZahlwegEnum) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(paymentMethod)
	End Function
	Public Function GetName(confessionValue As Confession) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(confessionValue)
	End Function
	Public Function GetName(taxClassValue As TaxClass) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(taxClassValue)
	End Function
	Public Function GetName(type As PropertyTyp) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(type)
	End Function
	Public Function GetName(familyMemberNotificationLevel As FamilienBenachrichtigungslevel) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(familyMemberNotificationLevel)
	End Function
	Public Function GetName(salutation As AnredeEnum) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(salutation)
	End Function
	Public Function GetName([base] As UrlaubsberechnungsbasisEnum) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName([base])
	End Function
	Public Function GetName(contactType As KontaktTypen) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(contactType)
	End Function
	Public Function GetName(countryCode As Ländercodes) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(countryCode)
	End Function
	Public Function GetName(adaptionMethod As MitarbeiterSollzeitenAusnahmeEnum) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(adaptionMethod)
	End Function
	Public Function GetName(createPlan As SollzeitenAusnahmeEinsatzErzeugenEnum) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(createPlan)
	End Function
	Public Function GetName(visibilityLevel As Sichtbarkeitslevel) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(visibilityLevel)
	End Function
	Public Function GetName(notificationLevelValue As NotificationLevel) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(notificationLevelValue)
	End Function
	''' <summary>
	''' Unlike the delegating neighbours above and below it, this overload maps its values in place.
	''' Both labels equal the member names, so the explicit cases only fix the text as string
	''' literals. If a member is renamed, its case line must follow, but the label it shows stays
	''' the same.
	''' </summary>
	Public Function GetName(privateState As TerminPrivatStati) As String Implements IEnumNamesService.GetName
		Select Case privateState
			Case TerminPrivatStati.Öffentlich
				Return "Öffentlich"
			Case TerminPrivatStati.Privat
				Return "Privat"
			Case Else
				' This branch is reached for any value not listed, including an integer cast to
				' the enum that names no member. Enum.ToString then gives the digits, so a value
				' of 9 with no member behind it shows as "9" rather than raising an error.
				Return privateState.ToString
		End Select
	End Function
	Public Function GetName(participantState As TerminTeilnahmeStatus) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(participantState)
	End Function
	''' <summary>
	''' Only CSV has a fixed label. ToString would also give "CSV" for that member, so the explicit
	''' case only keeps the text stable if the member is renamed. Any other exporter type shows its
	''' member name.
	''' </summary>
	Public Function GetName(exporterType As GLExports.Exporters.ExporterTypes) As String Implements IExportsEnumNamesService.GetName
		Select Case exporterType
			Case GLExports.Exporters.ExporterTypes.CSV
				Return "CSV"
			Case Else
				Return exporterType.ToString
		End Select
	End Function

	''' <summary>
	''' The labels are German: AbsenceDays shows as "Fehltage", ReasonShortName as "Fehlgrund-Kürzel".
	''' </summary>
	Public Function GetName(field As GLExports.Absences.AbsenceFields) As String Implements IExportsEnumNamesService.GetName
		' Five fields are listed. Any other AbsenceFields member falls through to its English
		' member name, so a field added to the enum needs a case here before it gets a German
		' label.
		Select Case field
			Case GLExports.Absences.AbsenceFields.AbsenceDays
				Return "Fehltage"
			Case GLExports.Absences.AbsenceFields.AbsenceHours
				Return "Fehlstunden"
			Case GLExports.Absences.AbsenceFields.Day
				Return "Datum"
			Case GLExports.Absences.AbsenceFields.EmployeeId
				' EmployeeId is labelled Personalnummer here, while the TimeFields overload below
				' labels its own EmployeeId as Mitarbeiter-Id. The same identifier therefore reads
				' differently in the two export field lists.
				Return "Personalnummer"
			Case GLExports.Absences.AbsenceFields.ReasonShortName
				Return "Fehlgrund-Kürzel"
			Case Else
				Return field.ToString
		End Select
	End Function

	''' <summary>
	''' The labels are German: ActivityId and ActivityName show as Tätigkeit-Id and Tätigkeitsname,
	''' StampIn and StampOut as Arbeitsbeginn and Arbeitsende, and DayFromWorkStart and
	''' DayFromWorkEnd as Arbeitsbeginn-Datum and Arbeitsende-Datum. An unmapped field shows its
	''' member name.
	''' </summary>
	Public Function GetName([field] As GLExports.Times.TimeFields) As String Implements IExportsEnumNamesService.GetName
		' Select Case tests the cases from top to bottom and stops at the first match. The order
		' of these cases therefore has no effect as long as each one names a different member.
		Select Case field
			Case GLExports.Times.TimeFields.ActivityId
				Return "Tätigkeit-Id"
			Case GLExports.Times.TimeFields.ActivityName
				Return "Tätigkeitsname"
			Case GLExports.Times.TimeFields.[Break]
				Return "Pause"
			Case GLExports.Times.TimeFields.BusinessId
				Return "Betrieb-Id"
			Case GLExports.Times.TimeFields.BusinessName
				Return "Betriebsname"
			Case GLExports.Times.TimeFields.CostCenterId
				Return "Kostenstelle-Id"
			Case GLExports.Times.TimeFields.CostCenterName
				Return "Kostenstellenname"
			Case GLExports.Times.TimeFields.Day
				Return "Tag"
			Case GLExports.Times.TimeFields.DayFromWorkEnd
				Return "Arbeitsende-Datum"
			Case GLExports.Times.TimeFields.DayFromWorkStart
				Return "Arbeitsbeginn-Datum"
			Case GLExports.Times.TimeFields.DepartmentId
				Return "Abteilung-Id"
			Case GLExports.Times.TimeFields.DepartmentName
				Return "Abteilungsname"
			Case GLExports.Times.TimeFields.EmployeeFirstName
				Return "Mitarbeitervorname"
			Case GLExports.Times.TimeFields.EmployeeId
				Return "Mitarbeiter-Id"
			' The three employee id fields share the Mitarbeiter-Id stem. EmployeeIdDatev and
			' EmployeeIdOthers add "Datev" and "Andere" after it, so the labels stay distinct when
			' all three appear in one export.
			Case GLExports.Times.TimeFields.EmployeeIdDatev
				Return "Mitarbeiter-Id Datev"
			Case GLExports.Times.TimeFields.EmployeeIdOthers
				Return "Mitarbeiter-Id Andere"
			Case GLExports.Times.TimeFields.EmployeeLastName
				Return "Mitarbeiternachname"
			Case GLExports.Times.TimeFields.EmployeeNickname
				Return "Mitarbeiterrufname"
			' Brutto and Netto hours get parenthesised suffixes on the same "Stunden" stem rather
			' than separate words, so the two columns sort and read next to each other.
			Case GLExports.Times.TimeFields.HoursBrutto
				Return "Stunden (Brutto)"
			Case GLExports.Times.TimeFields.HoursNetto
				Return "Stunden (Netto)"
			Case GLExports.Times.TimeFields.StampIn
				Return "Arbeitsbeginn"
			Case GLExports.Times.TimeFields.StampOut
				Return "Arbeitsende"
			Case GLExports.Times.TimeFields.WorkplaceId
				Return "Arbeitsplatz-Id"
			Case GLExports.Times.TimeFields.WorkplaceName
				Return "Arbeitsplatzname"
			Case Else
				Return [field].ToString
		End Select
	End Function

	''' <summary>
	''' Only Times and Absences are listed; any other export type falls back to its member name.
	''' These two labels name the export as a whole, while the AbsenceFields and TimeFields
	''' overloads above label the individual fields.
	''' </summary>
	Public Function GetName(exportType As GLExports.ExportTypes) As String Implements IExportsEnumNamesService.GetName
		Select Case exportType
			Case GLExports.ExportTypes.Times
				Return "Arbeitszeiten"
			Case GLExports.ExportTypes.Absences
				Return "Fehlzeiten"
			Case Else
				Return exportType.ToString
		End Select
	End Function

	Public Function GetName(dateType As TerminArten) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(dateType)
	End Function
	Public Function GetName(participantType As TeilnehmerTypen) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(participantType)
	End Function
	Public Function GetName(state As TaskActionStatus) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(state)
	End Function
	Public Function GetName(location As TerminLocations) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(location)
	End Function
	Public Function GetName(state As TerminalStatuswerte) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(state)
	End Function

	''' <summary>
	''' Each label begins with a number and a dash that are written into the string literal. The
	''' number is not taken from the enum value, so changing a member's underlying value leaves its
	''' label unchanged.
	''' </summary>
	Public Function GetName(netVersion As SerialNetVersionValues) As String Implements IEnumNamesService.GetName
		Select Case netVersion
			Case SerialNetVersionValues.CPU
				Return "5 - CPU Dongle"
			Case SerialNetVersionValues.Festplatte
				Return "6 - Festplatten-Dongle"
			Case SerialNetVersionValues.Lokal
				Return "2 - Lokales Dongle"
			Case SerialNetVersionValues.Netzwerk
				Return "8 - Netzwerk-Dongle"
			Case SerialNetVersionValues.Unbekannt
				Return "-1 - Unbekannt"
			Case Else
				Return netVersion.ToString
		End Select
	End Function
	''' <summary>
	''' The Different… members are labelled with Andere/Anderer and the Incorrect… members with
	''' Falsche/Falscher/Falsches, so the first word separates the two groups. Members without a
	''' case, if any, show their English member name.
	''' </summary>
	Public Function GetName(checkState As CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues) As String Implements IEnumNamesService.GetName
		Select Case checkState
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.OK
				Return "Ok"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.CodeExpired
				Return "Code abgelaufen"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.DifferentBoxKey
				Return "Anderer Boxschlüssel"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.DifferentClientID
				Return "Andere Client-Id"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.DifferentProgID
				Return "Andere Programm-Id"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.DifferentProgVersion
				Return "Andere Programmversion"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.DifferentUserMode
				Return "Anderer Usermodus"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.IncorrectBoxKey
				Return "Falscher Boxschlüssel"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.IncorrectCheck
				Return "Falscher Check"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.IncorrectCheckSum
				Return "Falsche Checksumme"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.IncorrectClientID
				Return "Falsche Client-Id"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.IncorrectCode
				Return "Falscher Code"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.IncorrectCreateDate
				Return "Falsches Erstelldatum"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.IncorrectExpireDate
				Return "Falsches Ablaufdatum"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.IncorrectProgID
				Return "Falsche Programm-Id"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.IncorrectProgVersion
				Return "Falsche Programmversion"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.IncorrectSerialNumber
				Return "Falsche Seriennummer"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.IncorrectUserMode
				Return "Falscher Usermodus"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.NoBox
				Return "Keine Box"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.NoCode
				Return "Kein Code"
			Case CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues.NoWibuKeySystem
				Return "Kein WibuKeysystem"
			Case Else
				Return checkState.ToString
		End Select
	End Function

	''' <summary>
	''' Each of the four labels equals its member name. The cases therefore only pin the text as
	''' literals, and any further project function shows its member name through the fallback.
	''' </summary>
	Public Function GetName([function] As Kundenprojektfunktionen) As String Implements IEnumNamesService.GetName
		Select Case [function]
			Case Kundenprojektfunktionen.Assistent
				Return "Assistent"
			Case Kundenprojektfunktionen.Bearbeiter
				Return "Bearbeiter"
			Case Kundenprojektfunktionen.Beobachter
				Return "Beobachter"
			Case Kundenprojektfunktionen.Verantwortlicher
				Return "Verantwortlicher"
			Case Else
				Return [function].ToString
		End Select
	End Function

	''' <summary>
	''' Builds the label in two steps: the Select Case picks programName, then the flag decides
	''' whether the numeric id is appended. If a listed member had the underlying value 4,
	''' addProgrammId True would give its name followed by " (4)", and False the bare name.
	''' </summary>
	Public Function GetName(programId As ProgrammIds, Optional addProgrammId As Boolean = False) As String Implements IEnumNamesService.GetName
		Dim programName As String
		' Several labels do not follow the member name: TeamWork shows as GL Office, Rechnen as
		' Rechnung, Support as Helpdesk, SupportService as Teamdesk and MatrixImportService as
		' Matrix Importdienst. To find the code for a visible text, search by the label here, not
		' by the member.
		Select Case programId
			Case ProgrammIds.Aushang_Manager
				programName = "Aushang Manager"
			Case ProgrammIds.Bewbw_Assistent
				programName = "Bewerber Assistent"
			Case ProgrammIds.Dienstplan_Manager
				programName = "Dienstplan Manager"
			Case ProgrammIds.Kassenbuch
				programName = "Kassenbuch"
			Case ProgrammIds.Lohnmanager
				programName = "Lohnmanager"
			Case ProgrammIds.Nachrichten_Manager
				programName = "Nachrichten Manager"
			Case ProgrammIds.Protel_Importdienst
				programName = "Protel Importdienst"
			Case ProgrammIds.Zeiten_Manager
				programName = "Zeiten Manager"
			Case ProgrammIds.MatrixImportService
				programName = "Matrix Importdienst"
			Case ProgrammIds.TeamWork
				programName = "GL Office"
			Case ProgrammIds.Rechnen
				programName = "Rechnung"
			Case ProgrammIds.Reservierungs_Manager
				programName = "Reservierungs Manager"
			Case ProgrammIds.Support
				programName = "Helpdesk"
			Case ProgrammIds.SupportService
				programName = "Teamdesk"
			Case ProgrammIds.Unknown
				programName = "Unknown"
			' The fallback returns at once, before the flag is read. An unlisted id therefore
			' never gets the bracketed number, even when addProgrammId is True. programName has no
			' value on this path, which is why this path cannot fall through to the If below.
			Case Else
				Return programId.ToString
		End Select

		If addProgrammId Then
			' CInt gives the enum's underlying integer, so the suffix shows the stored id rather
			' than the member name. The interpolated string puts a single space between the name
			' and the opening bracket.
			Return $"{programName} ({CInt(programId)})"
		Else
			Return programName
		End If
	End Function

	Public Function GetName(state As PlanStatus) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(state)
	End Function
	Public Function GetName([state] As ZeitenStatusEinsatz) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName([state])
	End Function
	''' <summary>
	''' Three article types are listed, each labelled with its own member name. Any other value
	''' shows its member name or number through ToString.
	''' </summary>
	Public Function GetName(type As VorgangsartikelTypen) As String Implements IEnumNamesService.GetName
		Select Case type
			Case VorgangsartikelTypen.Paket
				Return "Paket"
			Case VorgangsartikelTypen.Produkt
				Return "Produkt"
			Case VorgangsartikelTypen.Modul
				Return "Modul"
			Case Else
				Return type.ToString
		End Select
	End Function
	''' <summary>
	''' The labels match the MailDirections overload further down, where Incomings and Outgoings
	''' also read Eingang and Ausgang. The same two words therefore appear for article kinds and
	''' mail directions.
	''' </summary>
	Public Function GetName(kind As VorgangsartikelArten) As String Implements IEnumNamesService.GetName
		Select Case kind
			Case VorgangsartikelArten.Eingang
				Return "Eingang"
			Case VorgangsartikelArten.Ausgang
				Return "Ausgang"
			Case Else
				Return kind.ToString
		End Select
	End Function
	''' <summary>
	''' Five document types get hand-picked abbreviations of two or three letters. Any other type is
	''' cut to the first two characters of its ToString, so the short form is always built from the
	''' member name or the number.
	''' </summary>
	Public Function GetShortName(type As Vorgangstypen) As String Implements IEnumNamesService.GetShortName
		Select Case type
			Case Vorgangstypen.Angebot
				Return "An"
			Case Vorgangstypen.Auftrag
				Return "Auf"
			Case Vorgangstypen.Gutschrift
				Return "Gut"
			Case Vorgangstypen.Lieferschein
				Return "Li"
			Case Vorgangstypen.Rechnung
				Return "Re"
			Case Else
				Dim name As String = type.ToString
				' For an unlisted member named Bestellung this yields "Be". For an undefined value
				' such as 123, ToString gives "123" and the result is "12". A one-character name
				' is returned whole because Math.Min caps the length at the string's own length. A
				' cut name can match a hand-picked one, for example an unlisted member starting
				' with "Re" gives the same "Re" as Rechnung.
				Return name?.Substring(0, Math.Min(2, If(name?.Length, 0)))
		End Select
	End Function
	''' <summary>
	''' This is the short companion of the EventTeilnehmerTyp GetName overload further down, and
	''' both need a case when a participant type is added. Unlike the Vorgangstypen short form, the
	''' fallback here returns the full member name rather than a cut-down one.
	''' </summary>
	Public Function GetShortName(EventMemberTyp As EventTeilnehmerTyp) As String Implements IEnumNamesService.GetShortName
		Select Case EventMemberTyp
			Case EventTeilnehmerTyp.Mitarbeiter
				Return "Ma"
			Case EventTeilnehmerTyp.Fremd
				Return "Frmd"
			Case EventTeilnehmerTyp.Kunde
				Return "Knd"
			Case EventTeilnehmerTyp.Familie
				Return "Fam"
			Case Else
				Return EventMemberTyp.ToString
		End Select
	End Function
	''' <summary>
	''' Keiner returns an empty string, so a task without a marker shows no abbreviation at all,
	''' whereas GetName for the same enum shows "Keiner". The flags use a lower-case colour initial
	''' (bF, gF, rF), and Idee, Info and Internet get Id, If and In so that the three stay distinct.
	''' </summary>
	Public Function GetShortName(marker As TaskMarkierungen) As String Implements IEnumNamesService.GetShortName
		Select Case marker
			Case TaskMarkierungen.Alm
				Return "Alm"
			Case TaskMarkierungen.BlaueFahne
				Return "bF"
			Case TaskMarkierungen.Frage
				Return "Frg"
			Case TaskMarkierungen.GruneFahne
				Return "gF"
			Case TaskMarkierungen.Idee
				Return "Id"
			Case TaskMarkierungen.Info
				Return "If"
			Case TaskMarkierungen.Internet
				Return "In"
			Case TaskMarkierungen.Keiner
				Return String.Empty
			Case TaskMarkierungen.RoteFahne
				Return "rF"
			Case TaskMarkierungen.Termin
				Return "Trm"
			Case Else
				Return marker.ToString
		End Select
	End Function

	''' <summary>
	''' This pairs with the AbrechnungsmodellWerteTypen GetName overload further down, which spells
	''' out the same nine members. A member added to that enum needs a case in both places, or it
	''' shows its full member name in each.
	''' </summary>
	Public Function GetShortName(type As AbrechnungsmodellWerteTypen) As String Implements IEnumNamesService.GetShortName
		Select Case type
			Case AbrechnungsmodellWerteTypen.Anzahl
				Return "Anz"
			Case AbrechnungsmodellWerteTypen.Fahrtwege_Summe
				Return "Weg"
			Case AbrechnungsmodellWerteTypen.Beträge_Summe
				Return "Btrg"
			Case AbrechnungsmodellWerteTypen.Fehltage_Abrechnungszeitraum
				Return "Fehl"
			Case AbrechnungsmodellWerteTypen.Leistungswerte_Summe
				Return "LWert"
			Case AbrechnungsmodellWerteTypen.Provisionen_Summe
				Return "Prov"
			Case AbrechnungsmodellWerteTypen.Stunden_Summe
				Return "Std"
			Case AbrechnungsmodellWerteTypen.Vorschüsse_Summe
				Return "VSch"
			Case AbrechnungsmodellWerteTypen.Zuschüsse_Summe
				Return "ZSch"
			Case Else
				Return type.ToString
		End Select
	End Function
	''' <summary>
	''' The four ranges read Monat, Quartal, Halbjahr and Jahr, in the singular. An undefined range
	''' shows its number through ToString.
	''' </summary>
	Public Function GetName(range As Models.Analysis.ArticleProgress.TimeRanges) As String Implements IEnumNamesService.GetName
		Select Case range
			Case Models.Analysis.ArticleProgress.TimeRanges.Month
				Return "Monat"
			Case Models.Analysis.ArticleProgress.TimeRanges.Quarter
				Return "Quartal"
			Case Models.Analysis.ArticleProgress.TimeRanges.HalfYear
				Return "Halbjahr"
			Case Models.Analysis.ArticleProgress.TimeRanges.Year
				Return "Jahr"
			Case Else
				Return range.ToString
		End Select
	End Function

	''' <summary>
	''' Keine_Angabe is labelled Vielleicht, so this label does not follow the member name. A caller
	''' that compares display text must expect Vielleicht for a vote that has no answer.
	''' </summary>
	Public Function GetName([voting] As TerminAlternativeVoting) As String Implements IEnumNamesService.GetName
		Select Case [voting]
			Case TerminAlternativeVoting.Keine_Angabe
				Return "Vielleicht"
			Case TerminAlternativeVoting.OK
				Return "OK"
			Case TerminAlternativeVoting.NichtOK
				Return "Nicht OK"
			Case Else
				Return [voting].ToString
		End Select
	End Function
	''' <summary>
	''' Öffentlich is also the label of TerminPrivatStati.Öffentlich above, so the same word appears
	''' for a voting method and for a private state.
	''' </summary>
	Public Function GetName(method As Terminabstimmungsmethoden) As String Implements IEnumNamesService.GetName
		Select Case method
			Case Terminabstimmungsmethoden.Öffentlich
				Return "Öffentlich"
			Case Terminabstimmungsmethoden.Anonym
				Return "Anonym"
			Case Else
				Return method.ToString
		End Select
	End Function
	Public Function GetName(way As KontaktwegeEnum) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(way)
	End Function
	Public Function GetName(state As SystemOrdnerStatuswerte) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(state)
	End Function
	Public Function GetName(os As Betriebssysteme) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(os)
	End Function
	Public Function GetName([remoteType] As Fernzugriffstypen) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName([remoteType])
	End Function
	Public Function GetName(type As TerminalServerTypen) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(type)
	End Function
	''' <summary>
	''' The labels are written out by hand rather than derived from the member names. The double
	''' underscore in Agent__Programm and Agent__Dienst becomes a bracketed word only because the
	''' literal says so, not by any string conversion.
	''' </summary>
	Public Function GetName(method As Syncmethoden) As String Implements IEnumNamesService.GetName
		Select Case method
			Case Syncmethoden.Sql
				Return "Sql Server Replikation"
			Case Syncmethoden.Agent__Programm
				Return "Agent (Programm)"
			Case Syncmethoden.Agent__Dienst
				Return "Agent (Dienst)"
			Case Else
				Return method.ToString
		End Select
	End Function
	''' <summary>
	''' TerminalS is labelled Terminal and drops its final letter. The other four labels equal their
	''' member names.
	''' </summary>
	Public Function GetName(type As Systemarten) As String Implements IEnumNamesService.GetName
		Select Case type
			Case Systemarten.Notebook
				Return "Notebook"
			Case Systemarten.PC
				Return "PC"
			Case Systemarten.Server
				Return "Server"
			Case Systemarten.Tablet
				Return "Tablet"
			Case Systemarten.TerminalS
				Return "Terminal"
			Case Else
				Return type.ToString
		End Select
	End Function
	Public Function GetName([type] As Unternehmensformen) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(type)
	End Function
	''' <summary>
	''' Each of the four folder functions is labelled with its member name. Any other value falls
	''' back to ToString.
	''' </summary>
	Public Function GetName([function] As BasisordnerFunktionen) As String Implements IEnumNamesService.GetName
		Select Case [function]
			Case BasisordnerFunktionen.Bewerber
				Return "Bewerber"
			Case BasisordnerFunktionen.Kunden
				Return "Kunden"
			Case BasisordnerFunktionen.Personalakte
				Return "Personalakte"
			Case BasisordnerFunktionen.Vorlagen
				Return "Vorlagen"
			Case Else
				Return [function].ToString
		End Select
	End Function

#Region "Konten"
	''' <summary>
	''' The three money-account overloads in this region all delegate to EnumNames.GetGermanName, so
	''' their labels are maintained in that helper.
	''' </summary>
	Public Function GetName(type As GeldkontoAbschlussTypen) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(type)
	End Function
	Public Function GetName(type As GeldkontoEndbestandTypen) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(type)
	End Function
	Public Function GetName(type As GeldkontoKassensturzTypen) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(type)
	End Function
#End Region


	Public Function GetName(employmentStatus As Beschäftigungsstatus) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(employmentStatus)
	End Function
	Public Function GetName(employeeCategory As MitarbeiterKategorie) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(employeeCategory)
	End Function
	Public Function GetName(vipLevel As KundenVIPLevel) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(vipLevel)
	End Function
	Public Function GetName(customerstatusinternals As KundenStatusInternals) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(customerstatusinternals)
	End Function
	Public Function GetName(customerTyp As Kundentypen) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(customerTyp)
	End Function
	''' <summary>
	''' Three of the members are written in lower case (angefragt, genehmigt, storniert). The labels
	''' capitalise them, which a plain ToString would not do, so these cases also serve to
	''' capitalise the text.
	''' </summary>
	Public Function GetName(state As FehlzeitenStatus) As String Implements IEnumNamesService.GetName
		Select Case state
			Case FehlzeitenStatus.Abgelehnt
				Return "Abgelehnt"
			Case FehlzeitenStatus.angefragt
				Return "Angefragt"
			Case FehlzeitenStatus.genehmigt
				Return "Genehmigt"
			Case FehlzeitenStatus.storniert
				Return "Storniert"
			Case Else
				Return state.ToString
		End Select
	End Function
	''' <summary>
	''' Mitarbeiter is labelled Beschäftigung, not Mitarbeiter, and the other three get descriptive
	''' phrases. Compare GetShortName for this enum above, whose abbreviations (Ma, Frmd, Knd, Fam)
	''' follow the member names instead.
	''' </summary>
	Public Function GetName(EventMemberTyp As EventTeilnehmerTyp) As String Implements IEnumNamesService.GetName
		Select Case EventMemberTyp
			Case EventTeilnehmerTyp.Mitarbeiter
				Return "Beschäftigung"
			Case EventTeilnehmerTyp.Fremd
				Return "Fremd Teilnehmer"
			Case EventTeilnehmerTyp.Kunde
				Return "Kunden Ansprechpartner"
			Case EventTeilnehmerTyp.Familie
				Return "Familienmitglied"
			Case Else
				Return EventMemberTyp.ToString
		End Select
	End Function
	''' <summary>
	''' Only Männlich and Weiblich are listed. Any further Geschlecht member, or an undefined
	''' number, shows its member name or digits.
	''' </summary>
	Public Function GetName(gender As Geschlecht) As String Implements IEnumNamesService.GetName
		Select Case gender
			Case Geschlecht.Männlich
				Return "Männlich"
			Case Geschlecht.Weiblich
				Return "Weiblich"
			Case Else
				Return gender.ToString
		End Select
	End Function
	''' <summary>
	''' Each label replaces the underscore in its member name with a space. Meetings_zuAbsagen is
	''' the one whose label also inserts a slash, becoming Meetings zu/absagen.
	''' </summary>
	Public Function GetName(privilege As Mitarbeiterrechte) As String Implements IEnumNamesService.GetName
		Select Case privilege
			Case Mitarbeiterrechte.Arbeitszeiten_einsehen
				Return "Arbeitszeiten einsehen"
			Case Mitarbeiterrechte.Arbeitszeiten_stempeln
				Return "Arbeitszeiten stempeln"
			Case Mitarbeiterrechte.Aufgaben_einsehen
				Return "Aufgaben einsehen"
			Case Mitarbeiterrechte.Aufgaben_bearbeiten
				Return "Aufgaben bearbeiten"
			Case Mitarbeiterrechte.Fehlzeiten_einsehen
				Return "Fehlzeiten einsehen"
			Case Mitarbeiterrechte.Fehlzeiten_beantragen
				Return "Fehlzeiten beantragen"
			Case Mitarbeiterrechte.Meetings_einsehen
				Return "Meetings einsehen"
			Case Mitarbeiterrechte.Meetings_zuAbsagen
				Return "Meetings zu/absagen"
			Case Mitarbeiterrechte.Mitarbeiterdaten_einsehen
				Return "Mitarbeiterdaten einsehen"
			Case Mitarbeiterrechte.Mitarbeiterdaten_bearbeiten
				Return "Mitarbeiterdaten bearbeiten"
			Case Mitarbeiterrechte.Nachrichten_einsehen
				Return "Nachrichten einsehen"
			Case Mitarbeiterrechte.Pläne_einsehen
				Return "Pläne einsehen"
			Case Mitarbeiterrechte.Tagesplan_einsehen
				Return "Tagesplan einsehen"
			Case Mitarbeiterrechte.Wünsche_eintragen
				Return "Wünsche eintragen"
			Case Mitarbeiterrechte.Wünsche_einsehen
				Return "Wünsche einsehen"
			Case Mitarbeiterrechte.Zeitkonto_einsehen
				Return "Zeitkonto einsehen"
			Case Else
				Return privilege.ToString
		End Select
	End Function
	''' <summary>
	''' Task is the only member whose label differs from its name (Aufgabe). The other five listed
	''' kinds show their member names unchanged.
	''' </summary>
	Public Function GetName(taskArt As TaskArten) As String Implements IEnumNamesService.GetName
		Select Case taskArt
			Case TaskArten.Job
				Return "Job"
			Case TaskArten.Memo
				Return "Memo"
			Case TaskArten.Supportfall
				Return "Supportfall"
			Case TaskArten.Task
				Return "Aufgabe"
			Case TaskArten.ToDo
				Return "ToDo"
			Case TaskArten.Wikieintrag
				Return "Wikieintrag"
			Case Else
				Return taskArt.ToString
		End Select
	End Function
	''' <summary>
	''' Alm expands to Alarm and GruneFahne gains its umlaut as Grüne Fahne. Keiner is labelled
	''' here, while the short form above returns an empty string for it.
	''' </summary>
	Public Function GetName(marker As TaskMarkierungen) As String Implements IEnumNamesService.GetName
		Select Case marker
			Case TaskMarkierungen.Alm
				Return "Alarm"
			Case TaskMarkierungen.BlaueFahne
				Return "Blaue Fahne"
			Case TaskMarkierungen.Frage
				Return "Frage"
			Case TaskMarkierungen.GruneFahne
				Return "Grüne Fahne"
			Case TaskMarkierungen.Idee
				Return "Idee"
			Case TaskMarkierungen.Info
				Return "Info"
			Case TaskMarkierungen.Internet
				Return "Internet"
			Case TaskMarkierungen.RoteFahne
				Return "Rote Fahne"
			Case TaskMarkierungen.Keiner
				Return "Keiner"
			Case TaskMarkierungen.Termin
				Return "Termin"
			Case Else
				Return marker.ToString
		End Select
	End Function
	''' <summary>
	''' The two _keinePrüfung members reuse the label of their base worker type and add "(keine
	''' Prüfung)". Each pair therefore reads as the same external type with and without the check.
	''' </summary>
	Public Function GetName(type As MitarbeiterTyp) As String Implements IEnumNamesService.GetName
		Select Case type
			Case MitarbeiterTyp.Intern
				Return "Intern"
			Case MitarbeiterTyp.Freelancer
				Return "Extern Freelancer"
			Case MitarbeiterTyp.Leiharbeiter
				Return "Extern Leiharbeiter"
			Case MitarbeiterTyp.Freelancer_keinePrüfung
				Return "Extern Freelancer (keine Prüfung)"
			Case MitarbeiterTyp.Leiharbeiter_keinePrüfung
				Return "Extern Leiharbeiter (keine Prüfung)"
			Case Else
				Return type.ToString
		End Select
	End Function
	Public Function GetName(signaturTyp As SignaturTypen) As String Implements IEnumNamesService.GetName
		Select Case signaturTyp
			Case SignaturTypen.Angebote
				Return "Angebote"
			Case SignaturTypen.Kunden
				Return "Kunden"
			Case SignaturTypen.Meeting
				Return "Meeting"
			Case SignaturTypen.Mitarbeiter
				Return "Mitarbeiter"
			Case SignaturTypen.Rechnungen
				Return "Rechnungen"
			Case SignaturTypen.Support
				Return "Support"
			Case Else
				Return signaturTyp.ToString
		End Select
	End Function
	''' <summary>
	''' Eigenschaft is labelled Abteilungen, so this label does not follow the member name.
	''' Text-based filtering must compare against Abteilungen rather than Eigenschaft.
	''' </summary>
	Public Function GetName(pinTarget As PinToTyp) As String Implements IEnumNamesService.GetName
		Select Case pinTarget
			Case PinToTyp.Eigenschaft
				Return "Abteilungen"
			Case PinToTyp.Betrieb
				Return "Betrieb"
			Case PinToTyp.EventTeilnehmer
				Return "Eventteilnehmer"
			Case PinToTyp.Mitarbeiter
				Return "Mitarbeiter"
			Case PinToTyp.Projekt
				Return "Projekt"
			Case PinToTyp.Team
				Return "Team"
			Case Else
				Return pinTarget.ToString
		End Select
	End Function
	''' <summary>
	''' The same six priority labels (Akut, Hoch, Keine, Mittel, Niedrig, Sehr Hoch) are repeated in
	''' separate overloads for KundenprojektPrioritäten, SprintPrioritäten, TreeListItemPrioritäten
	''' and UserStoryPriority. They share no helper, so a change of wording has to be made in each.
	''' </summary>
	Public Function GetName(taskPrio As TaskPrioritäten) As String Implements IEnumNamesService.GetName
		Select Case taskPrio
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
				Return "Sehr Hoch"
			Case Else
				Return taskPrio.ToString
		End Select
	End Function
	''' <summary>
	''' Each of the six link kinds is labelled with its member name. Any other link kind falls
	''' through to ToString.
	''' </summary>
	Public Function GetName(linkTyp As PinLinkTyp) As String Implements IEnumNamesService.GetName
		Select Case linkTyp
			Case PinLinkTyp.Aufgabe
				Return "Aufgabe"
			Case PinLinkTyp.Event
				Return "Event"
			Case PinLinkTyp.Meeting
				Return "Meeting"
			Case PinLinkTyp.Mitarbeiter
				Return "Mitarbeiter"
			Case PinLinkTyp.Kunde
				Return "Kunde"
			Case PinLinkTyp.Kundenprojekt
				Return "Kundenprojekt"
			Case Else
				Return linkTyp.ToString
		End Select
	End Function
	''' <summary>
	''' ScrumBucketLinkTypen has one listed member; only AufgabenStatus gets a space inserted, and
	''' everything else shows its member name.
	''' </summary>
	Public Function GetName(LinkTyp As ScrumBucketLinkTypen) As String Implements IEnumNamesService.GetName
		Select Case LinkTyp
			Case ScrumBucketLinkTypen.AufgabenStatus
				Return "Aufgaben Status"
			Case Else
				Return LinkTyp.ToString
		End Select
	End Function
	Public Function GetName(type As Stickertypen) As String Implements IEnumNamesService.GetName
		Select Case type
			Case Stickertypen.Gut
				Return "Gut"
			Case Stickertypen.Schlecht
				Return "Schlecht"
			Case Else
				Return type.ToString
		End Select
	End Function
	Public Function GetName(e As KundenprojektPrioritäten) As String Implements IEnumNamesService.GetName
		Select Case e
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
				Return "Sehr Hoch"
			Case Else
				Return e.ToString
		End Select
	End Function
	''' <summary>
	''' InArbeit is split into "In Arbeit". Abgeschlossen and Exportiert are labelled with their
	''' member names.
	''' </summary>
	Public Function GetName([state] As AbrechnungslaufStatuswerte) As String Implements IEnumNamesService.GetName
		Select Case [state]
			Case AbrechnungslaufStatuswerte.Abgeschlossen
				Return "Abgeschlossen"
			Case AbrechnungslaufStatuswerte.Exportiert
				Return "Exportiert"
			Case AbrechnungslaufStatuswerte.InArbeit
				Return "In Arbeit"
			Case Else
				Return [state].ToString
		End Select
	End Function
	''' <summary>
	''' NurIch is split and capitalised as "Nur Ich". Jeder is labelled with its member name.
	''' </summary>
	Public Function GetName(editFrom As NotizBearbeitbarDurch) As String Implements IEnumNamesService.GetName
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
	''' MehrarbeitsVergleiche has a single listed member, so any other comparison source shows its
	''' member name.
	''' </summary>
	Public Function GetName(source As MehrarbeitsVergleiche) As String Implements IEnumNamesService.GetName
		Select Case source
			Case MehrarbeitsVergleiche.Monatsstunden
				Return "Monatsstunden"
			Case Else
				Return source.ToString
		End Select
	End Function
	''' <summary>
	''' Each Summe member reads as a quantity followed by "(Summe)", and Fahrtwege_Summe is labelled
	''' "Arbeitswege (Summe)", so that label does not follow its member name. The abbreviated forms
	''' for the same enum are in GetShortName above.
	''' </summary>
	Public Function GetName(type As AbrechnungsmodellWerteTypen) As String Implements IEnumNamesService.GetName
		Select Case type
			Case AbrechnungsmodellWerteTypen.Anzahl
				Return "Anzahl"
			Case AbrechnungsmodellWerteTypen.Fahrtwege_Summe
				Return "Arbeitswege (Summe)"
			Case AbrechnungsmodellWerteTypen.Beträge_Summe
				Return "Beträge (Summe)"
			Case AbrechnungsmodellWerteTypen.Fehltage_Abrechnungszeitraum
				Return "Fehltage (Abrechnungszeitraum)"
			Case AbrechnungsmodellWerteTypen.Leistungswerte_Summe
				Return "Leistungswerte (Summe)"
			Case AbrechnungsmodellWerteTypen.Provisionen_Summe
				Return "Provisionen (Summe)"
			Case AbrechnungsmodellWerteTypen.Stunden_Summe
				Return "Stunden (Summe)"
			Case AbrechnungsmodellWerteTypen.Vorschüsse_Summe
				Return "Vorschüsse (Summe)"
			Case AbrechnungsmodellWerteTypen.Zuschüsse_Summe
				Return "Zuschüsse (Summe)"
			Case Else
				Return type.ToString
		End Select
	End Function
	''' <summary>
	''' The underscores in the member names become spaces or hyphens as written in each literal, for
	''' example SFN_Zeitdifferenz becomes SFN-Zeitdifferenz.
	''' </summary>
	Public Function GetName(selection As ZuschlagsgruppenAuswahl) As String Implements IEnumNamesService.GetName
		Select Case selection
			Case ZuschlagsgruppenAuswahl.Höchster_Wert
				Return "Höchster Wert"
			Case ZuschlagsgruppenAuswahl.SFN_Zeitdifferenz
				Return "SFN-Zeitdifferenz"
			Case ZuschlagsgruppenAuswahl.Wert_Differenz
				Return "Wert-Differenz"
			Case Else
				Return selection.ToString
		End Select
	End Function
	''' <summary>
	''' The labels show the direction of the sign change with an arrow, for example NegativPositiv
	''' becomes "Negativ -&gt; Positiv". Keine means no change and is labelled as such.
	''' </summary>
	Public Function GetName(negate As WerteUmkehren) As String Implements IEnumNamesService.GetName
		Select Case negate
			Case WerteUmkehren.Keine
				Return "Keine"
			Case WerteUmkehren.NegativPositiv
				Return "Negativ -> Positiv"
			Case WerteUmkehren.PositivNegativ
				Return "Positiv -> Negativ"
			Case Else
				Return negate.ToString
		End Select
	End Function
	''' <summary>
	''' Apart from Aus, every listed option is labelled with a comparison symbol. Kleiner becomes
	''' "&lt;" and KleinerAlsOderGleich becomes "&lt;=". The symbols are display text only; nothing
	''' here evaluates a comparison.
	''' </summary>
	Public Function GetName([option] As ZeitVergleichsOptionen) As String Implements IEnumNamesService.GetName
		Select Case [option]
			Case ZeitVergleichsOptionen.Aus
				Return "Aus"
			Case ZeitVergleichsOptionen.GroßerAls
				Return ">"
			Case ZeitVergleichsOptionen.GroßerAlsOderGleich
				Return ">="
			Case ZeitVergleichsOptionen.Gleich
				Return "="
			Case ZeitVergleichsOptionen.Kleiner
				Return "<"
			Case ZeitVergleichsOptionen.KleinerAlsOderGleich
				Return "<="
			Case Else
				Return [option].ToString
		End Select
	End Function
	''' <summary>
	''' Keep and Overwrite become Behalten and Überschreiben. Any other option shows its English
	''' member name.
	''' </summary>
	Public Function GetName([option] As Worktimes.SalesToPerformances.ExistingPerformanceOptions) As String Implements IEnumNamesService.GetName
		Select Case [option]
			Case Worktimes.SalesToPerformances.ExistingPerformanceOptions.Keep
				Return "Behalten"
			Case Worktimes.SalesToPerformances.ExistingPerformanceOptions.Overwrite
				Return "Überschreiben"
			Case Else
				Return [option].ToString
		End Select
	End Function
	''' <summary>
	''' The two Single… options are labelled Selektierter/Selektierte, and AllEmployments is
	''' labelled Alle Mitarbeiter.
	''' </summary>
	Public Function GetName([option] As Worktimes.SalesToPerformances.PerformanceAdaptionOptions) As String Implements IEnumNamesService.GetName
		Select Case [option]
			Case Worktimes.SalesToPerformances.PerformanceAdaptionOptions.AllEmployments
				Return "Alle Mitarbeiter"
			Case Worktimes.SalesToPerformances.PerformanceAdaptionOptions.SingleEmployment
				Return "Selektierter Mitarbeiter"
			Case Worktimes.SalesToPerformances.PerformanceAdaptionOptions.SingleWorktime
				Return "Selektierte Arbeitszeit"
			Case Else
				Return [option].ToString
		End Select
	End Function
	''' <summary>
	''' ausgewählt is written in lower case as a member and capitalised as Ausgewählt in the label.
	''' </summary>
	Public Function GetName(state As TerminAlternativenStatus) As String Implements IEnumNamesService.GetName
		Select Case state
			Case TerminAlternativenStatus.Abgelehnt
				Return "Abgelehnt"
			Case TerminAlternativenStatus.Offen
				Return "Offen"
			Case TerminAlternativenStatus.ausgewählt
				Return "Ausgewählt"
			Case Else
				Return state.ToString
		End Select
	End Function
	Public Function GetName(state As NotizStatus) As String Implements IEnumNamesService.GetName
		Select Case state
			Case NotizStatus.Aktuell
				Return "Aktuell"
			Case NotizStatus.Archiviert
				Return "Archiviert"
			Case Else
				Return state.ToString
		End Select
	End Function
	''' <summary>
	''' FertigMitRestaufgaben is split into "Fertig mit Restaufgaben". The other four states are
	''' labelled with their member names.
	''' </summary>
	Public Function GetName(state As SprintStatuswerte) As String Implements IEnumNamesService.GetName
		Select Case state
			Case SprintStatuswerte.Aktiv
				Return "Aktiv"
			Case SprintStatuswerte.Fertig
				Return "Fertig"
			Case SprintStatuswerte.FertigMitRestaufgaben
				Return "Fertig mit Restaufgaben"
			Case SprintStatuswerte.Vorbereitung
				Return "Vorbereitung"
			Case SprintStatuswerte.Wartend
				Return "Wartend"
			Case Else
				Return state.ToString
		End Select
	End Function
	Public Function GetName(prio As SprintPrioritäten) As String Implements IEnumNamesService.GetName
		Select Case prio
			Case SprintPrioritäten.Akut
				Return "Akut"
			Case SprintPrioritäten.Hoch
				Return "Hoch"
			Case SprintPrioritäten.Keine
				Return "Keine"
			Case SprintPrioritäten.Mittel
				Return "Mittel"
			Case SprintPrioritäten.Niedrig
				Return "Niedrig"
			Case SprintPrioritäten.SehrHoch
				Return "Sehr Hoch"
			Case Else
				Return prio.ToString
		End Select
	End Function
	Public Function GetName(type As SprintTeilnehmerTypen) As String Implements IEnumNamesService.GetName
		Select Case type
			Case SprintTeilnehmerTypen.Arbeiter
				Return "Arbeiter"
			Case SprintTeilnehmerTypen.Beobachter
				Return "Beobachter"
			Case SprintTeilnehmerTypen.Leiter
				Return "Leiter"
			Case Else
				Return type.ToString
		End Select
	End Function
	''' <summary>
	''' NichtErreichbar is split into "Nicht erreichbar", with a lower-case second word.
	''' </summary>
	Public Function GetName(typ As AutoPräsenzTyp) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case AutoPräsenzTyp.Erreichbar
				Return "Erreichbar"
			Case AutoPräsenzTyp.NichtErreichbar
				Return "Nicht erreichbar"
			Case Else
				Return typ.ToString
		End Select
	End Function

	''' <summary>
	''' Only Keiner is listed, so every other settlement type shows its member name. The same holds
	''' for DienstfahrtTeilnehmerStatus below.
	''' </summary>
	Public Function GetName(typ As DienstfahrtenAbrechnungstypen) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case DienstfahrtenAbrechnungstypen.Keiner
				Return "Keiner"
			Case Else
				Return typ.ToString
		End Select
	End Function
	''' <summary>
	''' NichtAnzeigen is split into "Nicht anzeigen", with a lower-case second word.
	''' </summary>
	Public Function GetName(typ As DienstfahrtInKalenderAnzeigen) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case DienstfahrtInKalenderAnzeigen.Anzeigen
				Return "Anzeigen"
			Case DienstfahrtInKalenderAnzeigen.NichtAnzeigen
				Return "Nicht anzeigen"
			Case Else
				Return typ.ToString
		End Select
	End Function
	Public Function GetName(state As DienstfahrtTeilnehmerStatus) As String Implements IEnumNamesService.GetName
		Select Case state
			Case DienstfahrtTeilnehmerStatus.Keiner
				Return "Keiner"
			Case Else
				Return state.ToString
		End Select
	End Function
	''' <summary>
	''' Location_ loses its trailing underscore and MitarbeiterTagesAdresse is shortened to
	''' Mitarbeiter, so those two labels do not follow their member names.
	''' </summary>
	Public Function GetName(typ As AdressLinkTypen) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case AdressLinkTypen.Keiner
				Return "Keiner"
			Case AdressLinkTypen.Kunde
				Return "Kunde"
			Case AdressLinkTypen.KundenAdresse
				Return "Kunden Addresse"
			Case AdressLinkTypen.Location_
				Return "Location"
			Case AdressLinkTypen.MitarbeiterTagesAdresse
				Return "Mitarbeiter"
			Case AdressLinkTypen.Termin
				Return "Termin"
			Case Else
				Return typ.ToString
		End Select
	End Function
	Public Function GetName(selection As Kostenstellenquellen) As String Implements IEnumNamesService.GetName
		Select Case selection
			Case Kostenstellenquellen.Keine
				Return "Keine"
			Case Kostenstellenquellen.Mitarbeiterstamm
				Return "Mitarbeiterstamm"
			Case Kostenstellenquellen.Einsatz
				Return "Einsatz"
			Case Else
				Return selection.ToString
		End Select
	End Function
	''' <summary>
	''' Each cost-unit source is labelled with its member name. Keine is the entry for no source.
	''' </summary>
	Public Function GetName(selection As Kostenträgerquellen) As String Implements IEnumNamesService.GetName
		Select Case selection
			Case Kostenträgerquellen.Keine
				Return "Keine"
			Case Kostenträgerquellen.Stammfirma
				Return "Stammfirma"
			Case Kostenträgerquellen.Stammbetrieb
				Return "Stammbetrieb"
			Case Kostenträgerquellen.Einsatzfirma
				Return "Einsatzfirma"
			Case Kostenträgerquellen.Einsatzbetrieb
				Return "Einsatzbetrieb"
			Case Else
				Return selection.ToString
		End Select
	End Function
	''' <summary>
	''' Goal and Chapter stay English, while the other groupings get German labels; Bucket becomes
	''' the plural Buckets.
	''' </summary>
	Public Function GetName(grouping As Models.TaskManagement.TaskGroupings) As String Implements IEnumNamesService.GetName
		Select Case grouping
			Case Models.TaskManagement.TaskGroupings.Bucket
				Return "Buckets"
			Case Models.TaskManagement.TaskGroupings.CustomerProject
				Return "Projekt"
			Case Models.TaskManagement.TaskGroupings.Editor
				Return "Bearbeiter"
			Case Models.TaskManagement.TaskGroupings.Sprint
				Return "Sprint"
			Case Models.TaskManagement.TaskGroupings.State
				Return "Status"
			Case Models.TaskManagement.TaskGroupings.Type
				Return "Typ"
			Case Models.TaskManagement.TaskGroupings.Goal
				Return "Goal"
			Case Models.TaskManagement.TaskGroupings.Chapter
				Return "Chapter"
			Case Else
				Return grouping.ToString
		End Select
	End Function
	''' <summary>
	''' All shows as "Alle". MyDay keeps its member name unchanged.
	''' </summary>
	Public Function GetName(selection As Models.TaskManagement.TaskSelectionListContents) As String Implements IEnumNamesService.GetName
		Select Case selection
			Case Models.TaskManagement.TaskSelectionListContents.Projects
				Return "Projekte"
			Case Models.TaskManagement.TaskSelectionListContents.Sprints
				Return "Sprints"
			Case Models.TaskManagement.TaskSelectionListContents.Teams
				Return "Teams"
			Case Models.TaskManagement.TaskSelectionListContents.All
				Return "Alle"
			' Employment reads Mitarbeiter, the same label SearchResultTypes.Employment gets
			' further down.
			Case Models.TaskManagement.TaskSelectionListContents.Employment
				Return "Mitarbeiter"
			Case Models.TaskManagement.TaskSelectionListContents.MyDay
				Return "MyDay"
			Case Else
				Return selection.ToString
		End Select
	End Function
	''' <summary>
	''' MyDay is labelled "In MyDay" here, while TaskSelectionListContents labels its MyDay member
	''' plain MyDay.
	''' </summary>
	Public Function GetName(typ As NotizAnzeigenIn) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case NotizAnzeigenIn.Normal
				Return "Normal"
			Case NotizAnzeigenIn.MyDay
				Return "In MyDay"
			Case Else
				Return typ.ToString
		End Select
	End Function
	Public Function GetName(typ As ProtokollLinkTypen) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case ProtokollLinkTypen.Agendapunkt
				Return "Agendapunkt"
			Case ProtokollLinkTypen.Meeting
				Return "Meeting"
			Case Else
				Return typ.ToString
		End Select
	End Function
	''' <summary>
	''' Each of the four editor functions is labelled with its member name. Any other value falls
	''' back to ToString.
	''' </summary>
	Public Function GetName([function] As Events.Bearbeiterfunktionen) As String Implements IEnumNamesService.GetName
		Select Case [function]
			Case Events.Bearbeiterfunktionen.Assistent
				Return "Assistent"
			Case Events.Bearbeiterfunktionen.Controller
				Return "Controller"
			Case Events.Bearbeiterfunktionen.Manager
				Return "Manager"
			Case Events.Bearbeiterfunktionen.Planer
				Return "Planer"
			Case Else
				Return [function].ToString
		End Select
	End Function
	Public Function GetName(typ As ProtokollInternExtern) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case ProtokollInternExtern.Extern
				Return "Extern"
			Case ProtokollInternExtern.Intern
				Return "Intern"
			Case Else
				Return typ.ToString
		End Select
	End Function
	''' <summary>
	''' Both labels spell out the camel-case member names as separate words, with the verb in lower
	''' case.
	''' </summary>
	Public Function GetName(typ As ProtokollAusgabe) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case ProtokollAusgabe.AnAnsprechpartnerAusgeben
				Return "An Ansprechpartner ausgeben"
			Case ProtokollAusgabe.NichtAnAnsprechpartnerAusgeben
				Return "Nicht an Ansprechpartner ausgeben"
			Case Else
				Return typ.ToString
		End Select
	End Function
	''' <summary>
	''' ThreeQuarterHour is labelled "3/4 Stunde"; Tag and Stunde are labelled with their member
	''' names.
	''' </summary>
	Public Function GetName(interval As HumanResourcesEnums.Rooms.PriceIntervals) As String Implements IEnumNamesService.GetName
		Select Case interval
			Case HumanResourcesEnums.Rooms.PriceIntervals.Tag
				Return "Tag"
			Case HumanResourcesEnums.Rooms.PriceIntervals.Stunde
				Return "Stunde"
			Case HumanResourcesEnums.Rooms.PriceIntervals.ThreeQuarterHour
				Return "3/4 Stunde"
			Case Else
				Return interval.ToString
		End Select
	End Function

	''' <summary>
	''' Each underscore becomes a space in the label, for example Fragen_und_Antworten becomes
	''' "Fragen und Antworten". EventTeilnehmer and KassenbuchBuchung are also split into two words.
	''' </summary>
	Public Function GetName(typ As StatuswerteTypen) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case StatuswerteTypen.Aufgaben
				Return "Aufgaben"
			Case StatuswerteTypen.Ansprechpartner_Kontakt
				Return "Ansprechpartner Kontakt"
			Case StatuswerteTypen.Besondere_Tage
				Return "Besondere Tage"
			Case StatuswerteTypen.Fragen_und_Antworten
				Return "Fragen und Antworten"
			Case StatuswerteTypen.EventTeilnehmer
				Return "Event Teilnehmer"
			Case StatuswerteTypen.KassenbuchBuchung
				Return "Kassenbuch Buchung"
			Case Else
				Return typ.ToString
		End Select
	End Function
	''' <summary>
	''' Angebote is labelled Feeds, so that label does not follow the member name. The Treelisten
	''' members become Tree-Listen and Tree-Listen Items.
	''' </summary>
	Public Function GetName(typ As TypTypen) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case TypTypen.Aufgaben
				Return "Aufgaben"
			Case TypTypen.Kundenkontaktaufnahmen
				Return "Kunden Kontaktaufnahmen"
			Case TypTypen.TaskAction
				Return "Task Action"
			Case TypTypen.TaskTag
				Return "Task Tag"
			Case TypTypen.Treelisten
				Return "Tree-Listen"
			Case TypTypen.Treelisteneinträge
				Return "Tree-Listen Items"
			Case TypTypen.EventFunktion
				Return "Event Funktion"
			Case TypTypen.MapMarker
				Return "Map Marker"
			Case TypTypen.Angebote
				Return "Feeds"
			Case Else
				Return typ.ToString
		End Select
	End Function
	''' <summary>
	''' Several labels match those of TypTypen above (Aufgaben, Task Action, Task Tag and both
	''' Tree-Listen entries). The two enums still need their own cases, because each overload covers
	''' only its own type.
	''' </summary>
	Public Function GetName(typ As KategorieTypen) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case KategorieTypen.Aufgaben
				Return "Aufgaben"
			Case KategorieTypen.TaskAction
				Return "Task Action"
			Case KategorieTypen.TaskTag
				Return "Task Tag"
			Case KategorieTypen.Treelisten
				Return "Tree-Listen"
			Case KategorieTypen.Treelisteneinträge
				Return "Tree-Listen Items"
			Case KategorieTypen.TasksVersionInfoCategories
				Return "Aufgaben Version's Info"
			Case KategorieTypen.EventFunktionen
				Return "Event Funktionen"
			Case Else
				Return typ.ToString
		End Select
	End Function
	Public Function GetName(typ As GruppeTypen) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case GruppeTypen.Aufgaben
				Return "Aufgaben"
			Case Else
				Return typ.ToString
		End Select
	End Function
	''' <summary>
	''' Most labels are the English member names. Zurück is labelled in lower case as "zurück", so
	''' that label is not a plain copy of the member name.
	''' </summary>
	Public Function GetName(state As TreeListItemState) As String Implements IEnumNamesService.GetName
		Select Case state
			Case TreeListItemState.Cancel
				Return "Cancel"
			Case TreeListItemState.Frage
				Return "Frage"
			Case TreeListItemState.Ok
				Return "Ok"
			Case TreeListItemState.Wait
				Return "Wait"
			Case TreeListItemState.Work
				Return "Work"
			Case TreeListItemState.Zurück
				Return "zurück"
			Case Else
				Return state.ToString
		End Select
	End Function
	Public Function GetName(priority As TreeListItemPrioritäten) As String Implements IEnumNamesService.GetName
		Select Case priority
			Case TreeListItemPrioritäten.Akut
				Return "Akut"
			Case TreeListItemPrioritäten.Hoch
				Return "Hoch"
			Case TreeListItemPrioritäten.Keine
				Return "Keine"
			Case TreeListItemPrioritäten.Mittel
				Return "Mittel"
			Case TreeListItemPrioritäten.Niedrig
				Return "Niedrig"
			Case TreeListItemPrioritäten.SehrHoch
				Return "Sehr Hoch"
			Case Else
				Return priority.ToString
		End Select
	End Function
	''' <summary>
	''' InArbeit is split into "In Arbeit", matching AbrechnungslaufStatuswerte above.
	''' </summary>
	Public Function GetName(state As TreeListStatus) As String Implements IEnumNamesService.GetName
		Select Case state
			Case TreeListStatus.Erledigt
				Return "Erledigt"
			Case TreeListStatus.InArbeit
				Return "In Arbeit"
			Case Else
				Return state.ToString
		End Select
	End Function
	''' <summary>
	''' Each member name is a unit letter and a count, and the label spells both out with the German
	''' singular or plural: H2 becomes "2 Stunden" and D1 becomes "1 Tag". A member that is not
	''' listed, such as H8, would show as "H8".
	''' </summary>
	Public Function GetName(typ As Remindings.RemindAgain) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case Remindings.RemindAgain.D1
				Return "1 Tag"
			Case Remindings.RemindAgain.D2
				Return "2 Tage"
			Case Remindings.RemindAgain.H1
				Return "1 Stunde"
			Case Remindings.RemindAgain.H2
				Return "2 Stunden"
			Case Remindings.RemindAgain.H4
				Return "4 Stunden"
			Case Remindings.RemindAgain.M10
				Return "10 Minuten"
			Case Remindings.RemindAgain.M15
				Return "15 Minuten"
			Case Remindings.RemindAgain.M5
				Return "5 Minuten"
			Case Remindings.RemindAgain.W1
				Return "1 Woche"
			Case Else
				Return typ.ToString
		End Select
	End Function
	''' <summary>
	''' The three spans use the plural (Tage, Stunden, Minuten), the same words as
	''' AgendaViewModel.DurationSpans further down.
	''' </summary>
	Public Function GetName(preparationSpan As EventManagement.EditEventViewModel.PreparationTimeSpans) As String Implements IEnumNamesService.GetName
		Select Case preparationSpan
			Case EventManagement.EditEventViewModel.PreparationTimeSpans.Days
				Return "Tage"
			Case EventManagement.EditEventViewModel.PreparationTimeSpans.Hours
				Return "Stunden"
			Case EventManagement.EditEventViewModel.PreparationTimeSpans.Minutes
				Return "Minuten"
			Case Else
				Return preparationSpan.ToString
		End Select
	End Function
	''' <summary>
	''' Business shows as "Betrieb", Department as "Abteilung", CustomerProject as "Projekt Teilnehmer".
	''' </summary>
	Public Function GetName(typ As Models.Employees.EmploymentSourceTyp) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case Models.Employees.EmploymentSourceTyp.Business
				Return "Betrieb"
			Case Models.Employees.EmploymentSourceTyp.CustomerProject
				Return "Projekt Teilnehmer"
			Case Models.Employees.EmploymentSourceTyp.Department
				Return "Abteilung"
			' Meeting, like CustomerProject, gets a Teilnehmer suffix in its label; Business,
			' Department and Team do not.
			Case Models.Employees.EmploymentSourceTyp.Meeting
				Return "Meeting Teilnehmer"
			Case Models.Employees.EmploymentSourceTyp.Team
				Return "Team"
			Case Else
				Return typ.ToString
		End Select
	End Function
	''' <summary>
	''' The two flags read Blaue Flagge and Rote Flagge, not Fahne as in the TaskMarkierungen
	''' labels.
	''' </summary>
	Public Function GetName(mark As TreeListMarkierungen) As String Implements IEnumNamesService.GetName
		Select Case mark
			Case TreeListMarkierungen.BlaueFlagge
				Return "Blaue Flagge"
			Case TreeListMarkierungen.Keine
				Return "Keine"
			Case TreeListMarkierungen.RoteFlagge
				Return "Rote Flagge"
			Case Else
				Return mark.ToString
		End Select
	End Function
	''' <summary>
	''' EinsatzStartdatum gains a hyphen as "Einsatz-Startdatum"; the other two filter types are
	''' labelled with their member names.
	''' </summary>
	Public Function GetName(typ As DateFilterTyp) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case DateFilterTyp.Buchungsdatum
				Return "Buchungsdatum"
			Case DateFilterTyp.Stempeldatum
				Return "Stempeldatum"
			Case DateFilterTyp.EinsatzStartdatum
				Return "Einsatz-Startdatum"
			Case Else
				Return typ.ToString
		End Select
	End Function
	''' <summary>
	''' Raumreservierungen is labelled Reservierungen here, while ReportGroups.Reservierung below is
	''' labelled Raumreservierungen. The category and the group thus swap the two words.
	''' </summary>
	Public Function GetName(category As ReportCategorys) As String Implements IEnumNamesService.GetName
		Select Case category
			Case ReportCategorys.Abrechnungen
				Return "Abrechnungen"
			Case ReportCategorys.Arbeitszeiten
				Return "Arbeitszeiten"
			Case ReportCategorys.Berichte___Auswertungen
				Return "Berichte & Auswertungen"
			Case ReportCategorys.Dienstplan
				Return "Dienstplan"
			Case ReportCategorys.Erfassungsformulare
				Return "Erfassungsformulare"
			Case ReportCategorys.Mitarbeiter
				Return "Mitarbeiter"
			Case ReportCategorys.Stammdaten
				Return "Stammdaten"
			Case ReportCategorys.Raumreservierungen
				Return "Reservierungen"
			Case ReportCategorys.Events
				Return "Events"
			Case ReportCategorys.Allgemein
				Return "Allgemein"
			Case ReportCategorys.Meetings
				Return "Meetings"
			Case Else
				Return category.ToString
		End Select
	End Function
	''' <summary>
	''' The labels are not unique: Fehlzeiten and Fehlzeiten_Datev both read Fehlzeiten, and Events
	''' and Meetings both read Allgemein. Code that must identify the group has to keep the enum
	''' value, because the text cannot be mapped back to one member.
	''' </summary>
	Public Function GetName(group As ReportGroups) As String Implements IEnumNamesService.GetName
		Select Case group
			Case ReportGroups.Abrechnung
				Return "Abrechnungslauf bezogen"
			Case ReportGroups.Arbeitszeiten_Mitarbeiter
				Return "Arbeitszeiten Mitarbeiter"
			Case ReportGroups.Betrieb
				Return "Betrieb"
			Case ReportGroups.Fehlzeiten_Datev
				Return "Fehlzeiten"
			Case ReportGroups.Stammdaten_Datev
				Return "Stammdaten"
			Case ReportGroups.Fehlzeiten
				Return "Fehlzeiten"
			Case ReportGroups.Stammdaten
				' Stammdaten is labelled Organisation, while Stammdaten_Datev is labelled
				' Stammdaten. Searching by the visible label therefore leads to the _Datev member.
				Return "Organisation"
			Case ReportGroups.Pers__Einsatzplan
				Return "Pers. Einsatzplan"
			Case ReportGroups.Stammdaten__Mitarbeiter
				Return "Stammdaten (Mitarbeiter)"
			Case ReportGroups.Tageseinsätze
				Return "Tageseinsätze"
			Case ReportGroups.Tagespläne
				Return "Tagespläne"
			Case ReportGroups.Wochenpläne
				Return "Wochenpläne"
			Case ReportGroups.Zeitkonto
				Return "Zeitkonto"
			Case ReportGroups.Reservierung
				Return "Raumreservierungen"
			Case ReportGroups.Events
				Return "Allgemein"
			Case ReportGroups.Meetings
				Return "Allgemein"
			Case Else
				Return group.ToString
		End Select
	End Function
	''' <summary>
	''' Some labels are shared: Muster and MKalender both read Jahresfehlzeiten, and Tagesplan_MA
	''' and Tagesplan both read Tagesplan. Several labels differ from the member names, for example
	''' Mitarbeitertagessummen reads Einsatzjournal and Meeting_Tagesübersicht reads Tageseinsätze.
	''' </summary>
	Public Function GetName(report As HumanResourcesEnums.Reports) As String Implements IEnumNamesService.GetName
		Select Case report
			Case HumanResourcesEnums.Reports.Abrechnung
				Return "Abrechnung"
			Case HumanResourcesEnums.Reports.Arbeitsplätze
				Return "Arbeitsplätze (Liste)"
			Case HumanResourcesEnums.Reports.Arbt_WochenP
				Return "Arbpl. Wochenplan"
			Case HumanResourcesEnums.Reports.Arbt_WochenP_Hoch
				Return "Arbpl. Wochenplan (Hoch)"
			Case HumanResourcesEnums.Reports.Arbt_WochenP_Quer
				Return "Arbpl. Wochenplan (Quer)"
			Case HumanResourcesEnums.Reports.Befreiungsantrag
				Return "Befreiungsantrag"
			Case HumanResourcesEnums.Reports.Betriebsstruktur
				Return "Betriebsstruktur"
			Case HumanResourcesEnums.Reports.Betriebstag
				Return "Betriebstag"
			Case HumanResourcesEnums.Reports.Betriebswoche
				Return "Betriebswoche"
			Case HumanResourcesEnums.Reports.Tagesplan_MA
				Return "Tagesplan"
			Case HumanResourcesEnums.Reports.Erinnerungen
				Return "Erinnerungen"
			Case HumanResourcesEnums.Reports.Abwesenheitstage
				Return "Abwesenheitstage (Summen)"
			Case HumanResourcesEnums.Reports.Geburtstagsliste
				Return "Geburtstagsliste"
			Case HumanResourcesEnums.Reports.Muster
				Return "Jahresfehlzeiten"
			Case HumanResourcesEnums.Reports.MKalender
				Return "Jahresfehlzeiten"
			Case HumanResourcesEnums.Reports.Logincodes
				Return "Login Codes"
			Case HumanResourcesEnums.Reports.MitarbeiterAufgaben
				Return "Mitarbeiter Aufgaben"
			Case HumanResourcesEnums.Reports.Mitarbeiter_Nachrichten
				Return "Mitarbeiter Nachrichten"
			Case HumanResourcesEnums.Reports.MA_WochenP_Hoch
				Return "Mitarbeiter Wochenplan (Hoch)"
			Case HumanResourcesEnums.Reports.MA_WochenP_Quer
				Return "Mitarbeiter Wochenplan (Quer)"
			Case HumanResourcesEnums.Reports.Mitarbeiterwunschbuch
				Return "Mitarbeiter Wunschbuch"
			Case HumanResourcesEnums.Reports.Mitarbeitereinsätze_Hoch
				Return "Mitarbeitereinsätze (Hoch)"
			Case HumanResourcesEnums.Reports.Mitarbeitereinsätze_Quer
				Return "Mitarbeitereinsätze (Quer)"
			Case HumanResourcesEnums.Reports.Mitarbeitereinsätze
				Return "Mitarbeitereinsätze (Summen)"
			Case HumanResourcesEnums.Reports.Erfassung
				Return "Mitarbeiter Erfassungsbogen"
			Case HumanResourcesEnums.Reports.Fehlzeiten_MA
				Return "Mitarbeiterfehlzeiten (Liste)"
			Case HumanResourcesEnums.Reports.Stammblatt
				Return "Mitarbeiterstammblatt"
			Case HumanResourcesEnums.Reports.Mitarbeitertagessummen
				Return "Einsatzjournal"
			Case HumanResourcesEnums.Reports.Notwendige_Dokumente
				Return "Notwendige Dokumente"
			Case HumanResourcesEnums.Reports.MA_PersAufgaben
				Return "Pers. Mitarbeiter Nachrichten"
			Case HumanResourcesEnums.Reports.Plantabelle
				Return "Plan-Tabelle"
			Case HumanResourcesEnums.Reports.Planzeiten_MA
				Return "Planzeiten Mitarbeiter"
			Case HumanResourcesEnums.Reports.Planzeiten_MA_Woche
				Return "Planzeiten Mitarbeiter (Woche)"
			Case HumanResourcesEnums.Reports.Stempelzeiten
				Return "Stempelzeiten"
			Case HumanResourcesEnums.Reports.Tageseinsätze_Hoch
				Return "Tageseinsätze (Hoch)"
			Case HumanResourcesEnums.Reports.Tageseinsätze_Summen
				Return "Tageseinsätze (Kostenstellensummen)"
			Case HumanResourcesEnums.Reports.Tageseinsätze_Quer
				Return "Tageseinsätze (Quer)"
			Case HumanResourcesEnums.Reports.Tagesplan
				Return "Tagesplan"
			Case HumanResourcesEnums.Reports.Telefonliste
				Return "Telefonliste"
			Case HumanResourcesEnums.Reports.Telefonliste_Bilder
				Return "Telefonliste (mit Bild)"
			Case HumanResourcesEnums.Reports.Taetigkeiten
				Return "Tätigkeiten (Liste)"
			Case HumanResourcesEnums.Reports.Urlaubsantrag
				Return "Urlaubsantrag"
			Case HumanResourcesEnums.Reports.Zeitkonto_MA
				Return "Zeitkonto (Mitarbeiter)"
			Case HumanResourcesEnums.Reports.Zeitkonto
				Return "Zeitkonto (Summen)"
			Case HumanResourcesEnums.Reports.Reservierung
				Return "Reservierungen"
			Case HumanResourcesEnums.Reports.Event_Details
				Return "Event Details"
			Case HumanResourcesEnums.Reports.Event_Agenda
				Return "Agenda"
			' Event_Functions keeps the English word Functions, while the other event reports get
			' German labels.
			Case HumanResourcesEnums.Reports.Event_Functions
				Return "Functions"
			Case HumanResourcesEnums.Reports.Event_Tasklist
				Return "Aufgabenliste"
			Case HumanResourcesEnums.Reports.Event_SingleTask
				Return "Aufgaben (Einzel)"
			Case HumanResourcesEnums.Reports.Meeting_Tagesübersicht
				Return "Tageseinsätze"
			Case HumanResourcesEnums.Reports.Meeting_Details
				Return "Details"
			Case HumanResourcesEnums.Reports.Meeting_Protokoll
				Return "Protokoll"
			Case HumanResourcesEnums.Reports.Meeting_Themenkarten
				Return "Themenkarten"
			Case HumanResourcesEnums.Reports.Locations
				Return "Locations"
			Case HumanResourcesEnums.Reports.Worktimes_List
				Return "Arbeitszeiten (Liste)"
			Case HumanResourcesEnums.Reports.Worktimes_Performance_List
				Return "Arbeitszeiten (Erfassen)"
			Case HumanResourcesEnums.Reports.CommonNotes
				Return "Notizen"

			Case HumanResourcesEnums.Reports.Employee_WebLoginInfos
				Return "Mitarbeiter Web-Login Info"
			Case HumanResourcesEnums.Reports.Employees_Summary
				Return "Mitarbeiter Liste"

			Case HumanResourcesEnums.Reports.SimpleListAufgaben
				Return "Simple List Aufgaben"
			Case HumanResourcesEnums.Reports.SimpleTasksDetails
				Return "Aufgaben Details"
			Case HumanResourcesEnums.Reports.SimpleLists
				Return "Listen"
			Case HumanResourcesEnums.Reports.Einsatzbestätigung
				Return "Einsatzbestätigung"
			Case Else
				Return report.ToString
		End Select
	End Function
	''' <summary>
	''' Einfach and Komplett are also the labels for MyDayViewModel.ViewModes further down, where
	''' they are derived from Simple and Full.
	''' </summary>
	Public Function GetName(template As EmployeeWeekplanPlanReportTemplate) As String Implements IEnumNamesService.GetName
		Select Case template
			Case EmployeeWeekplanPlanReportTemplate.Einfach
				Return "Einfach"
			Case EmployeeWeekplanPlanReportTemplate.Komplett
				Return "Komplett"
			Case Else
				Return template.ToString
		End Select
	End Function
	Public Function GetName(state As ZeitenMitarbeiterAktion) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(state)
	End Function
	''' <summary>
	''' Vonzeit is split with a hyphen as "Von-Zeit"; Öffnungstag is labelled with its member name.
	''' </summary>
	Public Function GetName(typ As DateAssignmentTyp) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case DateAssignmentTyp.Öffnungstag
				Return "Öffnungstag"
			Case DateAssignmentTyp.Vonzeit
				Return "Von-Zeit"
			Case Else
				Return typ.ToString
		End Select
	End Function
	''' <summary>
	''' InBearbeitung is split into "In Bearbeitung"; the other states are labelled with their
	''' member names.
	''' </summary>
	Public Function GetName(state As SimpleListItemStatus) As String Implements IEnumNamesService.GetName
		Select Case state
			Case SimpleListItemStatus.Erledigt
				Return "Erledigt"
			Case SimpleListItemStatus.Frage
				Return "Frage"
			Case SimpleListItemStatus.InBearbeitung
				Return "In Bearbeitung"
			Case SimpleListItemStatus.Vorbereitung
				Return "Vorbereitung"
			Case SimpleListItemStatus.Wartend
				Return "Wartend"
			Case Else
				Return state.ToString
		End Select
	End Function
	''' <summary>
	''' Table is translated to Tabelle; Diagramm and Text keep their member names.
	''' </summary>
	Public Function GetName(typ As Documents.CreatableDocumentTypes) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case Documents.CreatableDocumentTypes.Diagramm
				Return "Diagramm"
			Case Documents.CreatableDocumentTypes.Table
				Return "Tabelle"
			Case Documents.CreatableDocumentTypes.Text
				Return "Text"
			Case Else
				Return typ.ToString
		End Select
	End Function
	Public Function GetName(state As PlanFreierEinsatzStatus) As String Implements IEnumNamesService.GetName
		Return EnumNames.GetGermanName(state)
	End Function
	Public Function GetName(mode As EventManagement.Search.SearchEventMode) As String Implements IEnumNamesService.GetName
		Select Case mode
			Case EventManagement.Search.SearchEventMode.Current
				Return "Aktuelle"
			Case EventManagement.Search.SearchEventMode.SelectedTimeRange
				Return "Zeitraum auswählen"
			Case Else
				Return mode.ToString
		End Select
	End Function
	''' <summary>
	''' Last and Next become Letzten and Nächsten in the dative/plural form, while the
	''' SearchEventTimeValue overload below gives the unit in the plural.
	''' </summary>
	Public Function GetName(range As EventManagement.Search.SearchEventTimeRange) As String Implements IEnumNamesService.GetName
		Select Case range
			Case EventManagement.Search.SearchEventTimeRange.Last
				Return "Letzten"
			Case EventManagement.Search.SearchEventTimeRange.Next
				Return "Nächsten"
			Case Else
				Return range.ToString
		End Select
	End Function
	''' <summary>
	''' Month is labelled in the plural as Monate, like Tage and Wochen, although the member name is
	''' singular.
	''' </summary>
	Public Function GetName(value As EventManagement.Search.SearchEventTimeValue) As String Implements IEnumNamesService.GetName
		Select Case value
			Case EventManagement.Search.SearchEventTimeValue.Days
				Return "Tage"
			Case EventManagement.Search.SearchEventTimeValue.Month
				Return "Monate"
			Case EventManagement.Search.SearchEventTimeValue.Weeks
				Return "Wochen"
			Case Else
				Return value.ToString
		End Select
	End Function
	''' <summary>
	''' Each visibility level is labelled with its member name.
	''' </summary>
	Public Function GetName(visibility As Events.EventVisibilities) As String Implements IEnumNamesService.GetName
		Select Case visibility
			Case Events.EventVisibilities.Alle
				Return "Alle"
			Case Events.EventVisibilities.Manager
				Return "Manager"
			Case Events.EventVisibilities.Sachbearbeiter
				Return "Sachbearbeiter"
			Case Else
				Return visibility.ToString
		End Select
	End Function
	Public Function GetName(type As MitarbeiterrechteTypen) As String Implements IEnumNamesService.GetName
		Select Case type
			Case MitarbeiterrechteTypen.Teamdesk
				Return "Teamdesk"
			Case MitarbeiterrechteTypen.myConga
				Return "myConga"
			Case Else
				Return type.ToString
		End Select
	End Function
	''' <summary>
	''' The labels name the two kinds of account a booking list can be grouped by.
	''' </summary>
	Public Function GetName(grouping As Cashbook.BookingsViewModelBase.Groupings) As String Implements IEnumNamesService.GetName
		Select Case grouping
			Case Cashbook.BookingsViewModelBase.Groupings.CongaAccount
				Return "Conga-Konto"
			Case Cashbook.BookingsViewModelBase.Groupings.BookingAccount
				Return "Buchungskonto"
			Case Else
				Return grouping.ToString
		End Select
	End Function
	Public Function GetName(type As WunschartEnum) As String Implements IEnumNamesService.GetName
		Select Case type
			Case WunschartEnum.Wunsch
				Return "Wunsch"
			Case WunschartEnum.Frei
				Return "Frei"
			Case WunschartEnum.Vielleicht
				Return "Vielleicht"
			Case Else
				Return type.ToString
		End Select
	End Function

	''' <summary>
	''' None is labelled Arbeitstag, so a day with no reason reads as a working day. The other
	''' reasons use the same German words as the FehlgrundTyp overload further down.
	''' </summary>
	Public Function GetName(type As Solrotro.Me.Models.VacationDaysSummary.ReasonType) As String Implements IEnumNamesService.GetName
		Select Case type
			Case Solrotro.Me.Models.VacationDaysSummary.ReasonType.Diseased
				Return "Krank"
			Case Solrotro.Me.Models.VacationDaysSummary.ReasonType.FurtherEducation
				Return "Fortbildung"
			Case Solrotro.Me.Models.VacationDaysSummary.ReasonType.HolidayCompensation
				Return "Feiertagsausgleich"
			Case Solrotro.Me.Models.VacationDaysSummary.ReasonType.Miscellaneous
				Return "Sonstige"
			Case Solrotro.Me.Models.VacationDaysSummary.ReasonType.None
				Return "Arbeitstag"
			Case Solrotro.Me.Models.VacationDaysSummary.ReasonType.School
				Return "Schule"
			Case Solrotro.Me.Models.VacationDaysSummary.ReasonType.Vacation
				Return "Urlaub"
			Case Else
				Return type.ToString
		End Select
	End Function
	''' <summary>
	''' OhneTasks is labelled Keine Elemente and Titelblatt is labelled Cover, so those two labels
	''' do not follow their member names.
	''' </summary>
	Public Function GetName(subreportType As Subreport) As String Implements IEnumNamesService.GetName
		Select Case subreportType
			Case Subreport.Agenda
				Return "Agenda"
			Case Subreport.Detail
				Return "Detail"
			Case Subreport.Notizen
				Return "Notizen"
			Case Subreport.NotizenKomplett
				Return "Notizen (Komplett)"
			Case Subreport.OhneTasks
				Return "Keine Elemente"
			Case Subreport.TeilnehmerListe
				Return "Teilnehmer Liste"
			Case Subreport.Tasks
				Return "Aufgaben"
			Case Subreport.Titelblatt
				Return "Cover"
			Case Subreport.Logindaten
				Return "Anmeldedaten"
			Case Subreport.AnmeldeTutorial
				Return "Anmelde-Tutorial"
			Case Else
				Return subreportType.ToString
		End Select
	End Function
	''' <summary>
	''' Zeiten is labelled in English as Time, while Team keeps its member name.
	''' </summary>
	Public Function GetName(type As LoginCodeGültigkeitsbereiche) As String Implements IEnumNamesService.GetName
		Select Case type
			Case LoginCodeGültigkeitsbereiche.Zeiten
				Return "Time"
			Case LoginCodeGültigkeitsbereiche.Team
				Return "Team"
			Case Else
				Return type.ToString
		End Select
	End Function
	''' <summary>
	''' Each label describes the source of the login name, with the Default… options marked
	''' "(Standard)" and the OldFields options marked "(alte Felder)". None is labelled Keine,
	''' unlike Keins in the password overload below.
	''' </summary>
	Public Function GetName(opt As Employments.LoginNameGenerationOptions) As String Implements IEnumNamesService.GetName
		Select Case opt
			Case Employments.LoginNameGenerationOptions.DefaultEmail
				Return "Email (Standard)"
			Case Employments.LoginNameGenerationOptions.DefaultMobileNumber
				Return "Mobil (Standard)"
			Case Employments.LoginNameGenerationOptions.Email1OldFields
				Return "Email 1 (alte Felder)"
			Case Employments.LoginNameGenerationOptions.Email2OldFields
				Return "Email 2 (alte Felder)"
			Case Employments.LoginNameGenerationOptions.Firstname
				Return "Vorname"
			Case Employments.LoginNameGenerationOptions.FirstAndLastName
				Return "Vorname Nachname"
			Case Employments.LoginNameGenerationOptions.FirstLetterOfFirstNamePlusLastName
				Return "1. Buchstabe des Vornames + Nachname"
			Case Employments.LoginNameGenerationOptions.Initials
				Return "Initialen"
			Case Employments.LoginNameGenerationOptions.LastName
				Return "Nachname"
			Case Employments.LoginNameGenerationOptions.Nickname
				Return "Rufname"
			Case Employments.LoginNameGenerationOptions.None
				Return "Keine"
			Case Employments.LoginNameGenerationOptions.StaffId
				Return "Personalnummer"
			Case Else
				Return opt.ToString
		End Select
	End Function
	Public Function GetName(system As MailInboxSystems) As String Implements IEnumNamesService.GetName
		Select Case system
			Case MailInboxSystems.IMAP
				Return "IMAP"
			Case MailInboxSystems.POP
				Return "POP"
			Case Else
				Return system.ToString
		End Select
	End Function
	Public Function GetName(system As MailOutboxSystems) As String Implements IEnumNamesService.GetName
		Select Case system
			Case MailOutboxSystems.SMTP
				Return "SMTP"
			Case Else
				Return system.ToString
		End Select
	End Function
	''' <summary>
	''' Incomings and Outgoings become Eingang and Ausgang, the same labels used for
	''' VorgangsartikelArten above.
	''' </summary>
	Public Function GetName(direction As MailDirections) As String Implements IEnumNamesService.GetName
		Select Case direction
			Case MailDirections.Incomings
				Return "Eingang"
			Case MailDirections.Outgoings
				Return "Ausgang"
			Case Else
				Return direction.ToString
		End Select
	End Function
	Public Function GetName([mark] As MailMarker) As String Implements IEnumNamesService.GetName
		Select Case [mark]
			Case MailMarker.None
				Return "Keine"
			Case MailMarker.Important
				Return "Wichtig"
			Case Else
				Return [mark].ToString
		End Select
	End Function
	''' <summary>
	''' None is labelled Keins (neuter) here, while LoginNameGenerationOptions labels its None as
	''' Keine. The birthday fields explain their format in brackets.
	''' </summary>
	Public Function GetName(field As Employments.PasswordGenerationFields) As String Implements IEnumNamesService.GetName
		Select Case field
			Case Employments.PasswordGenerationFields.BirthdayNoYearNoPoints
				Return "Geburtsdatum (Ohne Jahr, ohne Punkte)"
			Case Employments.PasswordGenerationFields.BirthdayShortNoPoints
				Return "Geburtsdatum (Kurz, ohne Punkte)"
			Case Employments.PasswordGenerationFields.Firstname
				Return "Vorname"
			Case Employments.PasswordGenerationFields.Initials
				Return "Initialen"
			Case Employments.PasswordGenerationFields.LastName
				Return "Nachname"
			Case Employments.PasswordGenerationFields.Nickname
				Return "Rufname"
			Case Employments.PasswordGenerationFields.None
				Return "Keins"
			Case Employments.PasswordGenerationFields.StaffId
				Return "Personalnummer"
			Case Else
				Return field.ToString
		End Select
	End Function
	Public Function GetName(type As MeetingManagement.MeetingListGroupTypes) As String Implements IEnumNamesService.GetName
		Select Case type
			Case MeetingManagement.MeetingListGroupTypes.Category
				Return "Kategorie"
			Case MeetingManagement.MeetingListGroupTypes.Date
				Return "Datum"
			Case MeetingManagement.MeetingListGroupTypes.Group
				Return "Gruppe"
			Case Else
				Return type.ToString
		End Select
	End Function
	''' <summary>
	''' Every search result type is labelled in the plural, for example Task becomes Aufgaben and
	''' Note becomes Notizen.
	''' </summary>
	Public Function GetName(type As Solrotro.Commands.Search.SearchResultTypes) As String Implements IEnumNamesService.GetName
		Select Case type
			Case Solrotro.Commands.Search.SearchResultTypes.Document
				Return "Dokumente"
			Case Solrotro.Commands.Search.SearchResultTypes.Employment
				Return "Mitarbeiter"
			Case Solrotro.Commands.Search.SearchResultTypes.Feed
				Return "Feeds"
			Case Solrotro.Commands.Search.SearchResultTypes.ListItem
				Return "Listen"
			Case Solrotro.Commands.Search.SearchResultTypes.Meeting
				Return "Meetings"
			Case Solrotro.Commands.Search.SearchResultTypes.Note
				Return "Notizen"
			Case Solrotro.Commands.Search.SearchResultTypes.Task
				Return "Aufgaben"
			Case Else
				Return type.ToString
		End Select
	End Function
	Public Function GetName(type As Solrotro.MyDay.MyDayViewModel.GroupingTyp) As String Implements IEnumNamesService.GetName
		Select Case type
			Case Solrotro.MyDay.MyDayViewModel.GroupingTyp.Context
				Return "Kontext"
			Case Solrotro.MyDay.MyDayViewModel.GroupingTyp.Date
				Return "Datum"
			Case Solrotro.MyDay.MyDayViewModel.GroupingTyp.Folder
				Return "Ordner"
			Case Solrotro.MyDay.MyDayViewModel.GroupingTyp.Project
				Return "Projekt"
			Case Solrotro.MyDay.MyDayViewModel.GroupingTyp.Type
				Return "Typ"
			Case Else
				Return type.ToString
		End Select
	End Function
	''' <summary>
	''' Each label reads the count from the member name, with the singular "Point" only for P1. The
	''' cases are not in numeric order, which Select Case does not require because each one names a
	''' different member.
	''' </summary>
	Public Function GetName(points As Models.TaskManagement.TaskPoints) As String Implements IEnumNamesService.GetName
		Select Case points
			Case Models.TaskManagement.TaskPoints.P1
				Return "1 Point"
			Case Models.TaskManagement.TaskPoints.P2
				Return "2 Points"
			Case Models.TaskManagement.TaskPoints.P13
				Return "13 Points"
			Case Models.TaskManagement.TaskPoints.P5
				Return "5 Points"
			Case Models.TaskManagement.TaskPoints.P8
				Return "8 Points"
			Case Models.TaskManagement.TaskPoints.P3
				Return "3 Points"
			Case Else
				Return points.ToString
		End Select
	End Function
	''' <summary>
	''' Points is labelled Taskpoints and Count is labelled Anzahl.
	''' </summary>
	Public Function GetName(mode As Models.TaskManagement.TaskSummaryMode) As String Implements IEnumNamesService.GetName
		Select Case mode
			Case Models.TaskManagement.TaskSummaryMode.Points
				Return "Taskpoints"
			Case Models.TaskManagement.TaskSummaryMode.Count
				Return "Anzahl"
			Case Else
				Return mode.ToString
		End Select
	End Function
	Public Function GetName(typ As Models.TaskManagement.TaskSummaryTyp) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case Models.TaskManagement.TaskSummaryTyp.Editor
				Return "Bearbeiter"
			Case Models.TaskManagement.TaskSummaryTyp.Folder
				Return "Ordner"
			Case Models.TaskManagement.TaskSummaryTyp.Project
				Return "Projekt"
			Case Else
				Return typ.ToString
		End Select
	End Function
	Public Function GetName(viewmode As Solrotro.MyDay.MyDayViewModel.ViewModes) As String Implements IEnumNamesService.GetName
		Select Case viewmode
			Case Solrotro.MyDay.MyDayViewModel.ViewModes.Simple
				Return "Einfach"
			Case Solrotro.MyDay.MyDayViewModel.ViewModes.Full
				Return "Komplett"
			Case Else
				Return viewmode.ToString
		End Select
	End Function
	''' <summary>
	''' Public is labelled Öffentlich and Dying is labelled Auslaufen here, while
	''' Protocol.ComponentStates below keeps Public in English.
	''' </summary>
	Public Function GetName(state As CongaSupportModels.Setups.States) As String Implements IEnumNamesService.GetName
		Select Case state
			Case CongaSupportModels.Setups.States.Prototype
				Return "Prototyp"
			Case CongaSupportModels.Setups.States.FirstTest
				Return "Erster Test"
			Case CongaSupportModels.Setups.States.Beta
				Return "Beta"
			Case CongaSupportModels.Setups.States.Preview
				Return "Preview"
			Case CongaSupportModels.Setups.States.Public
				Return "Öffentlich"
			Case CongaSupportModels.Setups.States.Dying
				Return "Auslaufen"
			Case CongaSupportModels.Setups.States.Archive
				Return "Archiv"
			Case Else
				Return state.ToString
		End Select
	End Function
	Public Function GetName(userType As CongaSupportModels.Setups.UserTypes) As String Implements IEnumNamesService.GetName
		Select Case userType
			Case CongaSupportModels.Setups.UserTypes.Customer
				Return "Kunde"
			Case CongaSupportModels.Setups.UserTypes.Intern
				Return "Intern"
			Case CongaSupportModels.Setups.UserTypes.Partner
				Return "Partner"
			Case Else
				Return userType.ToString
		End Select
	End Function
	Public Function GetName(type As CongaSupportModels.Setups.Types) As String Implements IEnumNamesService.GetName
		Select Case type
			Case CongaSupportModels.Setups.Types.Product
				Return "Produkt"
			Case CongaSupportModels.Setups.Types.BaseComponent
				Return "Basiskomponente"
			Case CongaSupportModels.Setups.Types.Update
				Return "Update"
			Case Else
				Return type.ToString
		End Select
	End Function
	''' <summary>
	''' Undefined is labelled Nicht definiert; Ini and Registry keep their member names.
	''' </summary>
	Public Function GetName(method As CongaSupportModels.Setups.CheckMethods) As String Implements IEnumNamesService.GetName
		Select Case method
			Case CongaSupportModels.Setups.CheckMethods.Undefined
				Return "Nicht definiert"
			Case CongaSupportModels.Setups.CheckMethods.File
				Return "Datei"
			Case CongaSupportModels.Setups.CheckMethods.Ini
				Return "Ini"
			Case CongaSupportModels.Setups.CheckMethods.Registry
				Return "Registry"
			Case Else
				Return method.ToString
		End Select
	End Function
	''' <summary>
	''' This overload does not map the kind itself. It asks BoardVoting.GetVoting for a nullable
	''' voting value, labels an empty result as "Noch nicht abgestimmt", and otherwise recurses into
	''' whichever GetName overload matches the type of that value.
	''' </summary>
	Public Function GetName(votingKind As MeetingManagement.BoardVoting.BoardVotingKind) As String Implements IEnumNamesService.GetName
		Dim votingState = MeetingManagement.BoardVoting.GetVoting(votingKind)
		If Not votingState.HasValue Then Return "Noch nicht abgestimmt"

		Return GetName(votingState.Value)
	End Function
	Public Function GetName(duration As EventManagement.AgendaViewModel.DurationSpans) As String Implements IEnumNamesService.GetName
		Select Case duration
			Case EventManagement.AgendaViewModel.DurationSpans.Days
				Return "Tage"
			Case EventManagement.AgendaViewModel.DurationSpans.Hours
				Return "Stunden"
			Case EventManagement.AgendaViewModel.DurationSpans.Minutes
				Return "Minuten"
			Case Else
				Return duration.ToString
		End Select
	End Function
	''' <summary>
	''' DayOfWeek is the system enum, and all seven of its members are listed. The fallback is
	''' reached only for an integer outside 0 to 6 cast to DayOfWeek, for example a cast of 7 shows
	''' "7".
	''' </summary>
	Public Function GetName(weekday As DayOfWeek) As String Implements IEnumNamesService.GetName
		Select Case weekday
			Case DayOfWeek.Friday
				Return "Freitag"
			Case DayOfWeek.Monday
				Return "Montag"
			Case DayOfWeek.Saturday
				Return "Samstag"
			Case DayOfWeek.Sunday
				Return "Sonntag"
			Case DayOfWeek.Thursday
				Return "Donnerstag"
			Case DayOfWeek.Tuesday
				Return "Dienstag"
			Case DayOfWeek.Wednesday
				Return "Mittwoch"
			Case Else
				Return weekday.ToString
		End Select
	End Function
	''' <summary>
	''' These protocol states keep their English names as labels.
	''' </summary>
	Public Function GetName(state As CongaSupportModels.Protocol.ComponentStates) As String Implements IEnumNamesService.GetName
		Select Case state
			Case CongaSupportModels.Protocol.ComponentStates.Beta
				Return "Beta"
			Case CongaSupportModels.Protocol.ComponentStates.Preview
				Return "Preview"
			Case CongaSupportModels.Protocol.ComponentStates.Public
				Return "Public"
			Case Else
				Return state.ToString
		End Select
	End Function

	''' <summary>
	''' TeamOnline shows as "Team (online)".
	''' </summary>
	Public Function GetName(product As CongaSupportModels.Protocol.ComponentProducts) As String Implements IEnumNamesService.GetName
		Select Case product
			Case CongaSupportModels.Protocol.ComponentProducts.Office
				Return "Office"
			Case CongaSupportModels.Protocol.ComponentProducts.TeamOnline
				Return "Team (online)"
			Case Else
				Return product.ToString
		End Select
	End Function

	''' <summary>
	''' FullList is labelled with its layout, one note per page, in brackets.
	''' </summary>
	Public Function GetName(noteListTyp As ViewModels.Reports.Common.NoteListTyp) As String Implements IEnumNamesService.GetName
		Select Case noteListTyp
			Case ViewModels.Reports.Common.NoteListTyp.List
				Return "Liste"
			Case ViewModels.Reports.Common.NoteListTyp.FullList
				Return "Komplett (Eine Notiz pro Seite)"
			Case Else
				Return noteListTyp.ToString
		End Select
	End Function
	Public Function GetName([state] As MailStatus) As String Implements IEnumNamesService.GetName
		Select Case [state]
			Case MailStatus.Aktuell
				Return "Aktuell"
			Case MailStatus.Archiv
				Return "Archiv"
			Case Else
				Return [state].ToString
		End Select
	End Function
	''' <summary>
	''' KundenProjekt is split into "Kunden Projekt"; the other link types keep their member names.
	''' </summary>
	Public Function GetName(linkTyp As MailLinkTypen) As String Implements IEnumNamesService.GetName
		Select Case linkTyp
			Case MailLinkTypen.Ansprechpartner
				Return "Ansprechpartner"
			Case MailLinkTypen.Kunde
				Return "Kunde"
			Case MailLinkTypen.KundenProjekt
				Return "Kunden Projekt"
			Case MailLinkTypen.Mitarbeiter
				Return "Mitarbeiter"
			Case Else
				Return linkTyp.ToString
		End Select
	End Function
	''' <summary>
	''' The same six reason words appear in the VacationDaysSummary.ReasonType overload above. A
	''' change of wording has to be made in both.
	''' </summary>
	Public Function GetName(type As FehlgrundTyp) As String Implements IEnumNamesService.GetName
		Select Case type
			Case FehlgrundTyp.Feiertagsausgleich
				Return "Feiertagsausgleich"
			Case FehlgrundTyp.Fortbildung
				Return "Fortbildung"
			Case FehlgrundTyp.Krank
				Return "Krank"
			Case FehlgrundTyp.Schule
				Return "Schule"
			Case FehlgrundTyp.Sonstige
				Return "Sonstige"
			Case FehlgrundTyp.Urlaub
				Return "Urlaub"
			Case Else
				Return type.ToString
		End Select
	End Function

	''' <summary>
	''' Each role is labelled with its member name. Any other role falls through to ToString.
	''' </summary>
	Public Function GetName(role As ParticipantRole) As String Implements IEnumNamesService.GetName
		Select Case role
			Case ParticipantRole.Assistent
				Return "Assistent"
			Case ParticipantRole.Bearbeiter
				Return "Bearbeiter"
			Case ParticipantRole.Leiter
				Return "Leiter"
			Case ParticipantRole.Besitzer
				Return "Besitzer"
			Case ParticipantRole.Teilnehmer
				Return "Teilnehmer"
			Case ParticipantRole.Beobachter
				Return "Beobachter"
			Case Else
				Return role.ToString
		End Select
	End Function
	''' <summary>
	''' The Fahne members are labelled Flagge, and Keiner is labelled Keine, so these labels do not
	''' follow the member names.
	''' </summary>
	Public Function GetName(marker As UserStoryMarker) As String Implements IEnumNamesService.GetName
		Select Case marker
			Case UserStoryMarker.BlaueFahne
				Return "Blaue Flagge"
			Case UserStoryMarker.Keiner
				Return "Keine"
			Case UserStoryMarker.RoteFahne
				Return "Rote Flagge"
			Case Else
				Return marker.ToString
		End Select
	End Function
	Public Function GetName(priority As UserStoryPriority) As String Implements IEnumNamesService.GetName
		Select Case priority
			Case UserStoryPriority.Akut
				Return "Akut"
			Case UserStoryPriority.Hoch
				Return "Hoch"
			Case UserStoryPriority.Keine
				Return "Keine"
			Case UserStoryPriority.Mittel
				Return "Mittel"
			Case UserStoryPriority.Niedrig
				Return "Niedrig"
			Case UserStoryPriority.SehrHoch
				Return "Sehr Hoch"
			Case Else
				Return priority.ToString
		End Select
	End Function
	Public Function GetName(typ As UserStoryTyp) As String Implements IEnumNamesService.GetName
		Select Case typ
			Case UserStoryTyp.Story
				Return "Story"
			Case Else
				Return typ.ToString
		End Select
	End Function
	''' <summary>
	''' keine_Vorlage becomes "Keine Vorlage" with a capital K.
	''' </summary>
	Public Function GetName(template As UserStoryTemplate) As String Implements IEnumNamesService.GetName
		Select Case template
			Case UserStoryTemplate.keine_Vorlage
				Return "Keine Vorlage"
			Case UserStoryTemplate.Vorlage
				Return "Vorlage"
			Case Else
				Return template.ToString
		End Select
	End Function
	Public Function GetName(intervall As UserStoryExpenditureIntervall) As String Implements IEnumNamesService.GetName
		Select Case intervall
			Case UserStoryExpenditureIntervall.Tage
				Return "Tage"
			Case UserStoryExpenditureIntervall.Stunden
				Return "Stunden"
			Case UserStoryExpenditureIntervall.Minuten
				Return "Minuten"
			Case Else
				Return intervall.ToString
		End Select
	End Function
	Public Function GetName(groupTyp As Roadmaps.Lists.RoadmapListViewModel.GroupType) As String Implements IEnumNamesService.GetName
		Select Case groupTyp
			Case Roadmaps.Lists.RoadmapListViewModel.GroupType.None
				Return "Keine"
			Case Roadmaps.Lists.RoadmapListViewModel.GroupType.Category
				Return "Kategorie"
			Case Roadmaps.Lists.RoadmapListViewModel.GroupType.Group
				Return "Gruppe"
			Case Roadmaps.Lists.RoadmapListViewModel.GroupType.State
				Return "Status"
			Case Else
				Return groupTyp.ToString
		End Select
	End Function
	''' <summary>
	''' Largest is the member labelled Niedrig. This enum has Normal in place of Mittel and no Keine
	''' entry, so its labels differ from the six-step priority lists above. ChapterPriority below
	''' uses the same labels.
	''' </summary>
	Public Function GetName(priority As GoalPriority) As String Implements IEnumNamesService.GetName
		Select Case priority
			Case GoalPriority.Akut
				Return "Akut"
			Case GoalPriority.Hoch
				Return "Hoch"
			Case GoalPriority.Largest
				Return "Niedrig"
			Case GoalPriority.Normal
				Return "Normal"
			Case GoalPriority.SehrHoch
				Return "Sehr Hoch"
			Case Else
				Return priority.ToString
		End Select
	End Function
	Public Function GetName(interval As GoalPlannedEffortInterval) As String Implements IEnumNamesService.GetName
		Select Case interval
			Case GoalPlannedEffortInterval.Day
				Return "Tag"
			Case GoalPlannedEffortInterval.Hour
				Return "Stunde"
			Case GoalPlannedEffortInterval.Week
				Return "Woche"
			Case Else
				Return interval.ToString
		End Select
	End Function
	Public Function GetName(priority As ChapterPriority) As String Implements IEnumNamesService.GetName
		Select Case priority
			Case ChapterPriority.Akut
				Return "Akut"
			Case ChapterPriority.Hoch
				Return "Hoch"
			Case ChapterPriority.Largest
				Return "Niedrig"
			Case ChapterPriority.Normal
				Return "Normal"
			Case ChapterPriority.SehrHoch
				Return "Sehr Hoch"
			Case Else
				Return priority.ToString
		End Select
	End Function
	''' <summary>
	''' Unlike UserStoryMarker, this marker set includes GruneFahne, labelled Grüne Flagge.
	''' </summary>
	Public Function GetName(marker As ChapterMarker) As String Implements IEnumNamesService.GetName
		Select Case marker
			Case ChapterMarker.BlaueFahne
				Return "Blaue Flagge"
			Case ChapterMarker.GruneFahne
				Return "Grüne Flagge"
			Case ChapterMarker.Keiner
				Return "Keine"
			Case ChapterMarker.RoteFahne
				Return "Rote Flagge"
			Case Else
				Return marker.ToString
		End Select
	End Function
	''' <summary>
	''' Each operator is labelled with its arithmetic symbol. The label is text only; nothing here
	''' performs the calculation.
	''' </summary>
	Public Function GetName(op As HumanResourcesEnums.Settlements.CalculationOperators) As String Implements IEnumNamesService.GetName
		Select Case op
			Case HumanResourcesEnums.Settlements.CalculationOperators.Division
				Return "/"
			Case HumanResourcesEnums.Settlements.CalculationOperators.Subtraction
				Return "-"
			Case HumanResourcesEnums.Settlements.CalculationOperators.Multiplication
				Return "*"
			Case HumanResourcesEnums.Settlements.CalculationOperators.Addition
				Return "+"
			Case Else
				Return op.ToString
		End Select
	End Function
	''' <summary>
	''' Fehltage__Arbeitstage__Abrechnungszeitraum is labelled "Arbeits- + Fehltage
	''' (Abrechnungszeitraum)", which puts working days first, unlike the member name.
	''' </summary>
	Public Function GetName(type As HumanResourcesEnums.Settlements.CalculationValueTypes) As String Implements IEnumNamesService.GetName
		Select Case type
			Case HumanResourcesEnums.Settlements.CalculationValueTypes.Fehltage_Abrechnungszeitraum
				Return "Fehltage (Abrechnungszeitraum)"
			Case HumanResourcesEnums.Settlements.CalculationValueTypes.Fehltage_Quellzeitraum
				Return "Fehltage (Quellzeitraum)"
			Case HumanResourcesEnums.Settlements.CalculationValueTypes.FixerWert
				Return "Fixer Wert"
			Case HumanResourcesEnums.Settlements.CalculationValueTypes.Fehltage__Arbeitstage__Abrechnungszeitraum
				Return "Arbeits- + Fehltage (Abrechnungszeitraum)"
			Case HumanResourcesEnums.Settlements.CalculationValueTypes.Arbeitstage_Abrechnungszeitraum
				Return "Arbeitstage (Abrechnungszeitraum)"
			Case HumanResourcesEnums.Settlements.CalculationValueTypes.Arbeitstage_Quellzeitraum
				Return "Arbeitstage (Quellzeitraum)"
			Case Else
				Return type.ToString
		End Select
	End Function
	Public Function GetName(day As HumanResourcesEnums.Settlements.ModelBookingDate) As String Implements IEnumNamesService.GetName
		Select Case day
			Case HumanResourcesEnums.Settlements.ModelBookingDate.First
				Return "Erster Abrechnungstag"
			Case HumanResourcesEnums.Settlements.ModelBookingDate.Last
				Return "Letzter Abrechnungstag"
			Case Else
				Return day.ToString
		End Select
	End Function
	''' <summary>
	''' NoPosting is labelled Nur abrechnen and Employee is labelled Mitarbeiterkonto, so neither
	''' label is a translation of the member name alone.
	''' </summary>
	Public Function GetName(target As HumanResourcesEnums.Settlements.ModelTargets) As String Implements IEnumNamesService.GetName
		Select Case target
			Case HumanResourcesEnums.Settlements.ModelTargets.Employee
				Return "Mitarbeiterkonto"
			Case HumanResourcesEnums.Settlements.ModelTargets.Export
				Return "Export"
			Case HumanResourcesEnums.Settlements.ModelTargets.NoPosting
				Return "Nur abrechnen"
			Case Else
				Return target.ToString
		End Select
	End Function
	''' <summary>
	''' NotEquals is labelled "&lt;&gt;", the Visual Basic inequality symbol. Between and
	''' NoRestriction get German words instead of symbols.
	''' </summary>
	Public Function GetName(op As HumanResourcesEnums.Cashbook.Matchings.AccountOperators) As String Implements IEnumNamesService.GetName
		Select Case op
			Case HumanResourcesEnums.Cashbook.Matchings.AccountOperators.Between
				Return "Zwischen"
			Case HumanResourcesEnums.Cashbook.Matchings.AccountOperators.Equals
				Return "="
			Case HumanResourcesEnums.Cashbook.Matchings.AccountOperators.NotEquals
				Return "<>"
			Case HumanResourcesEnums.Cashbook.Matchings.AccountOperators.GreaterThan
				Return ">"
			Case HumanResourcesEnums.Cashbook.Matchings.AccountOperators.GreaterThanOrEqual
				Return ">="
			Case HumanResourcesEnums.Cashbook.Matchings.AccountOperators.NoRestriction
				Return "Nicht einschränken"
			Case HumanResourcesEnums.Cashbook.Matchings.AccountOperators.LessThan
				Return "<"
			Case HumanResourcesEnums.Cashbook.Matchings.AccountOperators.LessThanOrEqual
				Return "<="
			Case Else
				Return op.ToString
		End Select
	End Function
	Public Function GetName(op As HumanResourcesEnums.Cashbook.Matchings.LinkFieldOperators) As String Implements IEnumNamesService.GetName
		Select Case op
			Case HumanResourcesEnums.Cashbook.Matchings.LinkFieldOperators.Is
				Return "Ist"
			Case HumanResourcesEnums.Cashbook.Matchings.LinkFieldOperators.IsNot
				Return "Ist nicht"
			Case HumanResourcesEnums.Cashbook.Matchings.LinkFieldOperators.NoRestriction
				Return "Nicht einschränken"
			Case Else
				Return op.ToString
		End Select
	End Function

	Public Function GetName(type As HumanResourcesEnums.Settlements.ModelExportFieldTypes) As String Implements IEnumNamesService.GetName
		Select Case type
			Case HumanResourcesEnums.Settlements.ModelExportFieldTypes.Betrag
				Return "Betrag"
			Case HumanResourcesEnums.Settlements.ModelExportFieldTypes.Tage
				Return "Tage"
			Case HumanResourcesEnums.Settlements.ModelExportFieldTypes.Stunden
				Return "Stunden"
			Case Else
				Return type.ToString
		End Select
	End Function

	''' <summary>
	''' Only KeinSachbezug is listed, so every other benefit shows its member name.
	''' </summary>
	Public Function GetName(benefit As HumanResourcesEnums.WageElements.EmployeeBenefits) As String Implements IEnumNamesService.GetName
		Select Case benefit
			Case HumanResourcesEnums.WageElements.EmployeeBenefits.KeinSachbezug
				Return "Kein Sachbezug"
			Case Else
				Return benefit.ToString
		End Select
	End Function
	Public Function GetName(insurance As HumanResourcesEnums.WageElements.InsuranceFees) As String Implements IEnumNamesService.GetName
		Select Case insurance
			Case HumanResourcesEnums.WageElements.InsuranceFees.SVFrei
				Return "SV-Frei"
			Case HumanResourcesEnums.WageElements.InsuranceFees.SVPflichtig
				Return "SV-Pflichtig"
			Case Else
				Return insurance.ToString
		End Select
	End Function
	''' <summary>
	''' Each payment-day option is labelled with a phrase describing when payment happens.
	''' NichtAuszahlen is labelled Keine Auszahlung.
	''' </summary>
	Public Function GetName(opt As HumanResourcesEnums.WageElements.PaymentDayOptions) As String Implements IEnumNamesService.GetName
		Select Case opt
			Case HumanResourcesEnums.WageElements.PaymentDayOptions.EsteTagMonat
				Return "Erster Tag des Monats"
			Case HumanResourcesEnums.WageElements.PaymentDayOptions.FesterTag
				Return "Fester Tag"
			Case HumanResourcesEnums.WageElements.PaymentDayOptions.LetzterTagMonat
				Return "Letzter Tag des Monats"
			Case HumanResourcesEnums.WageElements.PaymentDayOptions.NichtAuszahlen
				Return "Keine Auszahlung"
			Case Else
				Return opt.ToString
		End Select
	End Function
	''' <summary>
	''' Zusatzzahlung is labelled Freiwillige Leistung, so that label does not follow the member
	''' name.
	''' </summary>
	Public Function GetName(tariff As HumanResourcesEnums.WageElements.Tariffs) As String Implements IEnumNamesService.GetName
		Select Case tariff
			Case HumanResourcesEnums.WageElements.Tariffs.Tarif
				Return "Tariflich"
			Case HumanResourcesEnums.WageElements.Tariffs.Übertarif
				Return "Übertariflich"
			Case HumanResourcesEnums.WageElements.Tariffs.Zusatzzahlung
				Return "Freiwillige Leistung"
			Case Else
				Return tariff.ToString
		End Select
	End Function
	''' <summary>
	''' SteuerkartePlusSoliPlusKirchensteuer is labelled with the shorter "Nach Steuerkarte".
	''' SteuerfreiProZeitraum is labelled just Steuerfrei.
	''' </summary>
	Public Function GetName(taxOption As HumanResourcesEnums.WageElements.Tax) As String Implements IEnumNamesService.GetName
		Select Case taxOption
			Case HumanResourcesEnums.WageElements.Tax.Pausch
				Return "Pauschal"
			Case HumanResourcesEnums.WageElements.Tax.SteuerfreiProZeitraum
				Return "Steuerfrei"
			Case HumanResourcesEnums.WageElements.Tax.SteuerkartePlusSoliPlusKirchensteuer
				Return "Nach Steuerkarte"
			Case Else
				Return taxOption.ToString
		End Select
	End Function
	''' <summary>
	''' The parameter is declared as [base] but used unbracketed in the body. Both spellings refer
	''' to the same identifier in Visual Basic.
	''' </summary>
	Public Function GetName([base] As HumanResourcesEnums.WageElements.TaxBase) As String Implements IEnumNamesService.GetName
		Select Case base
			Case HumanResourcesEnums.WageElements.TaxBase.Brutto
				Return "Brutto"
			Case HumanResourcesEnums.WageElements.TaxBase.Netto
				Return "Netto"
			Case Else
				Return base.ToString
		End Select
	End Function
	''' <summary>
	''' Address is labelled Betrieb, so that grouping label does not follow its member name.
	''' </summary>
	Public Function GetName(group As CustomerManagement.CustomerSystemsViewModel.SystemGroupings) As String Implements IEnumNamesService.GetName
		Select Case group
			Case CustomerManagement.CustomerSystemsViewModel.SystemGroupings.Address
				Return "Betrieb"
			Case CustomerManagement.CustomerSystemsViewModel.SystemGroupings.State
				Return "Status"
			Case Else
				Return group.ToString
		End Select
	End Function
	''' <summary>
	''' The link types show shorter labels: Plans as "Plan", Times as "Einsatz" and Task as "Task".
	''' </summary>
	Public Function GetName(linkTyp As Models.Posts.PostLinkType) As String Implements IEnumNamesService.GetName
		Select Case linkTyp
			' None reads Keine, and Meeting keeps its member name.
			Case Models.Posts.PostLinkType.None
				Return "Keine"
			Case Models.Posts.PostLinkType.Plans
				Return "Plan"
			Case Models.Posts.PostLinkType.Times
				Return "Einsatz"
			Case Models.Posts.PostLinkType.Task
				Return "Task"
			Case Models.Posts.PostLinkType.Meeting
				Return "Meeting"
			Case Else
				Return linkTyp.ToString
		End Select
	End Function

	''' <summary>
	''' Open and Closeds show as "Offen" and "Geschlossen".
	''' </summary>
	Public Function GetName(state As Models.PeriodEndClosing.PeriodEndClosingState) As String Implements IEnumNamesService.GetName
		Select Case state
			Case Models.PeriodEndClosing.PeriodEndClosingState.Open
				Return "Offen"
			Case Models.PeriodEndClosing.PeriodEndClosingState.Closeds
				Return "Geschlossen"
			Case Else
				Return state.ToString
		End Select
	End Function

	''' <summary>
	''' Size is translated to Größe, while X and Y are labelled with their own letters.
	''' </summary>
	Public Function GetName(type As ScoreDiagramValueTyp) As String Implements IEnumNamesService.GetName
		Select Case type
			Case ScoreDiagramValueTyp.None
				Return "Keine"
			Case ScoreDiagramValueTyp.X
				Return "X"
			Case ScoreDiagramValueTyp.Y
				Return "Y"
			Case ScoreDiagramValueTyp.Size
				Return "Größe"
			Case Else
				Return type.ToString
		End Select
	End Function
	Public Function GetName(type As ScoreSummaryTyp) As String Implements IEnumNamesService.GetName
		Select Case type
			Case ScoreSummaryTyp.None
				Return "Keine"
			Case ScoreSummaryTyp.Summ
				Return "Summe"
			Case Else
				Return type.ToString
		End Select
	End Function
	''' <summary>
	''' The labels stay English, and UserStory gets a space inserted as "User Story".
	''' </summary>
	Public Function GetName(linkType As ObjectScoreLinkTyp) As String Implements IEnumNamesService.GetName
		Select Case linkType
			Case ObjectScoreLinkTyp.Chapter
				Return "Chapter"
			Case ObjectScoreLinkTyp.Goal
				Return "Goal"
			Case ObjectScoreLinkTyp.Task
				Return "Task"
			Case ObjectScoreLinkTyp.UserStory
				Return "User Story"
			Case Else
				Return linkType.ToString
		End Select
	End Function
#End Region
End Class
End Namespace
