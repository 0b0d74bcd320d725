' Bundles the five repositories that target-difference analysis reads: businesses, the differences
' themselves, thresholds, views and the years lookup.
Namespace Analysis.TargetDifference
    Public Interface ITargetDifferenceUnitOfWork
        ReadOnly Property Businesses As Assignment.IBusinessesRepository
        ReadOnly Property TargetDifferences As ITargetDifferenceRepository
        ReadOnly Property Thresholds As IThresholdsRepository
        ReadOnly Property Views As Common.IViewsRepository
        ReadOnly Property Years As IYearsWithMovingDataRepository
    End Interface
End Namespace
