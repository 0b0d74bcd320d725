/*
 * Hosts the application's navigation shell and fills each page of the content frame lazily.
 * Accordion clicks and start-page requests only change the frame's selected page. The frame's
 * SelectedPageChanged handler then calls the matching Bind method, which creates a view model and
 * page control on the first visit and returns early afterwards because its view-model field or
 * flag is already set. The start page is bound separately once the window is shown, and its view
 * model's access state drives the user-information icon.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraBars.FluentDesignSystem;
using DevExpress.XtraBars.Navigation;
using Produktassistent.Commands;
using Produktassistent.Controls;
using Produktassistent.Factories;
using Produktassistent.Licenses;
using Produktassistent.Products;
using Produktassistent.Setups;
using Produktassistent.Settings;
using Produktassistent.Settings.Customer;
using Produktassistent.Tools;

namespace Produktassistent
{
	public partial class MainWindow : FluentDesignForm
	{
		/// <summary>
		/// Each view-model field doubles as the marker that its page has been built; null means the
		/// page has not been visited yet.
		/// </summary>
		private StartpageViewModel startpageViewModel;
		/// <summary>
		/// Plays the same role for the tools page, which gets no view model here.
		/// </summary>
		private bool areToolsInitialized;
		private LicensingViewModel licensingViewModel;
		private ProductsViewModel productsViewModel;

		public MainWindow()
		{
			InitializeComponent();

			SetWindowSize();

			// The products entry, hidden by the designer, is shown only for a customer id from 1
			// to 999. Null settings or any other id keep it hidden.
			if (Globals.CustomerSettings != null && Globals.CustomerSettings.CustomerId > 0 && Globals.CustomerSettings.CustomerId < 1000)
			{
				accNavProducts.Visible = true;
			}
		}

		private void SetWindowSize()
		{
			Screen screen = Screen.PrimaryScreen;

			// Screens at least 1370 pixels wide get a fixed 1368x768 window centred on the primary
			// screen, e.g. 1920x1080 at origin gives location (276, 156). Smaller screens get a
			// window 80 pixels smaller in each dimension, offset by 60 and 20, e.g. 1366x768 gives
			// 1286x688 at (60, 20).
			if (screen.Bounds.Width >= 1370)
			{
				Width = 1368;
				Height = 768;
				Location = new System.Drawing.Point(screen.Bounds.X + (screen.Bounds.Width - Width) / 2,
					screen.Bounds.Y + (screen.Bounds.Height - Height) / 2);
			}
			else
			{
				Location = new System.Drawing.Point(screen.Bounds.X + 60, screen.Bounds.Y + 20);
				Width = screen.Bounds.Width - 80;
				Height = screen.Bounds.Height - 80;
			}
		}

		private async System.Threading.Tasks.Task BindStartpageAsync()
		{
			// The guard keeps the start page from being bound twice.
			if (startpageViewModel != null)
			{
				return;
			}

			startpageViewModel = new StartpageViewModel(DataClientFactory.GetClient(), new Services.ServiceFactory());
			startpageViewModel.AccessStateChanged += SetAccessState;

			// Called once directly so the icon reflects the initial state before any
			// AccessStateChanged event arrives. It must follow the view model's creation because
			// it reads AccessState.
			SetAccessState();
			startPageControl.SetBindings(startpageViewModel);
			startPageControl.ShowToolsRequested += ShowTools;
			startPageControl.SetAdornerManager(adornerUIManager);

			// Initialization is awaited before loading, so LoadDataAsync runs only after
			// InitializeAsync has finished.
			await startpageViewModel.InitializeAsync();
			await startpageViewModel.LoadDataAsync();
		}

		private void SetAccessState()
		{
			// NotVerified and CustomerDataNotFilled share the help icon. Unlisted states leave the
			// current icon unchanged.
			switch (startpageViewModel.AccessState)
			{
				case StartpageViewModel.CustomerAccessStates.Invalid:
					accNavUserInformation.Image = Properties.Resources.user_id_info_24px;
					break;
				case StartpageViewModel.CustomerAccessStates.NotVerified:
					accNavUserInformation.Image = Properties.Resources.user_id_help_24px;
					break;
				case StartpageViewModel.CustomerAccessStates.Valid:
					accNavUserInformation.Image = Properties.Resources.user_id_ok_24px;
					break;
				case StartpageViewModel.CustomerAccessStates.CustomerDataNotFilled:
					accNavUserInformation.Image = Properties.Resources.user_id_help_24px;
					break;
				default:
					break;
			}
		}

		private void ShowTools()
		{
			navFrameContent.SelectedPage = navPageConnectionTests;
		}

		private void BindConnectionTests()
		{
			if (areToolsInitialized)
			{
				return;
			}

			// The flag is set before the page is added, so any later call returns at the guard and
			// adds no second page.
			areToolsInitialized = true;
			var page = new ToolsPage { Dock = DockStyle.Fill };
			navPageConnectionTests.Controls.Add(page);
		}

		/// <summary>
		/// As in the other async Bind methods, the field is assigned before the first await.
		/// Switching back to this page while data still loads therefore returns at the guard
		/// instead of adding a second control.
		/// </summary>
		private async void BindLicensingAsync()
		{
			if (licensingViewModel != null)
			{
				return;
			}

			licensingViewModel = new LicensingViewModel(DataClientFactory.GetClient(), new Services.ServiceFactory(),
				new ProductAssistantCommandFactory(), new DriveListProvider());

			var page = new Licenses.LicensingControl { Dock = DockStyle.Fill };
			navPageLicensing.Controls.Add(page);
			page.SetBindings(licensingViewModel);
			await licensingViewModel.LoadDataAsync();
		}

		private async void BindProducts()
		{
			if (productsViewModel != null)
			{
				return;
			}

			productsViewModel = new ProductsViewModel(DataClientFactory.GetClient(), new Services.ServiceFactory());

			var page = new Products.ProductsControl { Dock = DockStyle.Fill };
			navPageProducts.Controls.Add(page);
			page.SetBindings(productsViewModel);
			await productsViewModel.LoadDataAsync();
		}

		private SetupsViewModel setupsViewModel;
		private EditSettingsViewModel settingsViewModel;
		private CustomerInformationViewModel userViewModel;

		private async void BindSetups()
		{
			if (setupsViewModel != null)
			{
				return;
			}

			setupsViewModel = new SetupsViewModel(DataClientFactory.GetClient(), new Services.ServiceFactory());
			var page = new SetupsPage(setupsViewModel) { Dock = DockStyle.Fill };
			navPageSetups.Controls.Add(page);

			await setupsViewModel.LoadSetupsAsync();
		}

		private void BindSettings()
		{
			if (settingsViewModel != null)
			{
				return;
			}

			settingsViewModel = new EditSettingsViewModel(Globals.Settings, new Services.ServiceFactory());
			var page = new EditSettingsControl { Dock = DockStyle.Fill };
			navPageSettings.Controls.Add(page);
			page.SetBindings(settingsViewModel);
		}

		private void BindUserInformation()
		{
			if (userViewModel != null)
			{
				return;
			}

			userViewModel = new CustomerInformationViewModel(new Services.ServiceFactory());
			var page = new CustomerInformationControl { Dock = DockStyle.Fill };
			navPageUserInformation.Controls.Add(page);
			page.SetBindings(userViewModel);
		}

		private void accNavConnectionTests_Click(object sender, EventArgs e)
		{
			navFrameContent.SelectedPage = navPageConnectionTests;
		}

		private void accNavStartpage_Click(object sender, EventArgs e)
		{
			navFrameContent.SelectedPage = navPageStart;
		}

		/// <summary>
		/// The start page has no branch here because it is bound from the Shown event; pages
		/// without a branch are ignored.
		/// </summary>
		private void navFrameContent_SelectedPageChanged(object sender, SelectedPageChangedEventArgs e)
		{
			if (e.Page == navPageConnectionTests)
			{
				BindConnectionTests();
			}
			else if (e.Page == navPageLicensing)
			{
				BindLicensingAsync();
			}
			else if (e.Page == navPageProducts)
			{
				BindProducts();
			}
			else if (e.Page == navPageSetups)
			{
				BindSetups();
			}
			else if (e.Page == navPageSettings)
			{
				BindSettings();
			}
			else if (e.Page == navPageUserInformation)
			{
				BindUserInformation();
			}
		}

		private void accNavSetups_Click(object sender, EventArgs e)
		{
			navFrameContent.SelectedPage = navPageSetups;
		}

		private void accNavSettings_Click(object sender, EventArgs e)
		{
			navFrameContent.SelectedPage = navPageSettings;
		}

		/// <summary>
		/// Binding from Shown rather than the constructor starts the start page's asynchronous
		/// loading only after the window is displayed.
		/// </summary>
		private async void MainWindow_Shown(object sender, EventArgs e)
		{
			await BindStartpageAsync();
		}

		private void accNavLicensing_Click(object sender, EventArgs e)
		{
			navFrameContent.SelectedPage = navPageLicensing;
		}

		private void accNavUserInformation_Click(object sender, EventArgs e)
		{
			navFrameContent.SelectedPage = navPageUserInformation;
		}

		private void accNavProducts_Click(object sender, EventArgs e)
		{
			navFrameContent.SelectedPage = navPageProducts;
		}

		private void startPageControl_ShowProductsRequested()
		{
			navFrameContent.SelectedPage = navPageProducts;
		}

		private void startPageControl_ShowSetupsRequested()
		{
			navFrameContent.SelectedPage = navPageSetups;
		}

		private void startPageControl_ShowToolsRequested()
		{
			navFrameContent.SelectedPage = navPageConnectionTests;
		}
	}
}
