' Assigns fixed integer keys to three levels named page, group and bar item, and lists the object
' kinds a link can target. Pages run 1 to 17, and each group key carries its page number in the
' thousands. Bar items run as one flat sequence from 100000. The three ranges therefore never
' overlap, and a bare integer shows which enum it came from. The first three enums set every value
' explicitly, while ObjectLink relies on implicit numbering.
Namespace Common
    ''' <summary>
    ''' Values start at 1, so no member is 0, which is the value a PageKeyEnum variable holds before
    ''' assignment.
    ''' </summary>
    Public Enum PageKeyEnum
        Start = 1
        Employees = 2
        Planning = 3
        WorkingTimes = 4
        Documents = 5
        Clients = 6
        Messages = 7
        Reporting = 8
        Extras = 9
        Administration = 10
        ElectronicDataInterchange = 11
        View = 12
        Filter = 13
        QuestionMark = 14
        NewFeatures = 15
        CashBook = 16
        ''' <summary>
        ''' Events, at 17, is the highest page, and its only group is GroupKeyEnum.Events = 17000.
        ''' </summary>
        Events = 17
    End Enum

    ''' <summary>
    ''' A group key is the page number times 1000 plus the group's zero-based position within that
    ''' page: PlanningViews = 3 × 1000 + 1 = 3001 under PageKeyEnum.Planning = 3. Integer division
    ''' by 1000 therefore gives back the page. A new group keeps that property only if it takes the
    ''' next free number in its page's block.
    ''' </summary>
    Public Enum GroupKeyEnum
        ''' <summary>
        ''' Start is page 1, so its groups run from 1000 to 1005.
        ''' </summary>
        StartHome = 1000
        StartStaff = 1001
        StartPlanning = 1002
        StartWorkingTimes = 1003
        StartOther = 1004
        StartExtras = 1005

        EmployeesAdministration = 2000
        EmployeesAssignments = 2001
        EmployeesTimesAbsent = 2002
        EmployeesBorrowings = 2003
        EmployeesMessages = 2004
        EmployeesDevelopment = 2005
        EmployeesExtras = 2006

        PlanningTargets = 3000
        PlanningViews = 3001
        PlanningAddAssignments = 3002
        PlanningAdministrateDemandsTemplates = 3003
        PlanningCollectingFunctions = 3004
        PlanningQuickPrint = 3005

        WorkingTimesOverview = 4000
        WorkingTimesTimeInput = 4001
        WorkingTimesTimeAccounts = 4002

        ''' <summary>
        ''' A page with one group uses only position 0, as Documents does with 5 × 1000 = 5000.
        ''' </summary>
        DocumentsSmartDocx = 5000

        ClientsClients = 6000
        ClientsReservations = 6001
        ClientsEvents = 6002
        ClientsReporting = 6003

        MessagesOther = 7000

        ReportingOther = 8000
        ReportingEmployees = 8001
        ReportingSales = 8002

        ExtrasTasks = 9000

        ''' <summary>
        ''' Two-digit pages follow the same rule: AdministrationTimeLogging = 10 × 1000 + 1 = 10001.
        ''' </summary>
        AdministrationOrganizationData = 10000
        AdministrationTimeLogging = 10001
        AdministrationWindowPositions = 10002
        AdministrationPlanningBase = 10003

        ''' <summary>
        ''' ElectronicDataInterchange is page 11, so its three groups are 11000 to 11002.
        ''' </summary>
        ElectronicDataInterchangeLorvator = 11000
        ElectronicDataInterchangeImport = 11001
        ElectronicDataInterchangeExport = 11002

        ViewInfoDiagrams = 12000
        ViewEmployeeInformation = 12001
        ViewOther = 12002
        ViewOptions = 12003

        FilterEmployee = 13000

        QuestionMarkInfo = 14000

        NewFeaturesOther = 15000

        CashBookCashBook = 16000
        CashBookReporting = 16001

        ''' <summary>
        ''' Shares its name with PageKeyEnum.Events but is a separate member with value 17000, not
        ''' 17.
        ''' </summary>
        Events = 17000


    End Enum

    ''' <summary>
    ''' Bar item keys do not encode a page or group. They rise by one per member from 100000 to
    ''' 100197 in declaration order, so a new item continues at 100198. Nothing in the number links
    ''' an item to the group that shows it.
    ''' </summary>
    Public Enum BarItemKeyEnum
        ''' <summary>
        ''' StartPage fixes the base, so an item's value minus 100000 is its zero-based position in
        ''' this list; for example, Tasks is position 12 at 100012.
        ''' </summary>
        StartPage = 100000
        EmployeeData = 100001
        NewEmployee = 100002
        AbsentTimesOverview = 100003
        ''' <summary>
        ''' Same name as PageKeyEnum.Planning, but the value is 100004 instead of 3; the enum type
        ''' decides which is meant.
        ''' </summary>
        Planning = 100004
        AttendanceList = 100005
        MonthlyTimes = 100006
        UnclearAssignments = 100007
        Printing = 100008
        OperationsDiary = 100009
        YearChange = 100010
        MeetingCenter = 100011
        Tasks = 100012
        CashBook = 100013
        LoginCodeTest = 100014
        BatchAllocations = 100015
        PersonnelRecords = 100016
        BookOfRequests = 100017
        BookOfRequestsOverview = 100018
        AssignmentsOfDayOfWeek = 100019
        EmployeePlansOverview = 100020
        TimeAccounts = 100021
        SetTargetTimes = 100022
        DeleteTargetTimes = 100023
        YearlyTimesAbsent = 100024
        TimesAbsentOverview = 100025
        TimesAbsentTeamPlanning = 100026
        HolidayTransfer = 100027
        Borrowing = 100028
        EmployeesMessages = 100029
        Vacancies = 100030
        ApplicantsOverview = 100031
        Applications = 100032
        Questionaire = 100033
        EditQuestionaire = 100034
        Forecasts = 100035
        GenerateForecasts = 100036
        ShiftingPlan = 100037
        ''' <summary>
        ''' Obsolete members keep their explicit numbers, so 100038, 100039 and 100051 stay occupied
        ''' and the run of values has no gap. Code that still names them compiles with a warning.
        ''' </summary>
        <Obsolete> ViewColumns = 100038
        <Obsolete> ViewOptions = 100039
        DefaultDemand = 100040
        DemandTemplates = 100041
        CopyDaysOrWeeks = 100042
        AddAssignmentManual = 100043
        AdministrateDefaultDemands = 100044
        AdministrateDemandTemplates = 100045
        PublishPlans = 100046
        DeletePlanTimeSpan = 100047
        SendPlanOfAssignments = 100048
        PlanningViews = 100049
        QuickPrintoutGallery = 100050
        <Obsolete> Views = 100051
        TimesTransferFromPlans = 100052
        ManualTimesInput = 100053
        BatchEditingTimes = 100054
        TimeAccountsBatchCompensation = 100055
        EditSmartDocx = 100056
        ClientsList = 100057
        ClientsBase = 100058
        ClientsProjects = 100059
        ProcessList = 100060
        NewProcess = 100061
        ProcessArticles = 100062
        Reservations = 100063
        ReservationTypes = 100064
        ReservationObjects = 100065
        ObjectPlans = 100066
        EventRequests = 100067
        ContractCustomer = 100068
        ContractDevelopment = 100069
        MessagesAdministration = 100070
        ''' <summary>
        ''' The attribute's message redirects to EmployeesMessages, which is 100029, so moving a
        ''' caller over changes the key it passes from 100071 to 100029.
        ''' </summary>
        <Obsolete("Use EmployeesMessages instead.")> EmployeeMessages = 100071
        MyMessages = 100072
        InfoBoard = 100073
        PlannedActualComparison = 100074
        VariationOfTarget = 100075
        DashBoard = 100076
        BranchSums = 100077
        StatusInformation = 100078
        AssignmentReporting = 100079
        YearlyTimesAbsentInTotal = 100080
        Punctuality = 100081
        BorrowedWorkers = 100082
        AssignmentsPivot = 100083
        CapacityUtilisation = 100084
        CostCentersPivot = 100085
        Jubilees = 100086
        HoursPerWeek = 100087
        ThresholdReporting = 100088
        SalesItem = 100089
        SalesWaiter = 100090
        SalesCalendar = 100091
        TasksTemplates = 100092
        TasksBoard = 100093
        Sprints = 100094
        Administration = 100095
        CompanyBase = 100096
        Organigram = 100097
        Plausibilities = 100098
        DataRefresh = 100099
        Firms = 100100
        Branches = 100101
        TimeShifts = 100102
        TargetTimeModel = 100103
        FeaturesSkills = 100104
        ReasonsOfAbsence = 100105
        Activities = 100106
        WorkPlaces = 100107
        Departments = 100108
        CostCenters = 100109
        TimeLoggingModels = 100110
        SaveWorkspace = 100111
        LoadWorkspace = 100112
        AdministrateOpeningComparisonDays = 100113
        ImportLohnManager = 100114
        ImportRechnungen3 = 100115
        ImportRechnungen2 = 100116
        WaiterAssignment = 100117
        SalesStock = 100118
        SalesMatching = 100119
        ImportDefinitions = 100120
        ImportADDIPOS = 100121
        ExportDATEV = 100122
        ExportLexware = 100123
        ExportLohnAG = 100124
        ExportGDPdU = 100125
        ExportDefinitions = 100126
        PlanningViewStamm = 100127
        PlanningViewWorkPlace = 100128
        PlanningViewEvent = 100129
        PlanningViewEinsetzbarkeit = 100130
        PlanningViewGanttWorkplace = 100131
        PlanningViewGanttStamm = 100132
        PlanningViewCalendar = 100133
        QuickPrintoutGalleryEmployeesPortrait = 100134
        QuickPrintoutGalleryWorkweekLandscape = 100135
        QuickPrintoutGalleryEmployeesLandscape = 100136
        InfoDiagramEmployeeCompass = 100137
        InfoDiagramDailyUtilization = 100138
        InfoDiagramMonthlyUtilization = 100139
        InfoDiagramWeeklyUtilization = 100140
        InfoDiagramDailyHours = 100141
        EmployeeInformationEmployeeList = 100142
        EmployeeInformationWorkplaces = 100143
        EmployeeInformationHappenings = 100144
        EmployeeInformationActivities = 100145
        EmployeeInformationReasonsOfAbsence = 100146
        EmployeeInformationShifts = 100147
        EmployeeInformationEvents = 100148
        EmployeeInformationAssignmentData = 100149
        EmployeeInformationRemainingHours = 100150
        Calendar = 100151
        QuickAccess = 100152
        FilterEmployeeProperties = 100153
        Activation = 100154
        EnvironmentSettings = 100155
        UserSettings = 100156
        ProductsOverview = 100157
        Symbols = 100158
        ReportDesigner = 100159
        Printers = 100160
        LimitsAndWarnings = 100161
        Workflow = 100162
        PayoffModels = 100163
        Payoff = 100164
        EmployeesMap = 100165
        AllocationControl = 100166
        PersonnelRecord = 100167
        TargetFigureBudget = 100168
        CashBook6Import = 100169
        Tests = 100170
        PlanComparison = 100171
        PivotReporting = 100172
        InfoDiagramAssignmentControl = 100173
        AdministrateTargetAllocations = 100174
        OpenProcesses = 100175
        BookingTemplates = 100176
        CashbookDayReport = 100177
        EmployeeSmartDocxMails = 100178
        FeedBar = 100179
        SupportWindow = 100180
        FeedsBoard = 100181
        SupportBoard = 100182
        Solrotro = 100183
        AddAssignments = 100184
        SalesToPerformances = 100185
        InfoDiagramCapacityUtilizationControl = 100186
        EmployeesAdministration = 100187
        Rooms = 100188
        SeatingPlans = 100189
        CreateEvent = 100190
        OpenEvent = 100191
        MarvinTimesImport = 100192
        LoginCodesOverview = 100193
        MarvinTimesExport = 100194
        BusinessDashboards = 100195
        BookingAccountsList = 100196
        AbsencesOverviewAnalysis = 100197
    End Enum

    ''' <summary>
    ''' No values are given, so members take 0 through 5 in declaration order. Inserting or
    ''' reordering a member renumbers every member after it.
    ''' </summary>
    Public Enum ObjectLink
        Employment
        Customer
        CustomerProject
        ''' <summary>
        ''' Brackets let the reserved word Event serve as a member name; its implicit value is 3.
        ''' </summary>
        [Event]
        Task
        Sprint
    End Enum
End Namespace
