/*
 * Shows the setups of a SetupsViewModel as tiles in a grid, with filter tiles, a grouping choice
 * and a right navigation pane holding the details of the selected setup. The constructor
 * subscribes to the view model's events and binds the grid to its Setups list. Those events then
 * either redraw tiles, rebuild the filter tiles or show and hide a busy overlay. Each tile's look
 * is computed per item from its SetupData, and progress bitmaps are cached per setup Id. The
 * detail bindings are added only once the details page is first visible, and Dispose detaches the
 * events and bindings again.
 */
using DevExpress.Utils;
using DevExpress.Utils.Behaviors;
using DevExpress.XtraBars.Navigation;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Tile;
using DevExpress.XtraSplashScreen;
using DevExpress.XtraWaitForm;
using DevExpressHelpers;
using Lorvator;
using Fenmerel;
using Models.Common;
using Produktassistent.Setups;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using WinFormsHelpers.Images;

namespace Produktassistent.Controls
{
    /// <summary>
    /// Die Datei- und Upgradeclient-Setups, in Obersicht und einzeln.
    /// </summary>
    public partial class SetupsPage : UserControl
    {
        /// <summary>
        /// Set once in the constructor and never null afterwards; every command and all data of the
        /// page go through it.
        /// </summary>
        private SetupsViewModel vm;
        /// <summary>
        /// Backing field of SelectedGrouping; it keeps the enum default Type until the combo sets
        /// it.
        /// </summary>
        private Groupings selectedGrouping;
        /// <summary>
        /// Handle returned when the overlay is shown while IsBusy is true; the same handle is
        /// passed back to close it.
        /// </summary>
        private IOverlaySplashScreenHandle splashHandle;
        /// <summary>
        /// Set by the first tile click, so the pane is expanded automatically only once.
        /// </summary>
        private bool firstSetupClickHappened;
        /// <summary>
        /// One progress bitmap per setup Id, created on the first paint during a download and
        /// refilled in place on later paints.
        /// </summary>
        private Dictionary<Guid, Bitmap> progressImages = new Dictionary<Guid, Bitmap>();

        private IContainer components;
        private NavigationPane navPaneRight;
        private NavigationPage navPageSetupDetails;
        private Panel pnlBg;
        private GridControl grdSetups;
        private TileView tvSetups;
        private TileViewColumn colSetupName;
        private TileViewColumn colSetupStateName;
        private TileViewColumn colSetupInstallationState;
        private Panel pnlBgSetupDetails;
        private LabelControl lblSetupName;
        private SimpleButton cmdDownloadSetup;
        internal ProgressPanel prgIsDownloadingSetup;
        private LabelControl lblSetupSourceUri;
        private TileViewColumn colSetupIcon;
        private RepositoryItemPictureEdit picSetupIcon;
        private TileControl tileFilters;
        private TileGroup tileGroupStates;
        private TileGroup tileGroupTypes;
        private RadioGroup rdFilters;
        private BehaviorManager behaviorManager1;
        private TileViewColumn colSetupText;
        private TileViewColumn colSetupAvailableVersion;
        private TileViewColumn colSetupInstalledVersion;
        private LabelControl lblSetupLocalFile;
        private SimpleButton cmdRunSetup;
        private TileViewColumn colSetupDownloadPercent;
        private Panel pnlHeader;
        private PictureEdit picInfo;
        private PictureEdit picHeader;
        private Label lblHeader;
        private PictureEdit picLocalFile;
        private PictureEdit picInternetSource;
        private ContextMenuStrip ctxSetups;
        private ToolStripMenuItem ctxSetupsDownload;
        private ToolStripMenuItem ctxSetupsInstall;
        private TileViewColumn colSetupTypeName;
        private TileViewColumn colSetupFileVersion;
        private RepositoryItemProgressBar prgDownloadProgress;
        private ComboBox cmbGroupings;
        private Label lblGroupOptions;
        private SimpleButton cmdReload;

