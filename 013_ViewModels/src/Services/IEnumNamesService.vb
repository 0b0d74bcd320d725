Namespace Services
    ''' <summary>
    ''' Maps enum values to display text through one overloaded GetName per enum type. The
    ''' argument's compile-time type selects the overload, so an Integer, or a value typed as
    ''' Object, must be cast to the specific enum first. Adding an enum means adding an overload
    ''' here, which every implementation must then supply.
    ''' </summary>
    Public Interface IEnumNamesService

        ''' <summary>
        ''' Unqualified prefixes such as Worktimes and CustomerManagement are looked up through the
        ''' enclosing ViewModels namespace.
        ''' </summary>
        Function GetName([option] As Worktimes.SalesToPerformances.ExistingPerformanceOptions) As String
        ''' <summary>
        ''' Overloads here differ only in the enum type of their single parameter, and Visual Basic
        ''' rejects two members with the same parameter types, so each enum can have at most one
        ''' GetName; a second text form for the same enum needs another method name, as GetShortName
        ''' shows.
        ''' </summary>
        Function GetName([option] As Worktimes.SalesToPerformances.PerformanceAdaptionOptions) As String
        ''' <summary>
        ''' An enum variable can hold any value of its underlying integer type, not just its named
        ''' members, so a value such as CType(99, HumanResourcesEnums.FehlgrundTyp) still binds to
        ''' this overload; the interface leaves the text returned for such values to each
        ''' implementation.
        ''' </summary>
        Function GetName(type As HumanResourcesEnums.FehlgrundTyp) As String
        Function GetName(type As HumanResourcesEnums.PropertyTyp) As String
        ''' <summary>
        ''' Several overloads take enums nested inside view model classes, so this service depends
        ''' on those view models.
        ''' </summary>
        Function GetName(checkState As CustomerManagement.CustomerSerialnumbersViewModel.CheckStateValues) As String
        ''' <summary>
        ''' Parameter names play no part when arguments are passed by position, but a call such as
        ''' GetName(netVersion:=v) only considers overloads whose parameter has that name, so
        ''' renaming a parameter here can break callers that use named arguments.
        ''' </summary>
        Function GetName(netVersion As HumanResourcesEnums.SerialNetVersionValues) As String
        Function GetName(preparationSpan As EventManagement.EditEventViewModel.PreparationTimeSpans) As String
        ''' <summary>
        ''' Nothing converts to every enum equally well, so GetName(Nothing) has no single best
        ''' match among these overloads and does not compile; callers must pass a typed enum value,
        ''' even when it is the zero default.
        ''' </summary>
        Function GetName(adaptionMethod As HumanResourcesEnums.MitarbeiterSollzeitenAusnahmeEnum) As String
        Function GetName(createPlan As HumanResourcesEnums.SollzeitenAusnahmeEinsatzErzeugenEnum) As String
        Function GetName(visibilityLevel As HumanResourcesEnums.Sichtbarkeitslevel) As String
        Function GetName(location As HumanResourcesEnums.TerminLocations) As String
        Function GetName(notificationLevel As HumanResourcesEnums.NotificationLevel) As String
        Function GetName(participantType As HumanResourcesEnums.TeilnehmerTypen) As String
        Function GetName(privateState As HumanResourcesEnums.TerminPrivatStati) As String
        Function GetName(dateType As HumanResourcesEnums.TerminArten) As String
        Function GetName(participantState As HumanResourcesEnums.TerminTeilnahmeStatus) As String
        Function GetName(state As HumanResourcesEnums.TerminalStatuswerte) As String
        Function GetName([function] As HumanResourcesEnums.Kundenprojektfunktionen) As String

        ''' <summary>
        ''' This is the only overload with an extra argument. addProgrammId defaults to False, so a
        ''' plain call leaves out whatever that flag adds.
        ''' </summary>
        Function GetName(programId As HumanResourcesEnums.ProgrammIds, Optional addProgrammId As Boolean = False) As String
        Function GetName(state As HumanResourcesEnums.PlanStatus) As String
        Function GetName(x As HumanResourcesEnums.Stickertypen) As String

        ''' <summary>
        ''' The returned String is the only output of every member; the interface has no way to list
        ''' an enum's values or to map text back to a value, so a picker built on it must enumerate
        ''' the values itself, for example with [Enum].GetValues, and call GetName on each.
        ''' </summary>
        Function GetName(state As HumanResourcesEnums.ZeitenMitarbeiterAktion) As String
        Function GetName(state As HumanResourcesEnums.ZeitenStatusEinsatz) As String
        Function GetName(kind As HumanResourcesEnums.VorgangsartikelArten) As String
        Function GetName(type As HumanResourcesEnums.VorgangsartikelTypen) As String
        Function GetName(state As HumanResourcesEnums.TaskActionStatus) As String
        Function GetName(voting As HumanResourcesEnums.TerminAlternativeVoting) As String
        Function GetName(method As HumanResourcesEnums.Terminabstimmungsmethoden) As String
        Function GetName(way As HumanResourcesEnums.KontaktwegeEnum) As String
        Function GetName(state As HumanResourcesEnums.SystemOrdnerStatuswerte) As String
        Function GetName(os As HumanResourcesEnums.Betriebssysteme) As String
        Function GetName(remoteType As HumanResourcesEnums.Fernzugriffstypen) As String
        Function GetName(type As HumanResourcesEnums.TerminalServerTypen) As String
        Function GetName(type As HumanResourcesEnums.MitarbeiterTyp) As String

        Function GetName(method As HumanResourcesEnums.Syncmethoden) As String
        Function GetName(type As HumanResourcesEnums.Systemarten) As String
        Function GetName(type As HumanResourcesEnums.Unternehmensformen) As String
        Function GetName([function] As HumanResourcesEnums.BasisordnerFunktionen) As String
        Function GetName(type As HumanResourcesEnums.GeldkontoAbschlussTypen) As String
        Function GetName(x As HumanResourcesEnums.TaskMarkierungen) As String
        Function GetName(type As HumanResourcesEnums.GeldkontoEndbestandTypen) As String
        Function GetName(type As HumanResourcesEnums.GeldkontoKassensturzTypen) As String
        Function GetName(comparison As HumanResourcesEnums.MehrarbeitsVergleiche) As String
        Function GetName(selection As HumanResourcesEnums.ZuschlagsgruppenAuswahl) As String
        Function GetName(negate As HumanResourcesEnums.WerteUmkehren) As String
        Function GetName([option] As HumanResourcesEnums.ZeitVergleichsOptionen) As String
        Function GetName(selection As HumanResourcesEnums.Kostenstellenquellen) As String
        Function GetName(selection As HumanResourcesEnums.Kostenträgerquellen) As String
        ''' <summary>
        ''' Rooms sits one level below HumanResourcesEnums, so this overload depends on that nested
        ''' path as well as on the enum name.
        ''' </summary>
        Function GetName(interval As HumanResourcesEnums.Rooms.PriceIntervals) As String
        Function GetName(state As HumanResourcesEnums.PlanFreierEinsatzStatus) As String
        Function GetName(employmentStatus As HumanResourcesEnums.Beschäftigungsstatus) As String
        Function GetName(employeeCategory As HumanResourcesEnums.MitarbeiterKategorie) As String
        Function GetName(state As HumanResourcesEnums.FehlzeitenStatus) As String
        ''' <summary>
        ''' Reports here is reached through ViewModels. It is distinct from the
        ''' HumanResourcesEnums.Reports enum taken by a later overload.
        ''' </summary>
        Function GetName(noteListTyp As Reports.Common.NoteListTyp) As String

        Function GetName(gender As HumanResourcesEnums.Geschlecht) As String
        Function GetName(vipLevel As HumanResourcesEnums.KundenVIPLevel) As String
        Function GetName(customerstatusinternals As HumanResourcesEnums.KundenStatusInternals) As String
        Function GetName(customerTyp As HumanResourcesEnums.Kundentypen) As String
        ''' <summary>
        ''' Visual Basic ignores case in identifiers, so the capitalised parameter name
        ''' EventMemberTyp behaves exactly like eventMemberTyp, including in named-argument calls.
        ''' </summary>
        Function GetName(EventMemberTyp As HumanResourcesEnums.EventTeilnehmerTyp) As String


        Function GetName(privilege As HumanResourcesEnums.Mitarbeiterrechte) As String
        Function GetName(taskArt As HumanResourcesEnums.TaskArten) As String
        Function GetName(signaturTyp As HumanResourcesEnums.SignaturTypen) As String
        Function GetName(pinToTyp As HumanResourcesEnums.PinToTyp) As String
        Function GetName(taskPrio As HumanResourcesEnums.TaskPrioritäten) As String
        Function GetName(linkTyp As HumanResourcesEnums.PinLinkTyp) As String

        ''' <summary>
        ''' LinkTyp here and linkTyp on the PinLinkTyp overload are the same name to Visual Basic,
        ''' so GetName(linkTyp:=x) keeps both as candidates and the type of x decides; MailLinkTypen
        ''' further down uses that name too.
        ''' </summary>
        Function GetName(LinkTyp As HumanResourcesEnums.ScrumBucketLinkTypen) As String

        Function GetName(state As HumanResourcesEnums.AbrechnungslaufStatuswerte) As String
        Function GetName(editFrom As HumanResourcesEnums.NotizBearbeitbarDurch) As String
        Function GetName(type As HumanResourcesEnums.AbrechnungsmodellWerteTypen) As String
        Function GetName(state As HumanResourcesEnums.TerminAlternativenStatus) As String

        Function GetName(state As HumanResourcesEnums.NotizStatus) As String
        Function GetName(typ As HumanResourcesEnums.NotizAnzeigenIn) As String

        Function GetName(state As HumanResourcesEnums.SprintStatuswerte) As String
        Function GetName(prio As HumanResourcesEnums.SprintPrioritäten) As String
        Function GetName(type As HumanResourcesEnums.SprintTeilnehmerTypen) As String
        Function GetName([function] As HumanResourcesEnums.Events.Bearbeiterfunktionen) As String

        Function GetName(typ As HumanResourcesEnums.AutoPräsenzTyp) As String
        Function GetName(typ As HumanResourcesEnums.DienstfahrtenAbrechnungstypen) As String
        Function GetName(typ As HumanResourcesEnums.DienstfahrtInKalenderAnzeigen) As String
        Function GetName(state As HumanResourcesEnums.DienstfahrtTeilnehmerStatus) As String


        Function GetName(typ As HumanResourcesEnums.AdressLinkTypen) As String
        Function GetName(typ As HumanResourcesEnums.ProtokollLinkTypen) As String
        Function GetName(typ As HumanResourcesEnums.ProtokollInternExtern) As String
        Function GetName(tyy As HumanResourcesEnums.ProtokollAusgabe) As String

        Function GetName(typ As HumanResourcesEnums.StatuswerteTypen) As String
        Function GetName(typ As HumanResourcesEnums.TypTypen) As String
        Function GetName(typ As HumanResourcesEnums.KategorieTypen) As String
        Function GetName(typ As HumanResourcesEnums.GruppeTypen) As String

        Function GetName(state As HumanResourcesEnums.TreeListItemState) As String
        Function GetName(priority As HumanResourcesEnums.TreeListItemPrioritäten) As String
        Function GetName(state As HumanResourcesEnums.TreeListStatus) As String
        Function GetName(mark As HumanResourcesEnums.TreeListMarkierungen) As String

        Function GetName(state As HumanResourcesEnums.SimpleListItemStatus) As String

        ''' <summary>
        ''' Remindings is reached unqualified from Services, like the other view-model prefixes, and
        ''' RemindAgain is the only enum taken from it.
        ''' </summary>
        Function GetName(typ As Remindings.RemindAgain) As String
        Function GetName(visibility As HumanResourcesEnums.Events.EventVisibilities) As String
        Function GetName(type As HumanResourcesEnums.MitarbeiterrechteTypen) As String

        Function GetName(type As HumanResourcesEnums.WunschartEnum) As String

        Function GetName(type As HumanResourcesEnums.LoginCodeGültigkeitsbereiche) As String
        Function GetName(role As HumanResourcesEnums.ParticipantRole) As String
        ''' <summary>
        ''' The five Settlements overloads each take a different enum from the nested Settlements
        ''' path, so moving that group out of HumanResourcesEnums changes five signatures at once.
        ''' </summary>
        Function GetName(op As HumanResourcesEnums.Settlements.CalculationOperators) As String
        Function GetName(type As HumanResourcesEnums.Settlements.CalculationValueTypes) As String
        Function GetName(day As HumanResourcesEnums.Settlements.ModelBookingDate) As String
        Function GetName(target As HumanResourcesEnums.Settlements.ModelTargets) As String
        Function GetName(type As HumanResourcesEnums.Settlements.ModelExportFieldTypes) As String


        ''' <summary>
        ''' Short names exist only for these four enums. EventTeilnehmerTyp, TaskMarkierungen and
        ''' AbrechnungsmodellWerteTypen also have a full name, while Vorgangstypen has only the
        ''' short form.
        ''' </summary>
        Function GetShortName(type As HumanResourcesEnums.Vorgangstypen) As String
        ''' <summary>
        ''' GetName and GetShortName are separate overload sets, so the argument type never moves a
        ''' call from one to the other; GetName called with a Vorgangstypen value finds no overload
        ''' and does not compile.
        ''' </summary>
        Function GetShortName(EventMemberTyp As HumanResourcesEnums.EventTeilnehmerTyp) As String
        Function GetShortName(marker As HumanResourcesEnums.TaskMarkierungen) As String
        Function GetShortName(type As HumanResourcesEnums.AbrechnungsmodellWerteTypen) As String

        ''' <summary>
        ''' Enums from the Models namespace appear here too, so a rename there also changes this
        ''' interface.
        ''' </summary>
        Function GetName(range As Models.Analysis.ArticleProgress.TimeRanges) As String
        ''' <summary>
        ''' This HumanResourcesEnums overload sits among the Models ones, so the order of this block
        ''' does not follow namespaces; find an enum by its type, not by its position.
        ''' </summary>
        Function GetName(e As HumanResourcesEnums.KundenprojektPrioritäten) As String

        Function GetName(grouping As Models.TaskManagement.TaskGroupings) As String
        Function GetName(selection As Models.TaskManagement.TaskSelectionListContents) As String
        Function GetName(typ As Models.Employees.EmploymentSourceTyp) As String
        Function GetName(typ As HumanResourcesEnums.DateFilterTyp) As String
        ''' <summary>
        ''' This type, the two MyDayViewModel enums and SearchResultTypes are written with a longer
        ''' leading path than the Models and view-model prefixes around them, and each must still
        ''' resolve from inside Services.
        ''' </summary>
        Function GetName(type As Solrotro.Me.Models.VacationDaysSummary.ReasonType) As String
        Function GetName(type As MeetingManagement.MeetingListGroupTypes) As String
        ''' <summary>
        ''' GroupingTyp and ViewModes are both nested in MyDayViewModel, so this interface refers to
        ''' that view model class twice.
        ''' </summary>
        Function GetName(type As Solrotro.MyDay.MyDayViewModel.GroupingTyp) As String
        Function GetName(points As Models.TaskManagement.TaskPoints) As String
        Function GetName(mode As Models.TaskManagement.TaskSummaryMode) As String
        Function GetName(typ As Models.TaskManagement.TaskSummaryTyp) As String
        Function GetName(viewmode As Solrotro.MyDay.MyDayViewModel.ViewModes) As String
        Function GetName(votingKind As MeetingManagement.BoardVoting.BoardVotingKind) As String
        ''' <summary>
        ''' CustomerSystemsViewModel is a second class under the CustomerManagement prefix, besides
        ''' CustomerSerialnumbersViewModel, whose nested enum this interface takes.
        ''' </summary>
        Function GetName(group As CustomerManagement.CustomerSystemsViewModel.SystemGroupings) As String
        Function GetName(linkType As Models.Posts.PostLinkType) As String
        Function GetName(state As Models.PeriodEndClosing.PeriodEndClosingState) As String
        ''' <summary>
        ''' The three search overloads take three distinct enums nested under
        ''' EventManagement.Search, so the texts for mode, range and value come from separate
        ''' overloads even when one view shows them side by side.
        ''' </summary>
        Function GetName(mode As EventManagement.Search.SearchEventMode) As String
        Function GetName(range As EventManagement.Search.SearchEventTimeRange) As String
        Function GetName(value As EventManagement.Search.SearchEventTimeValue) As String
        ''' <summary>
        ''' This Cashbook is reached unqualified and leads to a view model base class; it is a
        ''' different path from HumanResourcesEnums.Cashbook.Matchings, which the operator overloads
        ''' further down use.
        ''' </summary>
        Function GetName(grouping As Cashbook.BookingsViewModelBase.Groupings) As String
        Function GetName(duration As EventManagement.AgendaViewModel.DurationSpans) As String

        Function GetName(category As HumanResourcesEnums.ReportCategorys) As String
        Function GetName(group As HumanResourcesEnums.ReportGroups) As String
        ''' <summary>
        ''' This Reports is an enum in HumanResourcesEnums, not the Reports used for NoteListTyp.
        ''' </summary>
        Function GetName(report As HumanResourcesEnums.Reports) As String
        Function GetName(template As HumanResourcesEnums.EmployeeWeekplanPlanReportTemplate) As String
        Function GetName(typ As HumanResourcesEnums.DateAssignmentTyp) As String
        Function GetName(subreport As HumanResourcesEnums.Subreport) As String

        Function GetName(system As HumanResourcesEnums.MailInboxSystems) As String
        Function GetName(system As HumanResourcesEnums.MailOutboxSystems) As String
        Function GetName(direction As HumanResourcesEnums.MailDirections) As String
        Function GetName(mark As HumanResourcesEnums.MailMarker) As String
        Function GetName(state As HumanResourcesEnums.MailStatus) As String
        Function GetName(linkTyp As HumanResourcesEnums.MailLinkTypen) As String
        Function GetName(countryIndicator As HumanResourcesEnums.Ländercodes) As String
        Function GetName(salutation As HumanResourcesEnums.AnredeEnum) As String

        ''' <summary>
        ''' Unlike its neighbours, this parameter type is written with an explicit ViewModels
        ''' prefix; the overload is chosen only by the resolved type, so the longer spelling makes
        ''' no difference to callers.
        ''' </summary>
        Function GetName(typ As ViewModels.Documents.CreatableDocumentTypes) As String
        Function GetName(contactType As HumanResourcesEnums.KontaktTypen) As String

        Function GetName(base As HumanResourcesEnums.UrlaubsberechnungsbasisEnum) As String
        Function GetName(familyMemberNotificationLevel As HumanResourcesEnums.FamilienBenachrichtigungslevel) As String

        Function GetName(taxClass As HumanResourcesEnums.TaxClass) As String
        Function GetName(confession As HumanResourcesEnums.Confession) As String

        Function GetName(paymentMethod As HumanResourcesEnums.ZahlwegEnum) As String
        Function GetName(timeAccountType As HumanResourcesEnums.Zeitkontoart) As String
        Function GetName(defaultAbsenceType As HumanResourcesEnums.SollschichtenmodellFehlvorgabeEnum) As String
        Function GetName(defaultWorkingTimeType As HumanResourcesEnums.SollschichtenmodellSollzeitenbasisEnum) As String

        ''' <summary>
        ''' Employments is another unqualified prefix; its two enums and the search-result enum next
        ''' to them are among the few overloads in this stretch that do not come from
        ''' HumanResourcesEnums.
        ''' </summary>
        Function GetName(opt As Employments.LoginNameGenerationOptions) As String
        Function GetName(field As Employments.PasswordGenerationFields) As String
        Function GetName(type As Solrotro.Commands.Search.SearchResultTypes) As String

        Function GetName(marker As HumanResourcesEnums.UserStoryMarker) As String
        Function GetName(priority As HumanResourcesEnums.UserStoryPriority) As String
        Function GetName(typ As HumanResourcesEnums.UserStoryTyp) As String
        Function GetName(template As HumanResourcesEnums.UserStoryTemplate) As String
        Function GetName(intervall As HumanResourcesEnums.UserStoryExpenditureIntervall) As String

        Function GetName(groupTyp As Roadmaps.Lists.RoadmapListViewModel.GroupType) As String

        ''' <summary>
        ''' GoalPriority and GoalPlannedEffortInterval, like ChapterPriority and ChapterMarker
        ''' below, are distinct enum types, so a GoalPriority argument matches its own overload
        ''' exactly and never binds to the ChapterPriority one.
        ''' </summary>
        Function GetName(priority As HumanResourcesEnums.GoalPriority) As String
        Function GetName(interval As HumanResourcesEnums.GoalPlannedEffortInterval) As String


        Function GetName(priority As HumanResourcesEnums.ChapterPriority) As String
        Function GetName(marker As HumanResourcesEnums.ChapterMarker) As String


        ''' <summary>
        ''' The six overloads in this block take enums from two nested groups of one model
        ''' namespace: Setups with four and Protocol with two; bare names such as States and Types
        ''' identify nothing without that prefix.
        ''' </summary>
        Function GetName(state As CongaSupportModels.Setups.States) As String
        Function GetName(userType As CongaSupportModels.Setups.UserTypes) As String
        Function GetName(type As CongaSupportModels.Setups.Types) As String
        Function GetName(method As CongaSupportModels.Setups.CheckMethods) As String
        Function GetName(state As CongaSupportModels.Protocol.ComponentStates) As String
        Function GetName(product As CongaSupportModels.Protocol.ComponentProducts) As String


        ''' <summary>
        ''' Takes the framework's DayOfWeek, which runs from Sunday = 0 to Saturday = 6.
        ''' </summary>
        Function GetName(dayOfWeek As DayOfWeek) As String

        ''' <summary>
        ''' Both operator overloads take enums nested under HumanResourcesEnums.Cashbook.Matchings;
        ''' an AccountOperators value and a LinkFieldOperators value bind to different members even
        ''' though both parameters are named op.
        ''' </summary>
        Function GetName(op As HumanResourcesEnums.Cashbook.Matchings.AccountOperators) As String
        Function GetName(op As HumanResourcesEnums.Cashbook.Matchings.LinkFieldOperators) As String

        ''' <summary>
        ''' The six wage-element overloads each take a distinct enum; Tax and TaxBase are separate
        ''' types, so a TaxBase argument matches the TaxBase overload exactly and is never sent to
        ''' the Tax one.
        ''' </summary>
        Function GetName(benefit As HumanResourcesEnums.WageElements.EmployeeBenefits) As String
        Function GetName(insurance As HumanResourcesEnums.WageElements.InsuranceFees) As String
        Function GetName(opt As HumanResourcesEnums.WageElements.PaymentDayOptions) As String
        Function GetName(tariff As HumanResourcesEnums.WageElements.Tariffs) As String
        Function GetName(tax As HumanResourcesEnums.WageElements.Tax) As String
        Function GetName(base As HumanResourcesEnums.WageElements.TaxBase) As String

        ''' <summary>
        ''' ScoreDiagramValueTyp and ScoreSummaryTyp use the parameter name type, like many
        ''' overloads above, so a named call GetName(type:=x) leaves all of them as candidates and
        ''' only the enum type of x selects one.
        ''' </summary>
        Function GetName(type As HumanResourcesEnums.ScoreDiagramValueTyp) As String
        Function GetName(type As HumanResourcesEnums.ScoreSummaryTyp) As String

        Function GetName(linkType As HumanResourcesEnums.ObjectScoreLinkTyp) As String

    End Interface
End Namespace
