/*
 * A view model that loads setup entries from `client.Setups` and filters them by state and type.
 * It downloads a selected setup's file into the downloads folder, starts it (optionally under
 * stored admin credentials), and reports installed and downloaded versions. `LoadSetupsAsync` is
 * the entry point: it fills `allSetups` on a worker thread, builds the filter lists, applies them
 * to produce `Setups`, and then starts a background pass that sets each entry's installation
 * states. Filter selection changes flow back through `OnSelectedFiltersChanged`. `SelectedSetup`
 * drives the download, open and run commands, and `downloadingSetups` records which setups have a
 * download in flight.
 */
using CongaSupportDataClients;
using CongaSupportModels.Setups;
using Models.Common;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading.Tasks;
using ViewModels;
using ViewModels.Services;
using ViewModels.Services.ProductAssistant;

namespace Produktassistent.Setups
{
    public class SetupsViewModel : ViewModelBase
    {
        /// <summary>
        /// Source of the raw setup list read in `LoadSetups`; required, so the constructor throws
        /// on null.
        /// </summary>
        private IDataClient client;
        private IProductAssistantServices services;

        /// <summary>
        /// Filter entries built by `SetFilters`; each entry's `Value` is a state or type id, with
        /// `Guid.Empty` standing for setups that have none.
        /// </summary>
        private IList<FilterData<Guid>> filterStates;
        private IList<FilterData<Guid>> filterTypes;

        /// <summary>
        /// Full, unfiltered result of the last load; empty until `LoadSetupsAsync` succeeds, so
        /// filtering before then yields an empty list.
        /// </summary>
        private IEnumerable<SetupData> allSetups = Array.Empty<SetupData>();
        /// <summary>
        /// Subset of `allSetups` that passes the current state and type filters; exposed as
        /// `Setups`.
        /// </summary>
        private IEnumerable<SetupData> setups;
        /// <summary>
        /// Maps each setup Id to its position in `setups` and is rebuilt whenever `Setups` changes,
        /// so `GetDataSourceIndex` avoids a linear search.
        /// </summary>
        private Dictionary<Guid, int> setupIndices = new Dictionary<Guid, int>();
        private SetupData selectedSetup;

        /// <summary>
        /// Ids of setups whose download has started and not yet finished; it blocks a second
        /// download of the same setup while other setups can still download at the same time.
        /// </summary>
        private HashSet<Guid> downloadingSetups = new HashSet<Guid>();
        public SetupsViewModel(IDataClient client, IProductAssistantServices services)
        {
            this.client = client ?? throw new ArgumentNullException(nameof(client));
            this.services = services ?? throw new ArgumentNullException(nameof(services));
        }

        #region [ Properties ]
        /// <summary>
        /// Assigning a new list moves the `IsSelectedChanged` subscriptions from the old items to
        /// the new ones, so only the current filter entries re-filter `Setups`.
        /// </summary>
        public IList<FilterData<System.Guid>> FilterStates
        {
            get { return filterStates; }
            set
            {
                if (!object.Equals(filterStates, value))
                {
                    // Unhooks the outgoing items first; otherwise a replaced list would keep
                    // calling `OnSelectedFiltersChanged` when toggled.
                    RemoveFiltersChangedHandler(filterStates);

                    filterStates = value;

                    AddFiltersChangedHandler(filterStates);

                    OnPropertyChanged("FilterStates");
                }
            }
        }

        public IList<FilterData<System.Guid>> FilterTypes
        {
            get { return filterTypes; }
            set
            {
                if (!object.Equals(filterTypes, value))
                {
                    RemoveFiltersChangedHandler(filterTypes);

                    filterTypes = value;

                    AddFiltersChangedHandler(value);

                    OnPropertyChanged("FilterTypes");
                }
            }
        }