        /// <summary>
        /// Setting State groups the tiles by the status name column; any other value, i.e. Type,
        /// groups them by the type name column.
        /// </summary>
        private Groupings SelectedGrouping
        {
            get => selectedGrouping;
            set { selectedGrouping = value; 
                  switch (selectedGrouping){
                      case Groupings.State:
                        tvSetups.ColumnSet.GroupColumn = colSetupStateName;
                        break;
                      default:
                        tvSetups.ColumnSet.GroupColumn = colSetupTypeName;
                        break;
                  }
            }
        }

        public SetupsPage(SetupsViewModel vm)
        {
            InitializeComponent();

            // While the pane is collapsed, BindSelectedNavigationPage at the end of this block
            // returns without binding, so the details are bound later from the pane's state or
            // page change handlers.
            navPaneRight.State = NavigationPaneState.Collapsed;            
            // A null view model throws here, before any event is subscribed.
            this.vm = vm ?? throw new ArgumentNullException(nameof(vm));
            // All four handlers are removed again in Dispose, otherwise the passed-in view model
            // would keep referencing this page.
            this.vm.PropertyChanged += VM_PropertyChanged;
            this.vm.DownloadStateChanged += VM_DownloadStateChanged;
            this.vm.SetupDownloadProgress += VM_DownloadProgressChanged;
            this.vm.InstallationStatesUpdated += VM_InstallationStatesUpdated;
            // Binden
            this.grdSetups.DataBindings.Add(new PropertyBinding(this, "DataSource", vm, "Setups"));
            BindSelectedNavigationPage();
            // Filter binden
            SetFilters();
            // Links the radio group to the filter tile control as its page navigator.
            rdFilters.PageNavigationClient = tileFilters;
            // Sortier
            var items = new List<NameValuePair<Groupings>>();
            items.Add(new NameValuePair<Groupings>("Typ", Groupings.Type));
            items.Add(new NameValuePair<Groupings>("Status", Groupings.State));
            cmbGroupings.DataSource = items;
            cmbGroupings.DisplayMember = "Name";   
            // Nach dem Start wieder einblenden
            navPaneRight.State = NavigationPaneState.Default;
        }
        

        /// <summary>
        /// Both groups are cleared first, so repeated calls after a filter list changes don't
        /// duplicate tiles; a change to either list rebuilds both groups.
        /// </summary>
        private void SetFilters()
        {
            tileGroupStates.Items.Clear();
            tileGroupTypes.Items.Clear();
            SetFilterStates();
            SetFilterTypes();
        }

        /// <summary>
        /// Adds one wide tile per state filter, checked according to IsSelected, with the filter
        /// entry in Tag so tileFilters_ItemClick can write the selection back. A null list leaves
        /// the group empty.
        /// </summary>
        private void SetFilterStates()
        {
            if (vm.FilterStates == null)
                return;
            foreach (var state in vm.FilterStates)
            {
                var item = new TileItem() {
                    Checked = state.IsSelected,
                    ItemSize = TileItemSize.Wide,
                    Tag = state };
                // The color is stored as an ARGB integer; the text color is chosen from the
                // background's intensity so the name stays readable on both light and dark colors.
                item.AppearanceItem.Normal.BackColor = Color.FromArgb(state.Color);
                item.AppearanceItem.Normal.ForeColor = item.AppearanceItem.Normal.BackColor.GetIntensityBasedForeColor();
                item.Elements.Add(new TileItemElement() { Text = state.Name });                
                tileGroupStates.Items.Add(item);
            }
        }

        /// <summary>
        /// Builds the type filter tiles the same way SetFilterStates builds the state tiles.
        /// </summary>
        private void SetFilterTypes()
        {
            if (vm.FilterTypes == null)
                return;
            foreach (var type in vm.FilterTypes)
            {
                var item = new TileItem() {
                    Checked = type.IsSelected,
                    ItemSize = TileItemSize.Wide,
                    Tag = type };
                item.AppearanceItem.Normal.BackColor = Color.FromArgb(type.Color);
                item.AppearanceItem.Normal.ForeColor = item.AppearanceItem.Normal.BackColor.GetIntensityBasedForeColor();                
                item.Elements.Add(new TileItemElement() { Text = type.Name });
                tileGroupTypes.Items.Add(item);
            }
        }

