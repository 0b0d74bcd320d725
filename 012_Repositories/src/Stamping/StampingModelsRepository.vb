Imports System.Data.Entity
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Stampingmodel

Namespace StampingModels
    ''' <summary>
    ''' Reads the stamping models (FST_Stempelmodelle): how stamped times and breaks are rounded and
    ''' which breaks are taken off after how long a work time.
    ''' </summary>
    Public Class StampingModelsRepository
        Implements IStampingModelsRepository

        ''' <summary>
        ''' The factory is called once per public method, and each method disposes its context
        ''' through Using, so no context is shared between calls.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            ' A missing factory fails here, at construction, rather than on the first read.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        ''' <summary>The models that are not cancelled, in their sort order.</summary>
        Public Function GetAll() As IList(Of Stampingmodel) Implements IStampingModelsRepository.GetAll
            Using context = _contextFactory()
                ' The first ToList runs the query in the database. The mapping then runs in
                ' memory, since ToStampingmodel is a .NET method that LINQ to Entities cannot
                ' translate. AsNoTracking suits entities that are only read and mapped. An empty
                ' table gives an empty list.
                Return context.FST_StempelmodelleSet.Where(Function(x) Not x.Storno).OrderBy(Function(x) x.SortId).AsNoTracking().
                    ToList().Select(AddressOf ToStampingmodel).ToList()
            End Using
        End Function

        ''' <summary>
        ''' Unlike GetAll, this does not filter on Storno, so a cancelled model is still returned,
        ''' with Deleted set to True.
        ''' </summary>
        Public Function GetStampingModel(id As Guid) As Stampingmodel Implements IStampingModelsRepository.GetStampingModel
            Using context = _contextFactory()
                Dim model = context.FST_StempelmodelleSet.AsNoTracking().FirstOrDefault(Function(x) x.StempelmodellUID = id)
                ' An unknown id gives Nothing instead of throwing.
                Return If(model Is Nothing, Nothing, ToStampingmodel(model))
            End Using
        End Function

        ''' <summary>The model the employment stamps by; Nothing for an unknown employment or model.</summary>
        Public Function GetEmploymentStampingmodel(employmentId As Guid) As Stampingmodel Implements IStampingModelsRepository.GetEmploymentStampingmodel
            Using context = _contextFactory()
                ' The inner join drops an employment whose StempelmodellUID matches no model, so
                ' that case and an unknown employment both end in Nothing.
                Dim model = (From employment In context.ADR_BeschäftigungenSet
                             Join stampingModel In context.FST_StempelmodelleSet On employment.StempelmodellUID Equals stampingModel.StempelmodellUID
                             Where employment.BeschäftigungUID = employmentId
                             Select stampingModel).AsNoTracking().FirstOrDefault()
                Return If(model Is Nothing, Nothing, ToStampingmodel(model))
            End Using
        End Function

        ''' <summary>
        ''' Each nullable rounding, break or activity mode falls back to 0 before its enum cast, so
        ''' a null column becomes the enum member with value 0. Other columns are copied as they
        ''' stand.
        ''' </summary>
        Private Shared Function ToStampingmodel(x As FST_Stempelmodelle) As Stampingmodel
            ' The four numbered tiers of work duration with hour and percent break subtraction map
            ' in order to First through Fourth.
            Return New Stampingmodel With {
                .ModelId = x.StempelmodellUID, .Id = x.StempelmodellID, .Name = x.Bezeichnung, .ShortName = x.Kürzel, .SortId = x.SortId,
                .FromRoundingMode = CType(If(x.VonZeitenRunden, 0), EVonZeitenRunden), .FromRoundingIntervall = x.VonZeitenRundenIntervall, .FromRoundingOff = x.VonZeitenAbrundenBis,
                .UntilRoundingMode = CType(If(x.BisZeitenRunden, 0), EBisZeitenRunden), .UntilRoundingIntervall = x.BisZeitenRundenIntervall, .UntilRoundingOff = x.BisZeitenAbrundenBis,
                .BreakConsideration = CType(If(x.Pausenberücksichtigung, 0), EPausenberücksichtigung), .MinimumBreak = x.Mindestpausendauer,
                .WorkplaceActivityDestiny = CType(If(x.ArbeitsplatzTätigkeitsbestimmung, 0), EArbeitsplatzTätigkeitsbestimmung),
                .FromBreakRoundingMode = CType(If(x.VonPausenRunden, 0), EPausenRunden), .FromBreakRoundingIntervall = x.VonPausenRundenIntervall, .FromBreakRoundingOff = x.VonPausenAbrundenBis,
                .UntilBreakRoundingMode = CType(If(x.BisPausenRunden, 0), EPausenRunden), .UntilBreakRoundingIntervall = x.BisPausenRundenIntervall, .UntilBreakRoundingOff = x.BisPausenAbrundenBis,
                .FirstWorktimeDuration = x.AbArbeitsdauer1, .FirstHourBreakSubtraction = x.StundenPauseAbziehen1, .FirstPercentBreakSubtraction = x.ProzentPauseAbziehen1,
                .SecondWorktimeDuration = x.AbArbeitsdauer2, .SecondHourBreakSubtraction = x.StundenPauseAbziehen2, .SecondPercentBreakSubtraction = x.ProzentPauseAbziehen2,
                .ThirdWorktimeDuration = x.AbArbeitsdauer3, .ThirdHourBreakSubtraction = x.StundenPauseAbziehen3, .ThirdPercentBreakSubtraction = x.ProzentPauseAbziehen3,
                .FourthWorktimeDuration = x.AbArbeitsdauer4, .FourthHourBreakSubtraction = x.StundenPauseAbziehen4, .FourthPercentBreakSubtraction = x.ProzentPauseAbziehen4,
                .Deleted = x.Storno}
        End Function
    End Class
End Namespace