        /// <summary>
        /// Subscribes to every item in the list; a null list is ignored, as it is on removal.
        /// </summary>
        private void AddFiltersChangedHandler(IEnumerable<FilterData<System.Guid>> filters)
        {
            if (filters == null)
                return;

            foreach (var item in filters)
            {
                item.IsSelectedChanged += new FilterData<System.Guid>.IsSelectedChangedEventHandler(OnSelectedFiltersChanged);
            }
        }

        private void RemoveFiltersChangedHandler(IEnumerable<FilterData<System.Guid>> filters)
        {
            if (filters == null)
                return;

            foreach (var item in filters)
            {
                // Removal works with a fresh delegate instance because delegates to the same
                // method on the same target compare equal.
                item.IsSelectedChanged -= new FilterData<System.Guid>.IsSelectedChangedEventHandler(OnSelectedFiltersChanged);
            }
        }

        /// <summary>
        /// Rebuilds `Setups` from `allSetups`, keeping a setup only when both its state and its
        /// type are among the selected filter values. Both filter lists must be set before this
        /// runs.
        /// </summary>
        private void OnSelectedFiltersChanged()
        {
            var states = new HashSet<Guid>(FilterStates.Where(x => x.IsSelected).Select(x => x.Value));
            var types = new HashSet<Guid>(FilterTypes.Where(x => x.IsSelected).Select(x => x.Value));

            // A null `StateId` or `TypeId` is matched as `Guid.Empty`, the value of the "-/-"
            // filter entry, so setups without a state or type are shown only when that entry is
            // selected. Because `ToList` creates a new list, the setter always sees a change.
            Setups = allSetups.Where(setup => states.Contains(setup.StateId ?? Guid.Empty) && types.Contains(setup.TypeId ?? Guid.Empty)).ToList();
        }

        public IEnumerable<SetupData> Setups
        {
            get
            {
                return setups;
            }
            private set
            {
                // The comparison is by reference, so setting the same list again raises no
                // notification and does not rebuild the index.
                if (!object.Equals(setups, value))
                {
                    setups = value;
                    setupIndices.Clear();
                    if(value != null)
                    {
                        int index = 0;
                        foreach (var setup in value)
                        {
                            // Indices follow enumeration order, e.g. the third filtered setup maps
                            // to 2; each Id must be unique in the list, since `Dictionary.Add`
                            // throws on a repeated key.
                            setupIndices.Add(setup.Id, index);
                            index++;
                        }
                    }

                    OnPropertyChanged("Setups");
                }
            }
        }

        /// <summary>
        /// Returns the setup's position in the current filtered `Setups`, or -1 when the setup is
        /// null or has been filtered out.
        /// </summary>
        public int GetDataSourceIndex(SetupData setup)
        {
            if (setup == null)
                return -1;

            int index;
            if (setupIndices.TryGetValue(setup.Id, out index))
                return index;

            return -1;
           
        }

        public SetupData SelectedSetup
        {
            get { return selectedSetup; }
            set
            {
                // Changing the selection raises notifications for every property derived from
                // `selectedSetup`, so bound commands and labels refresh together.
                if(!object.Equals(selectedSetup, value))
                {
                    selectedSetup = value;
                    OnPropertyChanged("SelectedSetup");
                    OnPropertyChanged("SetupLocalFile");
                    OnPropertyChanged("SetupName");
                    OnPropertyChanged("SetupSourceUri");
                    OnPropertyChanged("CanRunSetup");
                    OnPropertyChanged("CanDownloadSelectedSetup");
                    OnPropertyChanged("IsSetupDownloading");
                }
            }
        }

        public string SetupLocalFile
        {
            get
            {
                return selectedSetup?.LocalUrl;
            }
        }

        public string SetupName { get { return selectedSetup?.Name; } }
        public string SetupSourceUri { get { return selectedSetup?.DownloadUrl; } }

        /// <summary>
        /// True only while the selected setup's Id is in `downloadingSetups`; raised again when a
        /// download starts and ends.
        /// </summary>
        public bool IsSetupDownloading => selectedSetup != null && downloadingSetups.Contains(selectedSetup.Id);