        /// <summary>
        /// Only IsBusy and the two filter lists are handled here; the other view model properties
        /// reach the page through the property bindings.
        /// </summary>
        private void VM_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case nameof(SetupsViewModel.IsBusy):
                    HandleOverlay();
                    break;
                case nameof(SetupsViewModel.FilterStates):
                case nameof(SetupsViewModel.FilterTypes):
                    SetFilters();
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Redraws all tiles, whereas progress updates for one setup go through UpdateSetupTile and
        /// refresh a single row.
        /// </summary>
        private void VM_DownloadStateChanged()
        {
            tvSetups.RefreshData();
        }
        private void VM_InstallationStatesUpdated(object sender, EventArgs e)
        {
            tvSetups.RefreshData();
        }

        private void VM_DownloadProgressChanged(SetupData setup)
        {
            UpdateSetupTile(setup);
        }

        /// <summary>
        /// Aktualisiert die Darstellung eines einzelnen Setup anhand von dessen 
        /// Download-Fortschritt
        /// </summary>
        /// <param name="setup"></param>
        private void UpdateSetupTile(SetupData setup)
        {            
            // The index comes from the view model's data source; -1 means the setup isn't listed
            // and nothing is redrawn. Otherwise the index is turned into a row handle, and
            // RefreshRow raises tvSetups_ItemCustomize for that tile only, which repaints its
            // progress.
            var idx = vm.GetDataSourceIndex(setup);
            if (idx != -1)
            {
                tvSetups.RefreshRow(tvSetups.GetRowHandle(idx));
            }
        }

        /// <summary>
        /// Covers pnlBg with a non-interactive overlay while busy and closes it with the stored
        /// handle once IsBusy turns false.
        /// </summary>
        private void HandleOverlay()
        {
            if (vm.IsBusy)
            {
                splashHandle = SplashScreenManager.ShowOverlayForm(pnlBg, new OverlayWindowOptions(false, false));
            }
            else
            {
                SplashScreenManager.CloseOverlayForm(splashHandle);
            }
        }

        /// <summary>
        /// Binds only when the pane is expanded and the details page is selected; it is called from
        /// the constructor and from both pane events.
        /// </summary>
        private void BindSelectedNavigationPage()
        {
            if (vm == null || navPaneRight.State == NavigationPaneState.Collapsed)
                return;
            if (navPaneRight.SelectedPage == navPageSetupDetails)
                BindSetupDetails();
        }

