' Declares the report export targets, the unit of work bundling the repositories reports read, and
' the group availability levels.
Imports Models.Documents
Imports Models.Common
Imports Models.TreeLists
Imports Models.Assignment

Namespace Reports
    Public Enum ExportProviderTyp
        Preview
        Pdf
        CustomPrinter
    End Enum

    Public Interface IReportsUnitOfWork
        ReadOnly Property Companies As ICompaniesRepository
        ReadOnly Property Businesses As IBusinessesRepository
        ReadOnly Property Departments As IDepartmentsRepository
        ReadOnly Property Views As IViewsRepository
        ReadOnly Property Settings As ISettingsRepository
        ReadOnly Property Documents As IAttachmentsRepository
        ReadOnly Property TreeLists As ITreeListRepository
    End Interface

    ''' <summary>
    ''' AnyGroup is -1 and the rest count up from 0, so IntermediateGroup1 is 0, IntermediateGroup2
    ''' is 1, DetailHeader is 2 and DetailGroup is 3.
    ''' </summary>
    Public Enum GroupAvailability
        AnyGroup = -1
        IntermediateGroup1
        IntermediateGroup2
        DetailHeader
        DetailGroup
    End Enum


End Namespace
