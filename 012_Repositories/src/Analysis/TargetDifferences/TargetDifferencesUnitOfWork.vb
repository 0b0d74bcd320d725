' Exposes five analysis repositories through the read-only properties of
' ITargetDifferenceUnitOfWork, covering businesses, target differences, thresholds, views and
' years with moving data. The constructor creates all five up front from the one context factory
' it is given, so every repository draws its database contexts from the same source.
Imports Models.Analysis
Imports Models.Analysis.TargetDifference
Imports Models.Assignment

Namespace Analysis.TargetDifferences

Public Class TargetDifferencesUnitOfWork : Implements ITargetDifferenceUnitOfWork

    ''' <summary>
    ''' These fields are assigned only in the constructor, so the properties never return Nothing
    ''' once construction succeeds.
    ''' </summary>
    Private _businesses As Assignments.BusinessesRepository
    Private _targetDifferences As TargetDifferencesRepository
    Private _thresholds As ThresholdsRepository
    Private _views As Common.ViewsRepository
    Private _years As YearsWithMovingDataRepository

    ReadOnly Property Businesses() As IBusinessesRepository Implements ITargetDifferenceUnitOfWork.Businesses
        Get
            Return _businesses
        End Get
    End Property

    ReadOnly Property TargetDifferences() As ITargetDifferenceRepository Implements ITargetDifferenceUnitOfWork.TargetDifferences
        Get
            Return _targetDifferences
        End Get
    End Property

    ReadOnly Property Thresholds() As IThresholdsRepository Implements ITargetDifferenceUnitOfWork.Thresholds
        Get
            Return _thresholds
        End Get
    End Property

    ReadOnly Property Views() As Models.Common.IViewsRepository Implements ITargetDifferenceUnitOfWork.Views
        Get
            Return _views
        End Get
    End Property

    ReadOnly Property Years() As IYearsWithMovingDataRepository Implements ITargetDifferenceUnitOfWork.Years
        Get
            Return _years
        End Get
    End Property


    Public Sub New(contextFactory as Func(Of Lorvator.DataModels.HumanResources.Entities))
        ' Checking before any repository is built means a Nothing factory fails here rather than
        ' inside one of the repository constructors.
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

        ' The same factory delegate is handed to each repository.
        _businesses = New Assignments.BusinessesRepository(contextFactory)
        _targetDifferences = New TargetDifferencesRepository(contextFactory)
        _thresholds = New ThresholdsRepository(contextFactory)
        _views = New Common.ViewsRepository(contextFactory)
        _years = New YearsWithMovingDataRepository(contextFactory)
    End Sub

End Class

End Namespace
