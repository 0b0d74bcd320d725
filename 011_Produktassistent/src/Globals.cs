/*
 * Holds shared static state: access token, customer settings and application settings, null until
 * assigned.
 */
using Produktassistent.Settings;

namespace Produktassistent
{
  public static class Globals
  {
    #region fields

    public static string AccessToken;
    public static CustomerInformation CustomerSettings;
    public static Produktassistent.Settings.Settings Settings;

    #endregion
  }
}
