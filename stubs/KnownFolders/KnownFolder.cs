// Stand-in for the Syroot.Windows.IO.KnownFolders package (not served): answers the user's real
// downloads folder on this machine ($XDG_DOWNLOAD_DIR, else the one named in the user's
// user-dirs.dirs, else ~/Downloads), created when it is missing, as the known folder always
// exists on Windows.
using System;
using System.IO;
using System.Linq;

namespace Syroot.Windows.IO
{
    public enum KnownFolderType { Downloads }

    public class KnownFolder
    {
        public KnownFolder(KnownFolderType type) { Type = type; }

        public KnownFolderType Type { get; }

        public string Path
        {
            get
            {
                var path = DownloadsPath();
                Directory.CreateDirectory(path);
                return path;
            }
        }

        private static string DownloadsPath()
        {
            var home = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
            var path = Environment.GetEnvironmentVariable("XDG_DOWNLOAD_DIR");
            if (string.IsNullOrEmpty(path))
            {
                var config = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
                var dirs = System.IO.Path.Combine(string.IsNullOrEmpty(config) ? System.IO.Path.Combine(home, ".config") : config, "user-dirs.dirs");
                path = File.Exists(dirs)
                    ? File.ReadAllLines(dirs).Where(l => l.StartsWith("XDG_DOWNLOAD_DIR=")).Select(l => l.Substring(17).Trim('"')).FirstOrDefault()
                    : null;
            }
            return string.IsNullOrEmpty(path) ? System.IO.Path.Combine(home, "Downloads") : path.Replace("$HOME", home);
        }
    }
}