        /// <summary>
        /// Requires a non-blank download URL and no download of the same setup in flight; false
        /// when nothing is selected.
        /// </summary>
        public bool CanDownloadSelectedSetup
            => !string.IsNullOrWhiteSpace(selectedSetup?.DownloadUrl) && !downloadingSetups.Contains(selectedSetup.Id);

        /// <summary>
        /// A setup can run only once `LocalUrl` points to a file, which `LoadSetups` sets only for
        /// files that exist and a download sets only on success.
        /// </summary>
        public bool CanRunSetup
            => !string.IsNullOrWhiteSpace(selectedSetup?.LocalUrl);


        /// <summary>
        /// Raised when any download starts or finishes, independent of which setup is selected.
        /// </summary>
        public delegate void DownloadStateChangedHandler();
        public event DownloadStateChangedHandler DownloadStateChanged;

        private void OnDownloadStateChanged()
        {
            DownloadStateChanged?.Invoke();
        }

        /// <summary>
        /// Raised on each progress callback with the setup being downloaded, after its
        /// `DownloadPercent` has been updated.
        /// </summary>
        public delegate void SetupDownloadProgressHandler(SetupData setup);
        public event SetupDownloadProgressHandler SetupDownloadProgress;

        #endregion

        #region [ Methods ]
        /// <summary>
        /// Starts an asynchronous download of the selected setup into the downloads folder and
        /// returns without waiting. Completion, successful or not, always goes through
        /// `AfterSetupDownloadHasCompleted`, which clears the in-flight mark and disposes the
        /// `WebClient`.
        /// </summary>
        public void DownloadSelectedSetup()
        {
            if (!CanDownloadSelectedSetup)
                return;

            // Captures the setup so that progress and completion update the entry that was
            // selected at start, even if the selection changes meanwhile.
            var setup = selectedSetup;
            var client = new WebClient();
            client.DownloadProgressChanged += (s, e) =>
            {
                // Percentage of bytes received, e.g. 512 of 2048 bytes gives (512 / 2048) * 100 =
                // 25.
                setup.DownloadPercent = (int)(((double)e.BytesReceived / e.TotalBytesToReceive) * 100);
                SetupDownloadProgress?.Invoke(setup);
            };

            try
            {
                // Marks the setup as downloading before any work that can throw, so the catch
                // block's cleanup always has a matching entry to remove.
                downloadingSetups.Add(setup.Id);
                OnPropertyChanged(nameof(CanDownloadSelectedSetup));
                OnPropertyChanged(nameof(IsSetupDownloading));
                var downloadFolder = Helpers.GetDownloadsFolder(services);
                var localFile = GetDownloadFilePath(setup.DownloadUrl, downloadFolder);

                setup.IsDownloading = true;
                OnDownloadStateChanged();

                // On error the exception handler is told first; the file path is passed on only
                // when the download neither failed nor was cancelled, so a failed download leaves
                // `LocalUrl` null.
                client.DownloadFileCompleted += (s, e) =>
                    {
                        if (e.Error != null)
                            services?.GetExceptionHandler()?.HandleException(
                                services?.GetLocalizationService()?.ErrorDownloadingFile,
                                e.Error,
                                nameof(DownloadSelectedSetup));
                        AfterSetupDownloadHasCompleted(setup, client, e.Error == null && !e.Cancelled ? localFile : null);
                    };

                client.DownloadFileAsync(new Uri(setup.DownloadUrl), localFile);
            }
            catch (Exception ex)
            {
                services?.GetExceptionHandler()?.HandleException(
                    services?.GetLocalizationService()?.ErrorDownloadingFile,
                    ex,
                    nameof(DownloadSelectedSetup));

                // Any failure before the async download begins, such as an invalid URI, gets the
                // same cleanup as a failed download.
                AfterSetupDownloadHasCompleted(setup, client, null);
            }
        }