        private void BindSetupDetails()
        {
            // The existing bindings of lblSetupName mark that all six bindings were already added,
            // so later pane events don't bind twice.
            if (lblSetupName.DataBindings.Count > 0)
                return;

            // nameof(Enabled), nameof(Text) and nameof(Visible) yield the plain property names,
            // which match the properties of the buttons, labels and progress panel bound here.
            cmdDownloadSetup.DataBindings.Add(new PropertyBinding(this, nameof(Enabled), vm, nameof(SetupsViewModel.CanDownloadSelectedSetup)));
            cmdRunSetup.DataBindings.Add(new PropertyBinding(this, nameof(Enabled), vm, nameof(SetupsViewModel.CanRunSetup)));
            lblSetupLocalFile.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(SetupsViewModel.SetupLocalFile)));
            lblSetupName.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(SetupsViewModel.SetupName)));
            lblSetupSourceUri.DataBindings.Add(new PropertyBinding(this, nameof(Text), vm, nameof(SetupsViewModel.SetupSourceUri)));
            prgIsDownloadingSetup.DataBindings.Add(new PropertyBinding(this, nameof(Visible), vm, nameof(SetupsViewModel.IsSetupDownloading)));

        }

        /// <summary>
        /// Turns the setup's InstallationState into the displayed status text; a state not listed
        /// leaves e.Value unset.
        /// </summary>
        private void tvSetups_CustomUnboundColumnData(object sender, CustomColumnDataEventArgs e)
        {
            var setup = (SetupData)e.Row;
            switch (setup.InstallationState)
            {
                case InstallationStates.CurrentVersion:
                    e.Value = "Installiert";
                    break;
                case InstallationStates.NoInformation:
                    e.Value = "?";
                    break;
                case InstallationStates.NotInstalled:
                    e.Value = "Nicht installiert";
                    break;
                case InstallationStates.OldVersion:
                    e.Value = "Alte Version installiert";
                    break;
                default:
                    break;
            }
        }

        private void tvSetups_ItemCustomize(object sender, TileViewItemCustomizeEventArgs e)
        {
            // The element names used below must exist in the tile template, because each lookup is
            // used without a null check.
            var setup = e.GetObjectRow<SetupData>();
            e.Item.AppearanceItem.Normal.BackColor = Color.FromArgb(setup.BackColor);
            e.GetElementByName("elmColor").Appearance.Normal.BackColor = Color.FromArgb(setup.Color);
            Color textColor = Color.FromArgb(setup.TextColor);
            e.GetElementByName("elmName").Appearance.Normal.ForeColor = textColor;
            e.GetElementByName("elmText").Appearance.Normal.ForeColor = textColor;            
            // The percent text is always updated but only shown during a download, e.g. 42 becomes
            // "42 %".
            e.GetElementByName("elmDownloadPercent").TextVisible = setup.IsDownloading;
            e.GetElementByName("elmDownloadPercent").Text = $"{setup.DownloadPercent} %";
            e.GetElementByName("elmAvailable").Appearance.Normal.ForeColor = textColor;
            e.GetElementByName("elmDownloaded").Appearance.Normal.ForeColor = textColor;
            e.GetElementByName("elmInstalled").Appearance.Normal.ForeColor = textColor;
            e.GetElementByName("elmAvailableVersion").Appearance.Normal.ForeColor = textColor;
            e.GetElementByName("elmDownloadedVersion").Appearance.Normal.ForeColor = textColor;
            e.GetElementByName("elmInstalledVersion").Appearance.Normal.ForeColor = textColor;
            e.GetElementByName("elmInstallState").Image = GetInstallationStateImage(setup);
            // An outdated installed version overrides the text color set just above with dark red.
            if (setup.InstallationState == InstallationStates.OldVersion)
                e.GetElementByName("elmInstalledVersion").Appearance.Normal.ForeColor = Color.DarkRed;

            e.GetElementByName("elmDownloadBar").ImageVisible = setup.IsDownloading;
            if (setup.IsDownloading)
            {                
                // The first paint during a download creates the bitmap from the current percent
                // and caches it. Later paints refill the same bitmap with the new percent and the
                // same colors instead of allocating a new one.
                if(!progressImages.TryGetValue(setup.Id, out Bitmap progressImage)) {
                    progressImage = ProgressImageCreator.GetProgressBarImage(setup.DownloadPercent, 100, 100, 100, Color.LightGreen, Color.Honeydew);
                    progressImages.Add(setup.Id, progressImage);
                } else {  // Image vorhanden?
                    ProgressImageCreator.FillProgressBarImage(progressImage, setup.DownloadPercent, 100, Color.LightGreen, Color.Honeydew);
                }
                e.GetElementByName("elmDownloadBar").Image = progressImage;
            }
        }

        /// <summary>
        /// Chooses the status icon from the installed state combined with SetupState.
        /// CurrentVersion gives the ok icon. NotInstalled gives a download icon, orange when
        /// SetupState is OldVersion. OldVersion gives an error icon, green when SetupState is
        /// CurrentVersion. Any other combination returns null, so no image is shown; for example
        /// NotInstalled with NoInformation.
        /// </summary>
        private static Image GetInstallationStateImage(SetupData setup)
        {
            switch (setup.InstallationState)
            {
                case InstallationStates.CurrentVersion:
                    return Properties.Resources.button_ok_24px;
                case InstallationStates.NotInstalled:
                    switch (setup.SetupState)
                    {
                        case InstallationStates.OldVersion:
                            return Properties.Resources.button_download_orange_24px;
                        case InstallationStates.CurrentVersion:
                            return Properties.Resources.button_download_24px;
                        default:
                        case InstallationStates.NoInformation:
                            break;
                    }
                    break;
                case InstallationStates.OldVersion:
                    switch (setup.SetupState)
                    {
                        case InstallationStates.OldVersion:
                            return Properties.Resources.button_download_error_24px;
                        case InstallationStates.CurrentVersion:
                            return Properties.Resources.button_download_error_gruen_24px;                            
                        default:
                        case InstallationStates.NoInformation:
                            break;
                    }
                    break;
                default:
                case InstallationStates.NoInformation:
                    break;
            }
            return null;
        }

        private void tvSetups_FocusedRowObjectChanged(object sender, FocusedRowObjectChangedEventArgs e)
        {
            // The download, run and open-path commands take no arguments, so they act on the
            // selection stored here.
            vm.SelectedSetup = e.GetRowData<SetupData>();
        }

        private void navPaneRight_StateChanged(object sender, StateChangedEventArgs e)
        {
            BindSelectedNavigationPage();
        }

        private void navPaneRight_SelectedPageChanged(object sender, SelectedPageChangedEventArgs e)
        {
            BindSelectedNavigationPage();
        }

        private void cmdDownloadSetup_Click(object sender, EventArgs e)
        {
            vm.DownloadSelectedSetup();
        }

        /// <summary>
        /// Toggles the tile and writes the new state into its filter entry; the cast relies on the
        /// Tag set in SetFilterStates and SetFilterTypes being a FilterData&lt;Guid&gt;.
        /// </summary>
        private void tileFilters_ItemClick(object sender, TileItemEventArgs e)
        {
            e.Item.Checked = !e.Item.Checked;
            ((FilterData<Guid>)e.Item.Tag).IsSelected = e.Item.Checked;            
        }

        private void cmdRunSetup_Click(object sender, EventArgs e)
        {
            vm.RunSetup();
        }

        /// <summary>
        /// Only the first click expands a collapsed pane; after that, clicks leave the pane as the
        /// user set it, even if it was collapsed again.
        /// </summary>
        private void tvSetups_ItemClick(object sender, TileViewItemClickEventArgs e)
        {
            if (firstSetupClickHappened)
                return;
            if (navPaneRight.State == NavigationPaneState.Collapsed)
                navPaneRight.State = NavigationPaneState.Default;
            firstSetupClickHappened = true;
        }

        /// <summary>
        /// Opens the web source of the currently selected setup.
        /// </summary>
        private void lblSetupSourceUri_Click(object sender, EventArgs e)
        {
            vm.OpenWebPathForSelectedSetup();
        }

        /// <summary>
        /// Opens the local file path of the currently selected setup.
        /// </summary>
        private void lblSetupLocalFile_Click(object sender, EventArgs e)
        {
            vm.OpenLocalPathForSelectedSetup();
        }

        private void ctxSetupsDownload_Click(object sender, EventArgs e)
        {
            vm.DownloadSelectedSetup();
        }

        private void ctxSetupsInstall_Click(object sender, EventArgs e)
        {
            vm.RunSetup();
        }

        /// <summary>
        /// The menu items aren't bound, so their enabled state is read from the view model each
        /// time the menu opens.
        /// </summary>
        private void ctxSetups_Opening(object sender, CancelEventArgs e)
        {
            ctxSetupsDownload.Enabled = vm.CanDownloadSelectedSetup;
            ctxSetupsInstall.Enabled = vm.CanRunSetup;
        }

        private void cmbGroupings_SelectedValueChanged(object sender, EventArgs e)
        {
            // Reads the chosen grouping from the selected pair and applies it through the
            // SelectedGrouping setter.
            SelectedGrouping = ((NameValuePair<Groupings>)this.cmbGroupings.SelectedValue).Value;
        }

        private async void cmdReload_Click(object sender, EventArgs e)
        {
            // Awaiting keeps the UI thread free while the setups reload.
            await vm.LoadSetupsAsync();
        }
        /// <summary>
        /// The view model is supplied from outside and can outlive this page, so its events and the
        /// property bindings are released before the designer components are disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (vm != null)
            {
                vm.PropertyChanged -= VM_PropertyChanged;
                vm.DownloadStateChanged -= VM_DownloadStateChanged;
                vm.SetupDownloadProgress -= VM_DownloadProgressChanged;
                vm.InstallationStatesUpdated -= VM_InstallationStatesUpdated;
                PropertyBinding.CleanupBindings(this);
            }
            if (disposing && components != null) 
                components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Type is the first member and therefore also the value selectedGrouping starts with.
        /// </summary>
        private enum Groupings { Type, State }
    }
}
