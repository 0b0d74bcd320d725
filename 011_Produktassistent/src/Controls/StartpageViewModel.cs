/*
 * Holds the start page's state: the customer access state and the current news list. The
 * constructor only derives a first access state from the stored customer id and contact email.
 * InitializeAsync clears the stored token, requests a new one and sets AccessState to the outcome.
 * LoadDataAsync replaces News with a freshly sorted list. Both methods run the client call on the
 * thread pool and raise BusyOperations for as long as the call runs.
 */
using CongaSupportDataClients;
using CongaSupportModels.News;
using StringMethods;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using ViewModels;
using ViewModels.Services.ProductAssistant;

namespace Produktassistent.Controls
{
    public class StartpageViewModel : ViewModelBase
    {
        private IDataClient client;
        private IOptionsService options;
        private IProductAssistantServices services;

        public StartpageViewModel(IDataClient client, IProductAssistantServices services)
        {
            this.client = client ?? throw new ArgumentNullException(nameof(client));
            this.services = services ?? throw new ArgumentNullException(nameof(services));
            options = services.Options ?? throw new ArgumentNullException(nameof(options));

            // An id of 0 or a blank email gives CustomerDataNotFilled, and anything else gives
            // NotVerified. No token is requested here.
            accessState = options.GetCustomerId() == 0 || string.IsNullOrWhiteSpace(options.GetContactEmail()) ?
                CustomerAccessStates.CustomerDataNotFilled : CustomerAccessStates.NotVerified;
        }

        public delegate void AccessStateChangedHandler();
        public enum CustomerAccessStates { CustomerDataNotFilled, NotVerified, Invalid, Valid }

        public event AccessStateChangedHandler AccessStateChanged;

        CustomerAccessStates accessState;
        public CustomerAccessStates AccessState
        {
            get => accessState;
            set
            {
                // Listeners are notified only on a real change, so setting NotVerified while it is
                // already NotVerified raises neither event.
                if (accessState != value)
                {
                    accessState = value;
                    OnPropertyChanged(nameof(AccessState));
                    AccessStateChanged?.Invoke();
                }
            }
        }

        IEnumerable<NewsEntry> news;
        public IEnumerable<NewsEntry> News
        {
            get { return news; }
            set
            {
                if (Equals(news, value)) return;
                news = value;
                OnPropertyChanged(nameof(News));
            }
        }

        public async Task InitializeAsync()
        {
            // The token is cleared first, so a failed request leaves no earlier token behind in
            // the options.
            options.AccessToken = null;
            AccessState = options.GetCustomerId() == 0 || string.IsNullOrWhiteSpace(options.GetContactEmail()) ?
                CustomerAccessStates.CustomerDataNotFilled : CustomerAccessStates.NotVerified;

            try
            {
                // The increment sits inside try and the matching decrement in finally, so the
                // counter stays balanced whether the call succeeds or throws.
                BusyOperations++;
                options.AccessToken = await Task.Run(() => client.CustomerLogin.GetCustomerToken(options.GetCustomerId(), options.GetContactEmail()));
                // A null or whitespace token counts as Invalid, and any other string counts as
                // Valid.
                AccessState = string.IsNullOrWhiteSpace(options.AccessToken) ? CustomerAccessStates.Invalid : CustomerAccessStates.Valid;
            }
            catch (Exception ex)
            {
                services.GetExceptionHandler()?.HandleException(services.GetLocalizationService()?.ErrorLoadingAccessToken, ex, nameof(InitializeAsync));
                // A thrown error sets NotVerified, not Invalid, so failing to reach the service
                // stays apart from a rejected login.
                AccessState = CustomerAccessStates.NotVerified;
            }
            finally
            {
                BusyOperations--;
            }
        }

        public async Task LoadDataAsync()
        {
            try
            {
                BusyOperations++;
                News = await Task.Run(() => GetNews());
            }
            catch (Exception ex)
            {
                // On failure, News keeps its previous value.
                services.GetExceptionHandler()?.HandleException(services.GetLocalizationService()?.ErrorLoadingData, ex, nameof(LoadDataAsync));
            }
            finally
            {
                BusyOperations--;
            }
        }

        /// <summary>
        /// Entries are sorted by VisibleFrom, newest first, with ties broken by the later
        /// VisibleUntil. ToList runs the query on the background thread.
        /// </summary>
        IEnumerable<NewsEntry> GetNews()
        {
            return client.News.GetCurrentNews()
                              .OrderByDescending(entry => entry.VisibleFrom)
                              .ThenByDescending(entry => entry.VisibleUntil)
                              .ToList();
        }
    }
}
