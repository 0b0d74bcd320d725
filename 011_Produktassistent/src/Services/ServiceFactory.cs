/*
 * Hands out the services the view models request. The options and notification services are
 * static, so every factory instance shares one of each. The exception handler, localization,
 * enum-name and logging services are created anew on each call. The environment, filter, grouping,
 * loading-notification, lazy-loading and dispatcher getters return null, so callers have to check
 * for null, as CustomerInformationViewModel does.
 */
using ViewModels.Grouping;
using ViewModels.Services;
using ViewModels.Services.Logging;
using ViewModels.Services.ProductAssistant;

namespace Produktassistent.Services
{
    public class ServiceFactory : IProductAssistantServices
    {
        private static OptionsService options = new OptionsService();
        private static NotificationService notifications = new NotificationService();

        public IOptionsService Options => options;

        public IUserNotificationService NotificationService => notifications;

        public IEnumNamesService GetEnumNamesService()
        {
            return new GermanEnumNamesService();
        }

        public IEnvironmentInfoProvider GetEnvironmentProvider()
        {
            return null;
        }

        public IExceptionHandler GetExceptionHandler()
        {
            // The handler holds no state, so a fresh instance per call behaves the same as a
            // shared one.
            return new MessageBoxExceptionHandler();
        }

        public IFilterResolver GetFilterResolver()
        {
            return null;
        }

        public IGroupServiceFactory GetGroupingServiceFactory()
        {
            return null;
        }

        public ILoadingNotificationService GetLoadingNotificationService()
        {
            return null;
        }

        public IViewModelStringsService GetLocalizationService()
        {
            return new GermanStringsService();
        }

        public ILazyLoadingService GetLazyLoadingService()
        {
            return null;
        }

        public ILoggingService GetLoggingService()
        {
            return new LoggingService();
        }

        public IDispatcher GetDispatcher()
        {
            return null;
        }
    }
}
