
using System.ComponentModel;
using DevExpress.XtraBars.Navigation;
using Produktassistent.Controls;

namespace Produktassistent
{
	partial class MainWindow
	{
		private IContainer components = null;

		#region Vom Windows Form-Designer generierter Code

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.cntContent = new DevExpress.XtraBars.FluentDesignSystem.FluentDesignFormContainer();
			this.navFrameContent = new DevExpress.XtraBars.Navigation.NavigationFrame();
			this.navPageStart = new DevExpress.XtraBars.Navigation.NavigationPage();
			this.startPageControl = new Startpage();
			this.navPageConnectionTests = new DevExpress.XtraBars.Navigation.NavigationPage();
			this.navPageSetups = new DevExpress.XtraBars.Navigation.NavigationPage();
			this.navPageSettings = new DevExpress.XtraBars.Navigation.NavigationPage();
			this.navPageLicensing = new DevExpress.XtraBars.Navigation.NavigationPage();
			this.navPageUserInformation = new DevExpress.XtraBars.Navigation.NavigationPage();
			this.navPageProducts = new DevExpress.XtraBars.Navigation.NavigationPage();
			this.accNavigation = new DevExpress.XtraBars.Navigation.AccordionControl();
			this.accNavStartpage = new DevExpress.XtraBars.Navigation.AccordionControlElement();
			this.accNavSetups = new DevExpress.XtraBars.Navigation.AccordionControlElement();
			this.accNavProducts = new DevExpress.XtraBars.Navigation.AccordionControlElement();
			this.accNavConnectionTests = new DevExpress.XtraBars.Navigation.AccordionControlElement();
			this.accNavLicensing = new DevExpress.XtraBars.Navigation.AccordionControlElement();
			this.accNavUserInformation = new DevExpress.XtraBars.Navigation.AccordionControlElement();
			this.accNavSettings = new DevExpress.XtraBars.Navigation.AccordionControlElement();
			this.fluentDesignFormControl1 = new DevExpress.XtraBars.FluentDesignSystem.FluentDesignFormControl();
			this.toggleSwitch1 = new DevExpress.XtraEditors.ToggleSwitch();
			this.adornerUIManager = new DevExpress.Utils.VisualEffects.AdornerUIManager(this.components);
			this.cntContent.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.navFrameContent)).BeginInit();
			this.navFrameContent.SuspendLayout();
			this.navPageStart.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.accNavigation)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.fluentDesignFormControl1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.toggleSwitch1.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.adornerUIManager)).BeginInit();
			this.SuspendLayout();
			// 
			// cntContent
			// 
			this.cntContent.Controls.Add(this.navFrameContent);
			this.cntContent.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cntContent.Location = new System.Drawing.Point(40, 40);
			this.cntContent.Name = "cntContent";
			this.cntContent.Size = new System.Drawing.Size(598, 386);
			this.cntContent.TabIndex = 0;
			// 
			// navFrameContent
			// 
			this.navFrameContent.AllowTransitionAnimation = DevExpress.Utils.DefaultBoolean.False;
			this.navFrameContent.Controls.Add(this.navPageStart);
			this.navFrameContent.Controls.Add(this.navPageConnectionTests);
			this.navFrameContent.Controls.Add(this.navPageSetups);
			this.navFrameContent.Controls.Add(this.navPageSettings);
			this.navFrameContent.Controls.Add(this.navPageLicensing);
			this.navFrameContent.Controls.Add(this.navPageUserInformation);
			this.navFrameContent.Controls.Add(this.navPageProducts);
			this.navFrameContent.Dock = System.Windows.Forms.DockStyle.Fill;
			this.navFrameContent.Location = new System.Drawing.Point(0, 0);
			this.navFrameContent.Name = "navFrameContent";
			this.navFrameContent.Pages.AddRange(new DevExpress.XtraBars.Navigation.NavigationPageBase[] {
            this.navPageStart,
            this.navPageConnectionTests,
            this.navPageSetups,
            this.navPageSettings,
            this.navPageLicensing,
            this.navPageUserInformation,
            this.navPageProducts});
			this.navFrameContent.SelectedPage = this.navPageStart;
			this.navFrameContent.Size = new System.Drawing.Size(598, 386);
			this.navFrameContent.TabIndex = 0;
			this.navFrameContent.Text = "navigationFrame1";
			this.navFrameContent.TransitionAnimationProperties.FrameInterval = 1;
			this.navFrameContent.SelectedPageChanged += new SelectedPageChangedEventHandler(this.navFrameContent_SelectedPageChanged);
			// 
			// navPageStart
			// 
			this.navPageStart.Caption = "navPageStart";
			this.navPageStart.Controls.Add(this.startPageControl);
			this.navPageStart.Name = "navPageStart";
			this.navPageStart.Size = new System.Drawing.Size(598, 386);
			// 
			// startPageControl
			// 
			this.startPageControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.startPageControl.Location = new System.Drawing.Point(0, 0);
			this.startPageControl.Name = "startPageControl";
			this.startPageControl.Size = new System.Drawing.Size(598, 386);
			this.startPageControl.TabIndex = 0;
			this.startPageControl.ShowProductsRequested += new Startpage.ShowTabRequestHandler(this.startPageControl_ShowProductsRequested);
			this.startPageControl.ShowToolsRequested += new Startpage.ShowTabRequestHandler(this.startPageControl_ShowToolsRequested);
			this.startPageControl.ShowSetupsRequested += new Startpage.ShowTabRequestHandler(this.startPageControl_ShowSetupsRequested);
			// 
			// navPageConnectionTests
			// 
			this.navPageConnectionTests.Caption = "navPageConnectionTests";
			this.navPageConnectionTests.Name = "navPageConnectionTests";
			this.navPageConnectionTests.Size = new System.Drawing.Size(598, 386);
			// 
			// navPageSetups
			// 
			this.navPageSetups.Caption = "navPageSetups";
			this.navPageSetups.Name = "navPageSetups";
			this.navPageSetups.Size = new System.Drawing.Size(598, 386);
			// 
			// navPageSettings
			// 
			this.navPageSettings.Caption = "navPageSettings";
			this.navPageSettings.Name = "navPageSettings";
			this.navPageSettings.Size = new System.Drawing.Size(598, 386);
			// 
			// navPageLicensing
			// 
			this.navPageLicensing.Caption = "navPageLicensing";
			this.navPageLicensing.Name = "navPageLicensing";
			this.navPageLicensing.Size = new System.Drawing.Size(598, 386);
			// 
			// navPageUserInformation
			// 
			this.navPageUserInformation.Caption = "navPageUserInformation";
			this.navPageUserInformation.Name = "navPageUserInformation";
			this.navPageUserInformation.Size = new System.Drawing.Size(598, 386);
			// 
			// navPageProducts
			// 
			this.navPageProducts.Caption = "navPageProducts";
			this.navPageProducts.Name = "navPageProducts";
			this.navPageProducts.Size = new System.Drawing.Size(598, 386);
			// 
			// accNavigation
			// 
			this.accNavigation.Dock = System.Windows.Forms.DockStyle.Left;
			this.accNavigation.Elements.AddRange(new DevExpress.XtraBars.Navigation.AccordionControlElement[] {
            this.accNavStartpage,
            this.accNavSetups,
            this.accNavProducts,
            this.accNavConnectionTests,
            this.accNavLicensing,
            this.accNavUserInformation,
            this.accNavSettings});
			this.accNavigation.Location = new System.Drawing.Point(0, 40);
			this.accNavigation.Name = "accNavigation";
			this.accNavigation.OptionsMinimizing.State = DevExpress.XtraBars.Navigation.AccordionControlState.Normal;
			this.accNavigation.ScrollBarMode = DevExpress.XtraBars.Navigation.ScrollBarMode.Default;
			this.accNavigation.Size = new System.Drawing.Size(40, 386);
			this.accNavigation.TabIndex = 1;
			this.accNavigation.ViewType = DevExpress.XtraBars.Navigation.AccordionControlViewType.HamburgerMenu;
			// 
			// accNavStartpage
			// 
			this.accNavStartpage.ImageOptions.Image = global::Produktassistent.Properties.Resources.compass_24px1;
			this.accNavStartpage.Name = "accNavStartpage";
			this.accNavStartpage.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
			this.accNavStartpage.Text = "Startseite";
			this.accNavStartpage.Click += new System.EventHandler(this.accNavStartpage_Click);
			// 
			// accNavSetups
			// 
			this.accNavSetups.ImageOptions.Image = global::Produktassistent.Properties.Resources.select_all_cloud_24px;
			this.accNavSetups.Name = "accNavSetups";
			this.accNavSetups.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
			this.accNavSetups.Text = "Setups";
			this.accNavSetups.Click += new System.EventHandler(this.accNavSetups_Click);
			// 
			// accNavProducts
			// 
			this.accNavProducts.ImageOptions.Image = global::Produktassistent.Properties.Resources.machine_learning_24px;
			this.accNavProducts.Name = "accNavProducts";
			this.accNavProducts.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
			this.accNavProducts.Text = "Produkte";
			this.accNavProducts.Visible = false;
			this.accNavProducts.Click += new System.EventHandler(this.accNavProducts_Click);
			// 
			// accNavConnectionTests
			// 
			this.accNavConnectionTests.ImageOptions.Image = global::Produktassistent.Properties.Resources.tools_24px1;
			this.accNavConnectionTests.Name = "accNavConnectionTests";
			this.accNavConnectionTests.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
			this.accNavConnectionTests.Text = "Tools";
			this.accNavConnectionTests.Click += new System.EventHandler(this.accNavConnectionTests_Click);
			// 
			// accNavLicensing
			// 
			this.accNavLicensing.ImageOptions.Image = global::Produktassistent.Properties.Resources.computer_desktop_key_24px;
			this.accNavLicensing.Name = "accNavLicensing";
			this.accNavLicensing.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
			this.accNavLicensing.Text = "Lizenz";
			this.accNavLicensing.Click += new System.EventHandler(this.accNavLicensing_Click);
			// 
			// accNavUserInformation
			// 
			this.accNavUserInformation.ImageOptions.Image = global::Produktassistent.Properties.Resources.user_id_ok_24px;
			this.accNavUserInformation.Name = "accNavUserInformation";
			this.accNavUserInformation.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
			this.accNavUserInformation.Text = "Nutzerdaten";
			this.accNavUserInformation.Click += new System.EventHandler(this.accNavUserInformation_Click);
			// 
			// accNavSettings
			// 
			this.accNavSettings.Hint = "Einstellungen";
			this.accNavSettings.ImageOptions.Image = global::Produktassistent.Properties.Resources.settings_options_24px1;
			this.accNavSettings.Name = "accNavSettings";
			this.accNavSettings.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
			this.accNavSettings.Text = "Einstellungen";
			this.accNavSettings.Click += new System.EventHandler(this.accNavSettings_Click);
			// 
			// fluentDesignFormControl1
			// 
			this.fluentDesignFormControl1.FluentDesignForm = this;
			this.fluentDesignFormControl1.Location = new System.Drawing.Point(0, 0);
			this.fluentDesignFormControl1.Name = "fluentDesignFormControl1";
			this.fluentDesignFormControl1.Size = new System.Drawing.Size(638, 40);
			this.fluentDesignFormControl1.TabIndex = 2;
			this.fluentDesignFormControl1.TabStop = false;
			// 
			// toggleSwitch1
			// 
			this.toggleSwitch1.Location = new System.Drawing.Point(28, 283);
			this.toggleSwitch1.Name = "toggleSwitch1";
			this.toggleSwitch1.Properties.OffText = "Off";
			this.toggleSwitch1.Properties.OnText = "On";
			this.toggleSwitch1.Size = new System.Drawing.Size(95, 24);
			this.toggleSwitch1.TabIndex = 2;
			// 
			// adornerUIManager
			// 
			this.adornerUIManager.Owner = this;
			// 
			// MainWindow
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(638, 426);
			this.ControlContainer = this.cntContent;
			this.Controls.Add(this.cntContent);
			this.Controls.Add(this.accNavigation);
			this.Controls.Add(this.toggleSwitch1);
			this.Controls.Add(this.fluentDesignFormControl1);
			this.FluentDesignFormControl = this.fluentDesignFormControl1;
			this.IconOptions.ShowIcon = false;
			this.LookAndFeel.SkinName = "Visual Studio 2013 Light";
			this.LookAndFeel.UseDefaultLookAndFeel = false;
			this.Name = "MainWindow";
			this.NavigationControl = this.accNavigation;
			this.Text = "Evrenia Produktassistent";
			this.Shown += new System.EventHandler(this.MainWindow_Shown);
			this.cntContent.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.navFrameContent)).EndInit();
			this.navFrameContent.ResumeLayout(false);
			this.navPageStart.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.accNavigation)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.fluentDesignFormControl1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.toggleSwitch1.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.adornerUIManager)).EndInit();
			this.ResumeLayout(false);

		}

		private DevExpress.XtraBars.FluentDesignSystem.FluentDesignFormContainer cntContent;
		private DevExpress.XtraBars.Navigation.AccordionControl accNavigation;
		private DevExpress.XtraBars.FluentDesignSystem.FluentDesignFormControl fluentDesignFormControl1;
		private DevExpress.XtraBars.Navigation.NavigationFrame navFrameContent;
		private DevExpress.XtraBars.Navigation.NavigationPage navPageStart;
		private DevExpress.XtraBars.Navigation.NavigationPage navPageConnectionTests;
		private Startpage startPageControl;
		private DevExpress.XtraBars.Navigation.AccordionControlElement accNavStartpage;
		private DevExpress.XtraBars.Navigation.AccordionControlElement accNavConnectionTests;
		private DevExpress.XtraBars.Navigation.NavigationPage navPageSetups;
		private DevExpress.XtraBars.Navigation.AccordionControlElement accNavSetups;
		private DevExpress.XtraBars.Navigation.NavigationPage navPageSettings;
		private DevExpress.XtraBars.Navigation.AccordionControlElement accNavSettings;
		private DevExpress.XtraBars.Navigation.AccordionControlElement accNavLicensing;
		private DevExpress.XtraBars.Navigation.NavigationPage navPageLicensing;
		private DevExpress.XtraBars.Navigation.AccordionControlElement accNavUserInformation;
		private DevExpress.XtraBars.Navigation.NavigationPage navPageUserInformation;
		private DevExpress.XtraBars.Navigation.NavigationPage navPageProducts;
		private DevExpress.XtraBars.Navigation.AccordionControlElement accNavProducts;
		private DevExpress.XtraEditors.ToggleSwitch toggleSwitch1;
		private DevExpress.Utils.VisualEffects.AdornerUIManager adornerUIManager;
		
		#endregion
	}
}