        /// <summary>
        /// Records the outcome on the setup and releases the in-flight state. A null `filePath`
        /// marks failure, which clears `LocalUrl` and yields an empty `SetupVersion`.
        /// </summary>
        private void AfterSetupDownloadHasCompleted(SetupData setup, WebClient client, string filePath)
        {
            setup.IsDownloading = false;
            setup.LocalUrl = filePath;
            setup.SetupVersion = GetVersion(filePath);

            GetFileInstallationState(filePath, GetAvailableVersion(setup));

            // Only refreshes the file-related properties when the finished setup is still the one
            // selected, since they read from `selectedSetup`.
            if(object.Equals(setup, selectedSetup))
            {
                OnPropertyChanged(nameof(SetupLocalFile));
                OnPropertyChanged(nameof(CanRunSetup));
            }

            downloadingSetups.Remove(setup.Id);
            OnPropertyChanged(nameof(CanDownloadSelectedSetup));
            OnPropertyChanged(nameof(IsSetupDownloading));
            OnDownloadStateChanged();
            // Disposing here ends the `WebClient` created for this download; each download gets
            // its own client.
            client.Dispose();
        }

        private static string GetVersion(string file)
        {
            if (string.IsNullOrWhiteSpace(file) || !File.Exists(file))
                return string.Empty;
            else
            {
                var fileVersionInfo = FileVersionInfo.GetVersionInfo(file);
                return $"{fileVersionInfo.FileMajorPart}.{fileVersionInfo.FileMinorPart}.{fileVersionInfo.FileBuildPart}.{fileVersionInfo.FilePrivatePart}";
            }
        }
        #region [ Open... ]
        /// <summary>
        /// Uses the text after the last '/' as the file name, e.g. "a/b/setup.exe" becomes
        /// `downloadFolder` + "setup.exe"; a URL without '/' gives LastIndexOf -1 + 1 = 0, so the
        /// whole URL is the name. Returns null for a blank URL.
        /// </summary>
        private static string GetDownloadFilePath(string downloadUrl, string downloadFolder)
        {
            if (string.IsNullOrWhiteSpace(downloadUrl))
                return null;

            var fileNameStartIndex = downloadUrl.LastIndexOf("/") + 1;
            var fileName = downloadUrl.Substring(fileNameStartIndex);
            return Path.Combine(downloadFolder, fileName);
        }

        /// <summary>
        /// Passes the selected setup's download URL to `Process.Start` to open it outside the
        /// application; does nothing when there is no URL.
        /// </summary>
        public void OpenWebPathForSelectedSetup()
        {
            if (string.IsNullOrWhiteSpace(selectedSetup?.DownloadUrl))
                return;

            Process.Start(selectedSetup.DownloadUrl);
        }

        public void OpenLocalPathForSelectedSetup()
        {
            if (string.IsNullOrWhiteSpace(selectedSetup?.LocalUrl))
                return;

            // Starts Explorer with "/select," so the folder opens with the downloaded file
            // highlighted.
            Process.Start("Explorer.exe", "/select, \"" + selectedSetup.LocalUrl + "\"");
        }

        /// <summary>
        /// Starts the downloaded setup file. Stored admin credentials are used only when an admin
        /// entry exists with a username and password and `RunSetupsAsUser` is set; otherwise the
        /// file is started as the current user.
        /// </summary>
        public void RunSetup()
        {
            if (!CanRunSetup)
                return;

            var admin = Globals.Settings?.Admin;

            // The stored password is kept in encrypted form and is decrypted only for this call.
            if (admin == null || string.IsNullOrWhiteSpace(admin.Username) || string.IsNullOrWhiteSpace(admin.Password) || !admin.RunSetupsAsUser)
                RunSetupWithoutCredentials();
            else
                RunSetupWithCredentials(admin.Username, StringMethods.Encryption.Decrypt(admin.Password));
        }

