/*
 * Passes application-wide values held in Globals through the options interface. The access token
 * reads and writes Globals directly. Missing customer settings yield a null email and customer id
 * 0.
 */
using ViewModels.Services.ProductAssistant;

namespace Produktassistent.Services
{
    public class OptionsService : IOptionsService
    {
        public string AccessToken { get => Globals.AccessToken; set => Globals.AccessToken = value; }

        public string GetContactEmail()
        {
            return Globals.CustomerSettings?.UserEmail;
        }

        public int GetCustomerId()
        {
            return Globals.CustomerSettings?.CustomerId ?? 0;
        }

        public string GetDownloadsFolder()
        {
            return Globals.Settings.DownloadsFolder;
        }
    }
}
