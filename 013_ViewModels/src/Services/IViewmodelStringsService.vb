Namespace Services
    ''' <summary>
    ''' Every member must be supplied by each implementation, so adding a text breaks all
    ''' implementers until they provide it. Readonly and ReadOnly are the same keyword, because
    ''' Visual Basic ignores case.
    ''' </summary>
    Public Interface IViewModelStringsService
        ''' <summary>
        ''' Each member here is a parameterless getter with no setter, so a caller reads it like a
        ''' field, for example service.Actual, and can never assign it through this interface. An
        ''' implementation may build the text anew on every read, because nothing in the declaration
        ''' asks for caching.
        ''' </summary>
        ReadOnly Property Actual As String
        ''' <summary>
        ''' The nine All texts run alphabetically from AllActivities to AllWorkplaces. Member order
        ''' has no effect on implementers, because Visual Basic binds each property through its
        ''' Implements clause, not by position, so inserting a new All text anywhere compiles the
        ''' same.
        ''' </summary>
        ReadOnly Property AllActivities As String
        ReadOnly Property AllBusinesses As String
        ReadOnly Property AllCategories As String
        ReadOnly Property AllCompanies As String
        ReadOnly Property AllDepartments As String
        ReadOnly Property AllEmploymentGroups As String
        ReadOnly Property AllGroups As String
        ReadOnly Property AllRooms As String
        ReadOnly Property AllWorkplaces As String
        ReadOnly Property Budget As String
        ReadOnly Property CommandNotSet As String
        ''' <summary>
        ''' FirstName and LastName are separate members, and nothing here joins them. A caller that
        ''' needs both labels reads each one on its own, and an implementation must supply each of
        ''' them.
        ''' </summary>
        ReadOnly Property FirstName As String
        ReadOnly Property LastName As String
        ReadOnly Property Threshold As String
        Readonly Property CustomerInformationNotFound As String
        ''' <summary>
        ''' The Error texts take no arguments. The only error texts with parameters are
        ''' ErrorHasNoLeader and ErrorLoadingDocumentFile.
        ''' </summary>
        ReadOnly Property ErrorAddingTags As String
        ''' <summary>
        ''' The Error block is not kept in alphabetical order. ErrorCopyingTemplate comes before
        ''' ErrorCallingPhone, and ErrorCreatingSerialnumbersFile follows ErrorCreatingChapter.
        ''' Search by name before adding a text, because a duplicate with a slightly different name
        ''' would compile and leave two texts to keep in step.
        ''' </summary>
        ReadOnly Property ErrorCheckingIfMainGroupIsDeletable As String
        ReadOnly Property ErrorCheckingIfPlanIsDeletable As String
        ReadOnly Property ErrorCopyingTemplate As String
        ReadOnly Property ErrorCallingPhone As String
        ReadOnly Property ErrorCreatingBucket As String
        ReadOnly Property ErrorCreatingBucketSet As String
        ReadOnly Property ErrorCreatingCustomer As String
        ReadOnly Property ErrorCreatingDocument As String
        ReadOnly Property ErrorCreatingDownloadsFolder As String
        ReadOnly Property ErrorCreatingFeed As String
        ReadOnly Property ErrorCreatingPlan As String
        ReadOnly Property ErrorCreatingPin As String
        ReadOnly Property ErrorCreatingReadMark As String
        ReadOnly Property ErrorCreatingReceivers As String
        ReadOnly Property ErrorCreatingReport As String
        ReadOnly Property ErrorCreatingRoomReservation As String
        ReadOnly Property ErrorCreatingSimpleList As String
        ReadOnly Property ErrorCreatingSimpleListItem As String
        ReadOnly Property ErrorCreatingTag As String
        ReadOnly Property ErrorCreatingTask As String
        Readonly Property ErrorCreatingContact As String
        Readonly Property ErrorCreatingAddress As String
        Readonly Property ErrorCreatingRoadmap As String
        Readonly Property ErrorCreatingGoal As String
        Readonly Property ErrorCreatingUserStory As String
        Readonly Property ErrorCreatingChapter As String
        ''' <summary>
        ''' Visual Basic identifiers ignore case, so a caller writing ErrorCreatingSerialNumbersFile
        ''' binds to this member. The same holds for ErrorLoadingWishtypes and
        ''' NoProjectWithThisFilterdefinition. Only a change in letters, not in case, breaks
        ''' callers.
        ''' </summary>
        ReadOnly Property ErrorCreatingSerialnumbersFile As String
        ReadOnly Property ErrorDeterminingInstallationStates As String
        ReadOnly Property ErrorDownloadingFile As String
        ReadOnly Property ErrorExportingData As String
        ReadOnly Property ErrorGeneratingCustomerId As String
        ReadOnly Property ErrorLoadingAccessToken As String
        ReadOnly Property ErrorLoadingAgenda As String
        ReadOnly Property ErrorLoadingBookingAccounts As String
        ReadOnly Property ErrorLoadingBookingData As String
        ReadOnly Property ErrorLoadingCategories As String
        ReadOnly Property ErrorLoadingContacts As String
        ReadOnly Property ErrorLoadingContactWays As String
        ReadOnly Property ErrorLoadingCustomer As String
        ReadOnly Property ErrorLoadingCustomerData As String
        Readonly Property ErrorLoadingData As String
        ReadOnly Property ErrorLoadingDepartments As String
        ReadOnly Property ErrorLoadingDocuments As String
        ReadOnly Property ErrorLoadingEmployees As String
        ReadOnly Property ErrorLoadingEvent As String
        ReadOnly Property ErrorLoadingEventDemands As String
        ReadOnly Property ErrorLoadingEventFunctions As String
        ReadOnly Property ErrorLoadingEvents As String
        ''' <summary>
        ''' ErrorAddingEventEditor and ErrorAddingEventEditors are independent members, so the
        ''' plural is not derived from the singular. A caller must choose the one that matches how
        ''' many editors it tried to add, and each implementation must supply both texts.
        ''' </summary>
        ReadOnly Property ErrorAddingEventEditor As String
        ReadOnly Property ErrorAddingEventEditors As String
        ReadOnly Property ErrorLoadingEventMembers As String
        ReadOnly Property ErrorLoadingFileData As String
        ReadOnly Property ErrorLoadingFilters As String
        ReadOnly Property ErrorLoadingLorvatorAccounts As String
        ReadOnly Property ErrorLoadingGroups As String
        ReadOnly Property ErrorLoadingInfoboard As String
        ReadOnly Property ErrorLoadingMeetings As String
        ReadOnly Property ErrorLoadingMeetingData As String
        ReadOnly Property ErrorLoadingMetadata As String
        ReadOnly Property ErrorLoadingMails As String
        ReadOnly Property ErrorLoadingMailServers As String
        ReadOnly Property ErrorLoadingOutlookFolders As String
        ReadOnly Property ErrorLoadingMoneyAccounts As String
        ''' <summary>
        ''' Singular and plural loading errors come as separate members here and elsewhere in the
        ''' block, as with ErrorLoadingPlan and ErrorLoadingPlans. Nothing links a pair, so a text
        ''' corrected in one member stays unchanged in its counterpart.
        ''' </summary>
        ReadOnly Property ErrorLoadingNote As String
        ReadOnly Property ErrorLoadingNotes As String
        ReadOnly Property ErrorLoadingPlan As String
        ReadOnly Property ErrorLoadingPlans As String
        ReadOnly Property ErrorLoadingProjectLinks As String
        ReadOnly Property ErrorLoadingFolders As String
        ReadOnly Property ErrorLoadingShift As String
        ReadOnly Property ErrorLoadingStates As String
        ReadOnly Property ErrorLoadingStickers As String
        ReadOnly Property ErrorLoadingTaskData As String
        ReadOnly Property ErrorLoadingTaskContext As String
        ReadOnly Property ErrorLoadingTaskTemplates As String
        ReadOnly Property ErrorLoadingTypes As String
        ReadOnly Property ErrorLoadingEmployment As String
        ReadOnly Property ErrorLoadingFeeds As String
        ReadOnly Property ErrorLoadingPins As String
        ReadOnly Property ErrorLoadingParticipants As String
        ReadOnly Property ErrorLoadingPinToTyps As String
        ReadOnly Property ErrorLoadingPrios As String
        ReadOnly Property ErrorLoadingStampingModel As String
        ReadOnly Property ErrorLoadingTemplateFolders As String
        ReadOnly Property ErrorLoadingTemplate As String
        ReadOnly Property ErrorLoadingTeam As String
        ReadOnly Property ErrorLoadingTemplates As String
        ReadOnly Property ErrorLoadingBucketSets As String
        ReadOnly Property ErrorLoadingBuckets As String
        ReadOnly Property ErrorLoadingMyDayAppointments As String
        ReadOnly Property ErrorLoadingProtocols As String
        ReadOnly Property ErrorLoadingReminder As String
        ReadOnly Property ErrorLoadingRights As String
        ReadOnly Property ErrorLoadingReservation As String
        ReadOnly Property ErrorLoadingReservations As String
        ReadOnly Property ErrorLoadingRoomConditions As String
        ReadOnly Property ErrorLoadingRooms As String
        ReadOnly Property ErrorLoadingSeatingPlans As String
        ReadOnly Property ErrorLoadingSettings As String
        ReadOnly Property ErrorLoadingSprints As String
        ReadOnly Property ErrorLoadingNotifications As String
        ReadOnly Property ErrorLoadingSimpleLists As String
        ReadOnly Property ErrorLoadingSimpleListItems As String
        ReadOnly Property ErrorLoadingTimeAccountSaldo As String
        ReadOnly Property ErrorLoadingAbsences As String
        ReadOnly Property ErrorLoadingAddress As String
        ReadOnly Property ErrorLoadingAssignments As String
        ReadOnly Property ErrorLoadingUserSettings As String
        ReadOnly Property ErrorLoadingBusinesses As String
        ReadOnly Property ErrorLoadingTimes As String
        ReadOnly Property ErrorLoadingTaskActions As String
        ReadOnly Property ErrorLoadingServiceTripData As String
        ReadOnly Property ErrorLoadingServiceTrips As String
        ReadOnly Property ErrorLoadingSmartViews As String
        ReadOnly Property ErrorLoadingLocations As String
        ReadOnly Property ErrorLoadingLinks As String
        ReadOnly Property ErrorLoadingTreeLists As String
        ReadOnly Property ErrorLoadingViews As String
        ReadOnly Property ErrorLoadingWishes As String
        ReadOnly Property ErrorLoadingWishtypes As String
        ReadOnly Property ErrorLoadingWorktimes As String
        ReadOnly Property ErrorLoadingVersionInfo As String
        ReadOnly Property ErrorLoadingConfiguration As String
        ReadOnly Property ErrorLoadingVisibilities As String
        ReadOnly Property ErrorLoadingSummary As String
        ReadOnly Property ErrorLoadingEnvironment As String
        ReadOnly Property ErrorLoadingTickets As String
        ReadOnly Property ErrorLoadingView As String
        ReadOnly Property ErrorLoadingTags As String
        ''' <summary>
        ''' This member has a counterpart, ReportProgressSearchingEmploymentsByPlan, in the progress
        ''' texts at the end of the interface. The two are unrelated members, so changing one
        ''' wording leaves the other as it was.
        ''' </summary>
        ReadOnly Property ErrorSearchingEmploymentsByPlan As String
        ReadOnly Property ErrorLoadingUseRequests As String
        ReadOnly Property ErrorLoadingPosts As String
        ReadOnly Property ErrorReceivingNewMails As String
        ReadOnly Property ErrorLoadingRoadmaps As String
        ReadOnly Property ErrorLoadingGoals As String
        ReadOnly Property ErrorLoadingUserStory As String
        ReadOnly Property ErrorLoadingChapter As String
        ReadOnly Property ErrorLoadingScoreTypes As String
        ReadOnly Property ErrorLoadingScoreCards As String
        ReadOnly Property ErrorRestoringLayout As String
        ReadOnly Property ErrorRunningSetup As String
        ReadOnly Property ErrorSavingBookingData As String
        ReadOnly Property ErrorSavingBuckets As String
        ReadOnly Property ErrorSavingData As String
        ReadOnly Property ErrorSavingDocuments As String
        ReadOnly Property ErrorSavingNotes As String
        ReadOnly Property ErrorSavingPin As String
        ReadOnly Property ErrorSavingPlans As String
        ReadOnly Property ErrorSavingProjects As String
        ReadOnly Property ErrorSavingSimpleList As String
        ReadOnly Property ErrorSavingTaskState As String
        ReadOnly Property ErrorSavingTemplate As String
        ReadOnly Property ErrorSavingUserSettings As String
        ReadOnly Property ErrorSavingReminding As String
        ReadOnly Property ErrorSavingEnvironment As String
        ReadOnly Property ErrorSavingView As String
        ReadOnly Property ErrorSearchingCity As String
        ReadOnly Property ErrorSearchingCustomers As String
        ReadOnly Property ErrorSettingFeedOnHold As String
        ReadOnly Property ErrorSettingState As String
        ReadOnly Property ErrorSettingTimescale As String
        ReadOnly Property ErrorShowingFile As String
        ReadOnly Property ErrorSettingTaskState As String
        ReadOnly Property ErrorAddingDocument As String
        ReadOnly Property ErrorWhileFileCopyProcess As String
        ReadOnly Property ErrorAddingParticipant As String
        ReadOnly Property ErrorAddingWorktime As String
        ReadOnly Property ErrorCreatingEnvironment As String
        ReadOnly Property ErrorDeletingPin As String
        ReadOnly Property ErrorDeletingBucketSet As String
        ReadOnly Property ErrorDeletingBucket As String
        Readonly Property ErrorDeletingContact As String
        Readonly Property ErrorDeletingAddress As String
        ReadOnly Property ErrorDeletingDocument As String
        ReadOnly Property ErrorDeletingBreak As String
        ReadOnly Property ErrorDeletingTime As String
        ReadOnly Property ErrorDeletingParticipant As String
        ReadOnly Property ErrorDeletingAgendaTop As String
        ReadOnly Property ErrorDeletingTask As String
        ReadOnly Property ErrorDeletingWorktime As String
        ReadOnly Property ErrorAddingAgendaTop As String
        ''' <summary>
        ''' ErrorEditPin and ErrorEditTask use Edit rather than the Editing form of most neighbours,
        ''' and no alias exists. A caller must write these exact names, apart from case.
        ''' </summary>
        ReadOnly Property ErrorEditPin As String
        ReadOnly Property ErrorEditTask As String
        ReadOnly Property ErrorDuplicatingMeeting As String
        ReadOnly Property ErrorDuplicatingTask As String
        ReadOnly Property ErrorAdaptingPerformances As String
        ''' <summary>
        ''' ErrorExecuteCommand takes no argument, so the text cannot name the command that failed.
        ''' A caller that needs the name must put it together outside this service.
        ''' </summary>
        ReadOnly Property ErrorExecuteCommand As String
        ''' <summary>
        ''' A parameterized property is called like a function, for example ErrorHasNoLeader(False).
        ''' The default True is compiled into callers, so changing it only affects them once they
        ''' are rebuilt.
        ''' </summary>
        ReadOnly Property ErrorHasNoLeader(Optional autoAssigned As Boolean = True) As String
        ''' <summary>
        ''' Renaming ErrorBucketLinkAlreadyExist to another spelling, for example adding a final s,
        ''' is a breaking change for every caller and every implementer at once. A change of case
        ''' alone breaks nothing.
        ''' </summary>
        ReadOnly Property ErrorBucketLinkAlreadyExist As String
        ReadOnly Property ErrorBucketDoubleSort As String
        ReadOnly Property ErrorMovingTask As String
        ReadOnly Property ErrorSendMail As String
        ReadOnly Property ErrorOpenPinLink As String
        ReadOnly Property ErrorStampingWorktime As String
        ReadOnly Property ErrorSetEmploymentUseRequestVote As String
        ''' <summary>
        ''' IsNotSet and IsSet are two members rather than one property taking a Boolean. A caller
        ''' holding a flag has to pick one itself, for example If(flag, service.IsSet,
        ''' service.IsNotSet).
        ''' </summary>
        ReadOnly Property IsNotSet As String
        ReadOnly Property IsSet As String
        ''' <summary>
        ''' fileName defaults to Nothing, so a call without a name is legal and still expects a text
        ''' back.
        ''' </summary>
        ReadOnly Property ErrorLoadingDocumentFile(Optional fileName As String = Nothing) As String

        ''' <summary>
        ''' Among the New texts, only NewMeetingFeed and NewMeetingFeedText take arguments.
        ''' </summary>
        ReadOnly Property MainAddress As String
        ReadOnly Property NewAddress As String
        ReadOnly Property NewAgendaTop As String
        ReadOnly Property NewComponent As String
        ReadOnly Property NewEvent As String
        ReadOnly Property NewFeed As String
        ReadOnly Property NewEventFunction As String
        ReadOnly Property NewPin As String
        ReadOnly Property NewProtocol As String
        ReadOnly Property NewBucket As String
        ReadOnly Property NewBucketSet As String
        ReadOnly Property NewDiagram As String
        ReadOnly Property NewSimpleList As String
        ReadOnly Property NewSimpleListItem As String
        ReadOnly Property NewCustomerProject As String
        ReadOnly Property NewMarker As String
        ReadOnly Property NewNote As String
        ReadOnly Property NewSeatingPlan As String
        ReadOnly Property NewServiceTrip As String
        ReadOnly Property NewTask As String
        ReadOnly Property NewTeam As String
        ReadOnly Property NewType As String
        ReadOnly Property NewMeeting As String
        ReadOnly Property NewTreeList As String
        ReadOnly Property NewTreeListItem As String
        ReadOnly Property NewReservation As String
        ReadOnly Property NewContact As String
        ''' <summary>
        ''' ContactValuePreset sits among the New texts but lacks the New prefix, so a search on
        ''' that prefix skips it. Like its neighbours, it takes no argument.
        ''' </summary>
        ReadOnly Property ContactValuePreset As String
        ReadOnly Property NewVersion As String
        ''' <summary>
        ''' Callers who pass this as a named argument must use the spelling meetingTitel.
        ''' </summary>
        ReadOnly Property NewMeetingFeed(meetingTitel As String) As String
        ''' <summary>
        ''' startDate and endDate are both Date, so swapping them compiles and silently reverses the
        ''' range.
        ''' </summary>
        ReadOnly Property NewMeetingFeedText(startDate As Date, endDate As Date, city As String) As String
        ReadOnly Property NewDocument As String
        ReadOnly Property NewView As String
        ReadOnly Property NewMailServer As String
        ReadOnly Property NewFolder As String
        ReadOnly Property NewState As String
        ReadOnly Property NewGroup As String
        ReadOnly Property NewCategory As String
        ReadOnly Property NewAction As String
        ReadOnly Property NewRoadmap As String
        ReadOnly Property NewGoal As String
        ReadOnly Property NewUserStory As String
        ReadOnly Property NewChapter As String
        ReadOnly Property NewScoreType As String
        ReadOnly Property NewScoreCard As String
        ReadOnly Property NoAccessTokenCreated As String
        ''' <summary>
        ''' The message and the title of the unsaved data prompt are separate members. An
        ''' implementation has to return both, and a caller that shows only one still compiles.
        ''' </summary>
        ReadOnly Property SaveUnsavedDataMessage As String
        ReadOnly Property SaveUnsavedDataTitle As String

        ''' <summary>
        ''' Both names are String, with the previous one first, so swapped arguments compile and
        ''' invert the text.
        ''' </summary>
        ReadOnly Property TaskHistoryEditorChangedText(prevEditorName As String, newEditorName As String) As String
        ''' <summary>
        ''' The same order rule applies here, with prevStateName first. For example, a change from
        ''' Open to Done is passed as ("Open", "Done"). The reversed call compiles just as well and
        ''' states the change backwards.
        ''' </summary>
        ReadOnly Property TaskHistoryStateChangedText(prevStateName As String, newStateName As String) As String
        ''' <summary>
        ''' All three parameters are String. The item name comes first, then the previous state and
        ''' then the new state.
        ''' </summary>
        ReadOnly Property TaskHistorySimpleListStateChangedText(simpleListItemName As String, prevStateName As String, newStateName As String) As String
        ''' <summary>
        ''' The signature sets no minimum, so names may hold any number of entries, including none.
        ''' </summary>
        ReadOnly Property FollowingDocumentsCouldNotBeSaved(names As IEnumerable(Of String)) As String
        ''' <summary>
        ''' Any NotificationLinkTyp value can be passed, including values added to the enum later.
        ''' </summary>
        Readonly Property NotificationCheckItemText(notificationTyp As HumanResourcesEnums.NotificationLinkTyp) As String

        ''' <summary>
        ''' The No…Assigned texts take no arguments, so the item that lacks an assignment cannot be
        ''' named inside the text. Any name has to be added by the caller around the returned
        ''' string.
        ''' </summary>
        Readonly Property NoCustomerAssigned As String
        Readonly Property NoCustomerProjectAssigned As String
        Readonly Property NoEventAssigned As String
        Readonly Property NoMeetingAssigned As String
        Readonly Property NoTaskAssigned As String
        ReadOnly Property NoAddressLongName As String
        ReadOnly Property NoCategoryLongName As String
        ReadOnly Property NoLorvatorAccount As String
        ReadOnly Property NoGroupLongName As String
        ReadOnly Property NoStateLongName As String
        ReadOnly Property NoTypeLongName As String
        ReadOnly Property NoEmploymentLongName As String
        ReadOnly Property NoProjectWithThisFilterdefinition As String
        ReadOnly Property NoFolder As String
        ReadOnly Property NoContext As String
        ReadOnly Property InvalidFolderSelected As String
        ''' <summary>
        ''' LoadingSmartViews, LoadingTasks and LoadingLinks are separate from the ReportProgress
        ''' texts further down. LoadingTasks and ReportProgressLoadingTasks can therefore return
        ''' different wording, and neither follows a change made to the other.
        ''' </summary>
        ReadOnly Property LoadingSmartViews As String
        ReadOnly Property LoadingTasks As String
        ReadOnly Property LoadingLinks As String
        ''' <summary>
        ''' ErrorRecalculatingSettlements, ErrorChangingTimes, ErrorLoggingIn and
        ''' ErrorLoadingAnswers further down sit outside the main Error block. A search on the Error
        ''' prefix finds them, but reading only that block misses them.
        ''' </summary>
        ReadOnly Property ErrorRecalculatingSettlements As String
        ReadOnly Property ErrorChangingTimes As String
        ReadOnly Property ErrorLoggingIn As String
        ReadOnly Property NotAssigned As String
        ReadOnly Property NotOrWrongAssigned As String
        ReadOnly Property NotAssignedTaskProject As String
        ReadOnly Property NotAvailable As String
        ReadOnly Property NotSelected As String
        ReadOnly Property ErrorLoadingAnswers As String
        ''' <summary>
        ''' None and NoneNeutral are distinct members with no parameter that picks between them. A
        ''' caller chooses one by name, and each implementation must fill in both.
        ''' </summary>
        ReadOnly Property None As String
        ReadOnly Property NoneNeutral As String
        ReadOnly Property Vacations As String
        ReadOnly Property SelectEmployment As String
        ''' <summary>
        ''' PrintError ends with Error instead of starting with it, so a search on the Error prefix
        ''' does not find it when error texts are reviewed together.
        ''' </summary>
        ReadOnly Property PrintError As String
        Readonly Property Plan As String
        ReadOnly Property ErrorMergingDocument As String
        ReadOnly Property AddressIncorrect As String
        ReadOnly Property ReportPortfolio As String
        ReadOnly Property UserEmploymentPlaceholder As String
        Readonly Property CantAddDocumentBecauseNoBasefoldersAvailable As String
        Readonly Property StateChangedTo As String
        ReadOnly Property PhysicalConnection As String
        ReadOnly Property DbAccess As String
        ReadOnly Property ServerNotFound As String
        ReadOnly Property ErrorReadingServiceBrokerState As String

        ''' <summary>
        ''' Most units come in singular and plural pairs from Minute to Months. NoTime, Timespan and
        ''' Year have no counterpart.
        ''' </summary>
        ReadOnly Property NoTime As String
        ''' <summary>
        ''' Nothing in this interface chooses between the singular and plural members. A caller that
        ''' formats a count must pick Minute or Minutes itself, and the same applies to the other
        ''' pairs below.
        ''' </summary>
        ReadOnly Property Minute As String
        ReadOnly Property Minutes As String
        ReadOnly Property Hour As String
        ReadOnly Property Hours As String
        ReadOnly Property Day As String
        ReadOnly Property Days As String
        ReadOnly Property Week As String
        ReadOnly Property Weeks As String
        ReadOnly Property Month As String
        ReadOnly Property Months As String
        ReadOnly Property Timespan As String
        ReadOnly Property Year As String
        ''' <summary>
        ''' Declared as a Function taking an Integer, unlike the neighbouring properties. No range
        ''' is stated for week.
        ''' </summary>
        Function GetCalendarWeek(week As Integer) As String
        ''' <summary>
        ''' The title and the body of each confirmation are declared as separate members, as are
        ''' RemoveEmploymentTitle and RemoveEmploymentText. A caller fetches both and combines them,
        ''' and an implementation must provide each one.
        ''' </summary>
        ReadOnly Property DeleteEventSubFunctionsTitle As String
        ReadOnly Property DeleteEventSubFunctions As String
        ReadOnly Property ErrorSettingContactAsDefault As String
        ReadOnly Property ErrorSettingAddressAsDefault As String
        ReadOnly Property RemoveEmploymentTitle As String
        ReadOnly Property RemoveEmploymentText As String

        ''' <summary>
        ''' The ReportProgress texts take no arguments, so counts or percentages cannot be passed
        ''' through them.
        ''' </summary>
        ReadOnly Property ReportProgressLoadingRights As String
        ReadOnly Property ReportProgressLoadingTasks As String
        ReadOnly Property ReportProgressLoadingMeetings As String
        ReadOnly Property ReportProgressLoadingMeetingData As String
        ReadOnly Property ReportProgressLoadingMeetingAlternatives As String
        ReadOnly Property ReportProgressLoadingMeetingAlternativeVotings As String
        ReadOnly Property ReportProgressLoadingFeeds As String
        ReadOnly Property ReportProgressLoadingMyDay As String
        ReadOnly Property ReportProgressLoadingMyDayTasks As String
        ReadOnly Property ReportProgressLoadingMyDayAppointments As String
        ReadOnly Property ReportProgressLoadingStartpage As String
        ReadOnly Property ReportProgressLoadingMetadata As String
        ReadOnly Property ReportProgressLoadingNotes As String
        ReadOnly Property ReportProgressLoadingDocuments As String
        ReadOnly Property ReportProgressLoadingLists As String
        ReadOnly Property ReportProgressLoadingMyData As String
        ReadOnly Property ReportProgressLoadingMyTimes As String
        ReadOnly Property ReportProgressLoadingMyVacations As String
        ReadOnly Property ReportProgressLoadingBookings As String
        ReadOnly Property ReportProgressLoadingTaskActions As String
        ReadOnly Property ReportProgressLoadingFolders As String
        ''' <summary>
        ''' Every ReportProgress member except ReportProgressCreatingFile and
        ''' ReportProgressSearchingEmploymentsByPlan describes a loading step. All of them are
        ''' parameterless, so they compile the same whichever phrasing they use.
        ''' </summary>
        ReadOnly Property ReportProgressCreatingFile As String
        ReadOnly Property ReportProgressLoadingTags As String
        ReadOnly Property ReportProgressLoadingRoadmaps As String
        ReadOnly Property ReportProgressLoadingGoals As String
        ReadOnly Property ReportProgressLoadingMails As String
        ReadOnly Property ReportProgressLoadingMailServers As String
        ReadOnly Property ReportProgressLoadingTickets As String
        ReadOnly Property ReportProgressSearchingEmploymentsByPlan As String
        ''' <summary>
        ''' DayInfos, Value, Note and Employment are short general labels. Note is not tied to
        ''' NewNote or ErrorLoadingNote, and each of them is its own member with its own text.
        ''' </summary>
        ReadOnly Property DayInfos As String
        ReadOnly Property Value As String
        ReadOnly Property Note As String
        ReadOnly Property Employment As String
        ''' <summary>
        ''' ErrorLoadingPeriodEndClosings is declared at the end, away from the other ErrorLoading
        ''' members. Like them it takes no argument.
        ''' </summary>
        ReadOnly Property ErrorLoadingPeriodEndClosings As String
        ''' <summary>
        ''' batchName is required with no Optional default, so every call must pass a value. Because
        ''' String is a reference type, passing Nothing still compiles, and what text comes back in
        ''' that case is left to the implementation.
        ''' </summary>
        ReadOnly Property BookingHasBeenNullified(batchName As String) As String
    End Interface
End Namespace
