' A single access point for shared view-model services: enum names, environment info, exception
' handling, filters, localized strings, loading notifications, grouping, lazy loading, logging and
' dispatching.
Imports ViewModels.Grouping

Namespace Services
    Public Interface IServicesFactory
        Function GetEnumNamesService() As IEnumNamesService
        Function GetEnvironmentProvider() As IEnvironmentInfoProvider
        Function GetExceptionHandler() As IExceptionHandler
        Function GetFilterResolver() As IFilterResolver
        Function GetLocalizationService() As IViewModelStringsService
        Function GetLoadingNotificationService() As ILoadingNotificationService
        ''' <summary>
        ''' Returns a factory for grouping services, not a grouping service itself.
        ''' </summary>
        Function GetGroupingServiceFactory() As IGroupServiceFactory
        Function GetLazyLoadingService() As ILazyLoadingService
        Function GetLoggingService() As Logging.ILoggingService
        Function GetDispatcher() As IDispatcher

    End Interface
End Namespace
