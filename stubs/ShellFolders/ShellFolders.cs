// Stand-in for the Windows shell-folder values in the registry, which Windows always holds and Mono's
// registry does not: the Explorer "Shell Folders" AppData (010's ErrorLogger) and Local AppData
// (LizenzRefreshWindow's VirtualStore step) of the current user, and CurrentVersion's
// ProgramFilesDir of the machine (FInfoDialog's remote support), all read through 003's
// SpecialFolders. start.sh runs it: it writes just these values into Mono's registry of the user who
// runs it, pointing at this machine's folders, and keeps values already there.
using System;
using Microsoft.Win32;

static class ShellFolders
{
    const string Explorer = @"Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders";

    static void Main()
    {
        Keep(Registry.CurrentUser, Explorer, "AppData", Existing(Environment.SpecialFolder.ApplicationData));
        Keep(Registry.CurrentUser, Explorer, "Local AppData", Existing(Environment.SpecialFolder.LocalApplicationData));
        // Windows keeps its programs in one folder; here add-on programs go below /opt.
        Keep(Registry.LocalMachine, @"Software\Microsoft\Windows\CurrentVersion", "ProgramFilesDir", "/opt");
    }

    static string Existing(Environment.SpecialFolder folder) => Environment.GetFolderPath(folder, Environment.SpecialFolderOption.Create);

    static void Keep(RegistryKey hive, string keyName, string name, string folder)
    {
        using (RegistryKey key = hive.CreateSubKey(keyName))
            if (key.GetValue(name) == null) key.SetValue(name, folder);
    }
}
