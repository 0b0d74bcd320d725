/*
 * Creates a new web API data client on each call, so Globals.Settings must be assigned first.
 */
using CongaSupportDataClients;
using CongaSupportDataClients.WebApi;

namespace Produktassistent.Factories
{
  public class DataClientFactory
  {
    #region methods

    public static IDataClient GetClient()
    {
      return new WebApiClient(Globals.Settings.ApiBaseUrl);
    }

    #endregion
  }
}
