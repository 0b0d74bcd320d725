/*
 * Holds the admin account credentials and two run-as flags that Settings carries under its Admin
 * property.
 */
namespace Produktassistent.Settings
{
    public class AdminOptions
    {
        public string Username { get; set; }
        public string Password { get; set; }
        public bool RunSetupsAsUser { get; set; }
        public bool RunLicenseRefreshAsUser { get; set; }
    }
}
