/*
 * Holds the application settings. Clone returns a copy with its own AdminOptions, while CopyFrom
 * takes over the other instance's field values, including its Admin reference.
 */
namespace Produktassistent.Settings
{
    public class Settings
    {
        public string ApiBaseUrl { get; set; }
        public string DownloadsFolder { get; set; }
        public AdminOptions Admin { get; set; }

        public Settings()
        {
            Admin = new AdminOptions();
        }

        public Settings Clone()
        {
            // MemberwiseClone copies the strings and the Admin reference; Admin is then replaced
            // by a separate copy, so edits to the clone's admin fields don't reach the original.
            var clone = (Settings)MemberwiseClone();
            if (Admin != null)
            {
                clone.Admin = new AdminOptions()
                {
                    Username = Admin.Username,
                    Password = Admin.Password,
                    RunSetupsAsUser = Admin.RunSetupsAsUser,
                    RunLicenseRefreshAsUser = Admin.RunLicenseRefreshAsUser
                };
            }
            return clone;
        }

        public void CopyFrom(Settings other)
        {
            if (other == null)
                return;

            Admin = other.Admin;
            ApiBaseUrl = other.ApiBaseUrl;
            DownloadsFolder = other.DownloadsFolder;
        }
    }
}