        /// <summary>
        /// Starts the file through the shell; any exception is discarded, so a failed start gives
        /// no message.
        /// </summary>
        private void RunSetupWithoutCredentials()
        {
            try
            {
                Process.Start(selectedSetup.LocalUrl);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Starts the setup under the given account; the password is copied character by character
        /// into a `SecureString`, as `ProcessStartInfo.Password` requires.
        /// </summary>
        private void RunSetupWithCredentials(string user, string password)
        {
            try
            {
                var startInfo = new ProcessStartInfo(selectedSetup.LocalUrl);
                var securePassword = new System.Security.SecureString();
                foreach (var c in password)
                    securePassword.AppendChar(c);
                startInfo.UserName = user;
                startInfo.Password = securePassword;
                // Process.Start rejects a `UserName` unless `UseShellExecute` is false.
                startInfo.UseShellExecute = false;

                Process.Start(startInfo);
            }
            catch (Win32Exception ex)
            {
                // This error code returns without a report; every other Win32 error and any other
                // exception goes to the exception handler.
                if (ex.NativeErrorCode == 1223)
                    return;

                services?.GetExceptionHandler()?.HandleException(
                    services?.GetLocalizationService()?.ErrorRunningSetup,
                    ex,
                    nameof(RunSetupWithCredentials));
            }
            catch (Exception ex)
            {
                services?.GetExceptionHandler()?.HandleException(
                    services?.GetLocalizationService()?.ErrorRunningSetup,
                    ex,
                    nameof(RunSetupWithCredentials));
            }
        }
        #endregion

        /// <summary>
        /// Loads, filters and publishes the setups, then starts the installation-state pass without
        /// awaiting it. Load errors go to the exception handler and leave the previous `allSetups`
        /// in place.
        /// </summary>
        public async Task LoadSetupsAsync()
        {
            try
            {
                // `BusyOperations` is incremented here and decremented in `finally`, so it stays
                // balanced even when loading throws.
                BusyOperations++;
                allSetups = await Task.Run(() => LoadSetups());
                SetFilters(allSetups);
                // Setting the filter properties does not call `OnSelectedFiltersChanged`, so
                // filtering is applied explicitly once both lists exist.
                OnSelectedFiltersChanged();
                // Fire-and-forget: `Setups` is already visible while versions are still being
                // checked; `InstallationStatesUpdated` signals when they are done.
                TrySetInstallationStatesAsync(allSetups);
            }
            catch (Exception ex)
            {
                services?.GetExceptionHandler()?.HandleException(
                    services?.GetLocalizationService()?.ErrorLoadingData,
                    ex,
                    nameof(LoadSetupsAsync));
            }
            finally
            {
                BusyOperations--;
            }
        }

        /// <summary>
        /// Runs on a worker thread. It sorts by category, group, item sort id and then name, and
        /// maps each entry to a `SetupData` with a local path only when the expected downloaded
        /// file already exists. `AvailableVersion` is built as "major.minor.release.build".
        /// </summary>
        private IEnumerable<SetupData> LoadSetups()
        {
            var downloadsFolder = Helpers.GetDownloadsFolder(services);
            return client.Setups.GetSetups()
                .OrderBy(setup => setup.CategorySortId)
                .ThenBy(setup => setup.GroupSortId)
                .ThenBy(setup => setup.SortId)
                .ThenBy(setup => setup.Name)
                .Select(setup => new
                {
                    setup = setup,
                    localFile = GetDownloadFilePath(setup.SourceUri, downloadsFolder)
                })
                .Select(e => new SetupData
                {
                    AvailableVersion =
                        $"{e.setup.VersionMajor}.{e.setup.VersionMinor}.{e.setup.VersionRelease}.{e.setup.VersionBuild}",
                    BackColor = e.setup.BackColor,
                    CheckFile = e.setup.CheckFile,
                    CheckMethod = e.setup.CheckMethod,
                    CheckPath = e.setup.CheckPath,
                    Color = e.setup.Color,
                    DownloadUrl = e.setup.SourceUri,
                    Icon = e.setup.SymbolIcon,
                    Id = e.setup.Id,
                    InstallationState = InstallationStates.NoInformation,
                    LocalUrl = File.Exists(e.localFile) ? e.localFile : string.Empty,
                    Name = e.setup.Name,
                    StateId = e.setup.StateId,
                    StateColor = e.setup.StateColor,
                    StateIsSelectedByDefault = e.setup.StateIsSelectedByDefault,
                    StateSortId = e.setup.StateSortId,
                    StateName = e.setup.StateName,
                    Text = e.setup.Text,
                    TextColor = e.setup.TextColor,
                    TypeId = e.setup.TypeId,
                    TypeColor = e.setup.TypeColor,
                    TypeIsSelectedByDefault = e.setup.TypeIsSelectedByDefault,
                    TypeName = e.setup.TypeName,
                    TypeSortId = e.setup.TypeSortId
                }).ToList();
        }
        #endregion

        /// <summary>
        /// Builds one filter entry per distinct state and one per distinct type, in the order
        /// setups are enumerated. The first setup carrying a given value supplies its color,
        /// default selection and sort id, and later duplicates are skipped.
        /// </summary>
        private void SetFilters(IEnumerable<SetupData> setups)
        {
            var states = new List<FilterData<System.Guid>>();
            var types = new List<FilterData<System.Guid>>();

            var usedStates = new HashSet<Guid>();
            var usedTypes = new HashSet<Guid>();

            foreach (var setup in setups)
            {
                // A null id is keyed as `Guid.Empty` and labelled "-/-", so all setups without a
                // state share a single entry.
                if (!usedStates.Contains(setup.StateId ?? Guid.Empty))
                {
                    states.Add(new FilterData<System.Guid>
                    {
                        Color = setup.StateColor,
                        IsSelected = setup.StateIsSelectedByDefault,
                        Name = setup.StateId == null ? "-/-" : setup.StateName,
                        SortId = setup.StateSortId,
                        Value = setup.StateId ?? Guid.Empty
                    });

                    usedStates.Add(setup.StateId ?? Guid.Empty);
                }

                if (!usedTypes.Contains(setup.TypeId ?? Guid.Empty))
                {
                    types.Add(new FilterData<System.Guid>
                    {
                        Color = setup.TypeColor,
                        IsSelected = setup.TypeIsSelectedByDefault,
                        Name = setup.TypeId == null ? "-/-" : setup.TypeName,
                        SortId = setup.TypeSortId,
                        Value = setup.TypeId ?? Guid.Empty
                    });

                    usedTypes.Add(setup.TypeId ?? Guid.Empty);
                }
            }

            // Both lists are ordered by `SortId` and assigned through the properties so their
            // items get the selection handler.
            FilterStates = states.OrderBy(x => x.SortId).ToList();
            FilterTypes = types.OrderBy(x => x.SortId).ToList();
        }

        public event EventHandler InstallationStatesUpdated;
        /// <summary>
        /// async void: every exception is caught here, and `InstallationStatesUpdated` is raised in
        /// `finally` after success or failure, with a null `EventArgs`. An empty or null list
        /// returns before the try, so no event is raised.
        /// </summary>
        private async void TrySetInstallationStatesAsync(IEnumerable<SetupData> setups)
        {
            if (setups == null || setups.Count() == 0)
                return;

            try
            {
                await Task.Run(() => SetInstallationStates(setups));
            }
            catch (Exception ex)
            {
                services?.GetExceptionHandler()?.HandleException(
                    services?.GetLocalizationService()?.ErrorDeterminingInstallationStates,
                    ex,
                    nameof(TrySetInstallationStatesAsync));
            }
            finally
            {
                InstallationStatesUpdated?.Invoke(this, null);
            }
        }

        /// <summary>
        /// Runs on a worker thread and updates every setup in place with two results: the installed
        /// program's state and version from its check file, and the downloaded file's state and
        /// version from `LocalUrl`. An exception ends the loop, leaving later setups unchanged.
        /// </summary>
        private static void SetInstallationStates(IEnumerable<SetupData> setups)
        {
            foreach (var setup in setups)
            {
                var availableVersion = GetAvailableVersion(setup);

                var state = GetInstallationState(setup, availableVersion);

                setup.InstallationState = state.Item1;
                setup.InstalledVersion = state.Item2;

                // An empty `LocalUrl` fails `File.Exists`, so a setup without a downloaded file
                // gets `NotInstalled` as its `SetupState`.
                state = GetFileInstallationState(setup.LocalUrl, availableVersion);
                setup.SetupState = state.Item1;
                setup.SetupVersion = state.Item2;
            }
        }

        private static long GetAvailableVersion(SetupData setup)
        {
            if (string.IsNullOrWhiteSpace(setup.AvailableVersion))
                return 0;

            var availableVersion = setup.AvailableVersion.Split('.').Select(x => int.Parse(x)).ToArray();
            // Fewer than four parts yields 0; parts beyond the fourth are ignored.
            return availableVersion == null || availableVersion.Length < 4
                ? 0
                : ((long)availableVersion[0] << 48) +
                    ((long)availableVersion[1] << 32) +
                    ((long)availableVersion[2] << 16) +
                    (availableVersion[3]);
        }

        /// <summary>
        /// Only `CheckMethods.File` is evaluated, using `CheckPath` combined with `CheckFile`. Any
        /// other method, a blank path or file name, or an exception during the check yields
        /// `NoInformation` with no version.
        /// </summary>
        private static Tuple<InstallationStates, string> GetInstallationState(SetupData setup, long availableVersion)
        {
            if (setup.CheckMethod == CheckMethods.Undefined)
                return new Tuple<InstallationStates, string>(InstallationStates.NoInformation, null);

            try
            {
                if (setup.CheckMethod == CheckMethods.File)
                {
                    if (string.IsNullOrWhiteSpace(setup.CheckPath) || string.IsNullOrWhiteSpace(setup.CheckFile))
                        return new Tuple<InstallationStates, string>(InstallationStates.NoInformation, null);

                    return GetFileInstallationState(Path.Combine(setup.CheckPath, setup.CheckFile), availableVersion);
                }
                else return new Tuple<InstallationStates, string>(InstallationStates.NoInformation, null);
            }
            catch (Exception)
            {
                return new Tuple<InstallationStates, string>(InstallationStates.NoInformation, null);
            }
        }

        /// <summary>
        /// Compares the file's version, packed as in `GetAvailableVersion`, with
        /// `availableVersion`. A missing file (or a null path) gives `NotInstalled` with no version
        /// text.
        /// </summary>
        private static Tuple<InstallationStates, string> GetFileInstallationState(string path, long availableVersion)
        {
            if (!File.Exists(path))
                return new Tuple<InstallationStates, string>(InstallationStates.NotInstalled, null);

            var fileVersion = FileVersionInfo.GetVersionInfo(path);

            var version =
                ((long)fileVersion.FileMajorPart << 48) +
                ((long)fileVersion.FileMinorPart << 32) +
                ((long)fileVersion.FileBuildPart << 16) +
                fileVersion.FilePrivatePart;

            var versionText = string.Format("{0}.{1}.{2}.{3}", fileVersion.FileMajorPart, fileVersion.FileMinorPart, fileVersion.FileBuildPart, fileVersion.FilePrivatePart);

            return version < availableVersion
                ? new Tuple<InstallationStates, string>(InstallationStates.OldVersion, versionText)
                : new Tuple<InstallationStates, string>(InstallationStates.CurrentVersion, versionText);
        }
    }
}
