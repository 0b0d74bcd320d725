/*
 * Shows a read-only product diagram, loaded from byte data the view model supplies, next to a
 * collapsible right pane that lists the selected product's documents. SetBindings must be called
 * before the diagram, grid or menus raise events, because those handlers use vm directly. The view
 * model's PropertyChanged drives the control: a new CurrentDiagram reloads the canvas, and IsBusy
 * or IsLoadingDetails show or close overlays. Going the other way, the selected diagram item and
 * focused document row are written back to the view model. The document grid is bound lazily, only
 * once the pane is first expanded.
 */
using DevExpress.Diagram.Core;
using DevExpress.XtraBars.Navigation;
using DevExpress.XtraDiagram;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraSplashScreen;
using DevExpressHelpers;
using Produktassistent.Products.Models;
using Produktassistent.Properties;
using Syroot.Windows.IO;
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Produktassistent.Products
{
    public class ProductsControl : UserControl
    {
        ProductsViewModel vm;
        IOverlaySplashScreenHandle splashHandle;
        IOverlaySplashScreenHandle detailSplashHandle;

        public ProductsControl()
        {
            InitializeComponent();
            // This runs before any document is loaded, so that LoadDocument can restore the
            // DiagramItem values that SetDiagramData reads from Tag properties. The registration
            // goes on a process-wide ObjectConverter instance, so it runs again for every control
            // created.
            DevExpress.Utils.Serializing.Helpers.ObjectConverter.Instance.RegisterConverter(new DevExpressHelpers.Converter.OneTypeObjectConverterWrapper(new CongaSupportModels.Products.DiagramItemConverter()));
        }

        public void SetBindings(ProductsViewModel vm)
        {
            // A null view model is rejected here rather than failing later inside an event
            // handler.
            this.vm = vm ?? throw new System.ArgumentNullException(nameof(vm));
            vm.DocumentDownloadStateChanged += VM_DocumentDownloadStateChanged;
            vm.PropertyChanged += VM_PropertyChanged;

            // PropertyBinding.CleanupBindings in Dispose removes this binding again.
            lblProductName.DataBindings.Add(new PropertyBinding(this, "Text", vm, nameof(ProductsViewModel.ProductName)));
        }

        /// <summary>
        /// Only three property names are acted on; changes to any other property are ignored.
        /// </summary>
        private void VM_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case nameof(vm.CurrentDiagram):
                    SetDiagramData();
                    break;
                case nameof(vm.IsBusy):
                    HandleOverlay();
                    break;
                case nameof(vm.IsLoadingDetails):
                    HandleDetailOverlay();
                    break;
                default:
                    break;
            }
        }

        private void SetDiagramData()
        {
            // The canvas is cleared first. If CurrentDiagram or its Data is null, the control then
            // shows an empty diagram rather than the previous one.
            diagramProducts.NewDocument();

            if (vm.CurrentDiagram?.Data == null)
                return;

            using (var stream = new MemoryStream(vm.CurrentDiagram.Data))
            {
                diagramProducts.LoadDocument(stream);
                // These view options are set after LoadDocument, so they apply to the freshly
                // loaded document.
                diagramProducts.OptionsView.ShowGrid = false;
                diagramProducts.OptionsView.ShowRulers = false;
            }

            // The page Tag is cast with as, so a missing or foreign tag yields null. When there is
            // no data, the early return leaves CurrentDiagramLinks at its previous value.
            vm.CurrentDiagramLinks = diagramProducts.Page.Tag as CongaSupportModels.Products.DiagramItem;
        }

        private void HandleOverlay()
        {
            // The overlay covers the whole background panel. The handle is kept so that the
            // matching IsBusy = false can close it.
            if (vm.IsBusy)
                splashHandle = SplashScreenManager.ShowOverlayForm(this.pnlBg, new OverlayWindowOptions(false, false));
            else
                SplashScreenManager.CloseOverlayForm(splashHandle);
        }

        private void HandleDetailOverlay()
        {
            // While the pane is collapsed, no overlay is shown. A shown overlay is closed when
            // loading ends, whatever the pane state is by then.
            if (vm.IsLoadingDetails)
            {
                if (navPaneRight.State != NavigationPaneState.Collapsed)
                    detailSplashHandle = SplashScreenManager.ShowOverlayForm(pnlProductDetails, new OverlayWindowOptions(false, false));
            }
            else if (detailSplashHandle != null)
            {
                SplashScreenManager.CloseOverlayForm(detailSplashHandle);
                // Clearing the handle makes a later IsLoadingDetails = false a no-op instead of
                // closing the same overlay twice.
                detailSplashHandle = null;
            }
        }

        private void VM_DocumentDownloadStateChanged(object sender, EventArgs e)
        {
            // Redrawing the grid raises CustomUnboundColumnData again, so the status icons follow
            // each document's new State.
            this.grdViewDocuments.RefreshData();
        }

        private void BindNavPaneRight()
        {
            // Pane events can arrive before SetBindings has stored a view model.
            if (vm == null)
                return;

            if (navPaneRight.State == NavigationPaneState.Collapsed)
                return;

            BindDetails();
        }

        /// <summary>
        /// The collapsed-pane check in BindNavPaneRight means ProductDocuments is not read until
        /// the pane is first opened.
        /// </summary>
        private void BindDetails()
        {
            // After the first binding, every later expand or page change returns here without
            // adding a duplicate binding.
            if (grdDocuments.DataBindings.Count > 0)
                return;

            grdDocuments.DataBindings.Add(new PropertyBinding(this, "DataSource", vm, nameof(vm.ProductDocuments)));
        }

        private async void diagramProducts_SelectionChanged(object sender, DiagramSelectionChangedEventArgs e)
        {
            // Clearing the selection leaves vm.SelectedItem unchanged.
            if (diagramProducts.SelectedItems.Count == 0) return;

            // With several items selected, only the last one counts. If its Tag is not a
            // DiagramItem, SelectedItem becomes null and the linked diagram load still runs.
            var item = diagramProducts.SelectedItems.LastOrDefault()?.Tag as CongaSupportModels.Products.DiagramItem;
            vm.SelectedItem = item;
            await vm.LoadLinkedDiagramAsync();
        }

        private void navPaneRight_StateChanged(object sender, StateChangedEventArgs e)
        {
            BindNavPaneRight();
        }

        private void navPaneRight_SelectedPageChanged(object sender, SelectedPageChangedEventArgs e)
        {
            BindNavPaneRight();
        }

        private async void diagramProducts_DoubleClick(object sender, EventArgs e)
        {
        }

        private async void diagramProducts_Click(object sender, EventArgs e)
        {
        }

        private void grdViewDocuments_FocusedRowObjectChanged(object sender, FocusedRowObjectChangedEventArgs e)
        {
            // The focused document feeds the view model's CanOpenSelectedDocument and
            // CanShowDocumentInExplorer, which ctxDocuments_Opening reads.
            vm.SelectedDocument = e.GetRowData<Document>();
        }

        private async void grdViewDocuments_DoubleClick(object sender, EventArgs e)
        {
            await vm.OpenSelectedDocumentAsync();
        }

        /// <summary>
        /// colDocumentState is the only column with an UnboundType, so this fills the status icon
        /// for each row of that column.
        /// </summary>
        private void grdViewDocuments_CustomUnboundColumnData(object sender, CustomColumnDataEventArgs e)
        {
            var doc = e.Row as Document;

            // A state outside these three leaves e.Value unset, and picDocumentType's NullText of
            // a single space shows an empty cell.
            switch (doc.State)
            {
                case DocumentStates.Available:
                    e.Value = Resources.button_ok;
                    break;
                case DocumentStates.Downloading:
                    e.Value = Resources.Internet_16;
                    break;
                case DocumentStates.NotAvailable:
                    e.Value = Resources.button_cancel;
                    break;
                default:
                    break;
            }
        }

        private async void ctxShowDocument_Click(object sender, EventArgs e)
        {
            await vm.OpenSelectedDocumentAsync();
        }

        private void ctxDocuments_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // The enabled states and text are recomputed each time the menu opens, so they reflect
            // the document focused at that moment.
            ctxShowDocument.Enabled = vm.CanOpenSelectedDocument;
            // A document with no LocalPath gets the download-and-show caption; one already stored
            // locally gets the plain show caption.
            ctxShowDocument.Text = string.IsNullOrWhiteSpace(vm.SelectedDocument?.LocalPath) ? "Herunterladen & Anzeigen" : "Anzeigen";
            ctxShowDocumentInExplorer.Enabled = vm.CanShowDocumentInExplorer;
        }

        private void ctxShowDocumentInExplorer_Click(object sender, EventArgs e)
        {
            vm.ShowSelectedDocumentInExplorer();
        }

        private void cmdNavigateToStartPage_Click(object sender, EventArgs e)
        {
            vm.NavigateBackToStartDiagramm();
        }

        protected override void Dispose(bool disposing)
        {
            // Unsubscribing stops the view model from calling into, and holding on to, a disposed
            // control. This step runs whatever the disposing flag is.
            if (vm != null)
            {
                vm.DocumentDownloadStateChanged -= VM_DocumentDownloadStateChanged;
                vm.PropertyChanged -= VM_PropertyChanged;
                PropertyBinding.CleanupBindings(this);
            }

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel pnlBg;
        private DevExpress.XtraBars.Navigation.NavigationPane navPaneRight;
        private DevExpress.XtraBars.Navigation.NavigationPage navPageDetails;
        private System.Windows.Forms.Panel pnlProductDetails;
        private DevExpress.XtraGrid.GridControl grdDocuments;
        private DevExpress.XtraGrid.Views.Grid.GridView grdViewDocuments;
        private DevExpress.XtraGrid.Columns.GridColumn colDocumentType;
        private DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit picDocumentType;
        private DevExpress.XtraGrid.Columns.GridColumn colDocumentName;
        private DevExpress.XtraEditors.LabelControl lblProductName;
        private DevExpress.XtraGrid.Columns.GridColumn colDocumentState;
        private System.Windows.Forms.Panel pnlHeader;
        private DevExpress.XtraEditors.PictureEdit picInfo;
        private DevExpress.XtraEditors.PictureEdit picHeader;
        private System.Windows.Forms.Label lblHeader;
        private DevExpress.XtraDiagram.DiagramControl diagramProducts;
        private System.Windows.Forms.ContextMenuStrip ctxDocuments;
        private System.Windows.Forms.ToolStripMenuItem ctxShowDocument;
        private System.Windows.Forms.ToolStripMenuItem ctxShowDocumentInExplorer;
        private DevExpress.XtraEditors.PictureEdit cmdNavigateToStartPage;

        /// <summary>
        /// Lays out the header, diagram and right pane. The diagram has every protection option off
        /// and is read-only. The pane starts collapsed at 46 pixels wide and opens to 353. The grid
        /// shows the TypeIcon field, the Name field and the unbound status column, with both image
        /// columns using picDocumentType.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductsControl));
            this.pnlBg = new System.Windows.Forms.Panel();
            this.diagramProducts = new DevExpress.XtraDiagram.DiagramControl();
            this.pnlHeader = new System.Windows.Forms.Panel();
            this.cmdNavigateToStartPage = new DevExpress.XtraEditors.PictureEdit();
            this.picInfo = new DevExpress.XtraEditors.PictureEdit();
            this.picHeader = new DevExpress.XtraEditors.PictureEdit();
            this.lblHeader = new System.Windows.Forms.Label();
            this.navPaneRight = new DevExpress.XtraBars.Navigation.NavigationPane();
            this.navPageDetails = new DevExpress.XtraBars.Navigation.NavigationPage();
            this.pnlProductDetails = new System.Windows.Forms.Panel();
            this.lblProductName = new DevExpress.XtraEditors.LabelControl();
            this.grdDocuments = new DevExpress.XtraGrid.GridControl();
            this.ctxDocuments = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.ctxShowDocument = new System.Windows.Forms.ToolStripMenuItem();
            this.ctxShowDocumentInExplorer = new System.Windows.Forms.ToolStripMenuItem();
            this.grdViewDocuments = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.colDocumentType = new DevExpress.XtraGrid.Columns.GridColumn();
            this.picDocumentType = new DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit();
            this.colDocumentName = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colDocumentState = new DevExpress.XtraGrid.Columns.GridColumn();
            this.pnlBg.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.diagramProducts)).BeginInit();
            this.pnlHeader.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cmdNavigateToStartPage.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picInfo.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picHeader.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.navPaneRight)).BeginInit();
            this.navPaneRight.SuspendLayout();
            this.navPageDetails.SuspendLayout();
            this.pnlProductDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdDocuments)).BeginInit();
            this.ctxDocuments.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdViewDocuments)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picDocumentType)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlBg
            // 
            this.pnlBg.Controls.Add(this.diagramProducts);
            this.pnlBg.Controls.Add(this.pnlHeader);
            this.pnlBg.Controls.Add(this.navPaneRight);
            this.pnlBg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlBg.Location = new System.Drawing.Point(0, 0);
            this.pnlBg.Name = "pnlBg";
            this.pnlBg.Size = new System.Drawing.Size(820, 514);
            this.pnlBg.TabIndex = 0;
            // 
            // diagramProducts
            // 
            this.diagramProducts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.diagramProducts.Location = new System.Drawing.Point(0, 32);
            this.diagramProducts.Name = "diagramProducts";
            this.diagramProducts.OptionsBehavior.SelectedStencils = new DevExpress.Diagram.Core.StencilCollection(new string[] {
            "BasicShapes",
            "BasicFlowchartShapes"});
            this.diagramProducts.OptionsBehavior.ShowQuickShapes = false;
            this.diagramProducts.OptionsProtection.AllowAddRemoveItems = false;
            this.diagramProducts.OptionsProtection.AllowAttachDetachConnectors = false;
            this.diagramProducts.OptionsProtection.AllowChangeConnectorsRoute = false;
            this.diagramProducts.OptionsProtection.AllowChangeConnectorsType = false;
            this.diagramProducts.OptionsProtection.AllowChangeContainerHeaderPadding = false;
            this.diagramProducts.OptionsProtection.AllowChangeContainerHeaderVisibility = false;
            this.diagramProducts.OptionsProtection.AllowChangeContainerPadding = false;
            this.diagramProducts.OptionsProtection.AllowChangeContainerStyle = false;
            this.diagramProducts.OptionsProtection.AllowChangeGridVisibility = false;
            this.diagramProducts.OptionsProtection.AllowChangeImage = false;
            this.diagramProducts.OptionsProtection.AllowChangeImageStretchMode = false;
            this.diagramProducts.OptionsProtection.AllowChangeItemBackground = false;
            this.diagramProducts.OptionsProtection.AllowChangeItemStroke = false;
            this.diagramProducts.OptionsProtection.AllowChangeItemStyle = false;
            this.diagramProducts.OptionsProtection.AllowChangeItemZOrder = false;
            this.diagramProducts.OptionsProtection.AllowChangeLineJumpSettings = false;
            this.diagramProducts.OptionsProtection.AllowChangePageBreaksVisibility = false;
            this.diagramProducts.OptionsProtection.AllowChangePageParameters = false;
            this.diagramProducts.OptionsProtection.AllowChangeRulerVisibility = false;
            this.diagramProducts.OptionsProtection.AllowChangeShapesParameter = false;
            this.diagramProducts.OptionsProtection.AllowChangeTextFont = false;
            this.diagramProducts.OptionsProtection.AllowChangeTextForeground = false;
            this.diagramProducts.OptionsProtection.AllowChangeTextHorizontalAlignment = false;
            this.diagramProducts.OptionsProtection.AllowChangeTextVerticalAlignment = false;
            this.diagramProducts.OptionsProtection.AllowChangeTheme = false;
            this.diagramProducts.OptionsProtection.AllowCopyItems = false;
            this.diagramProducts.OptionsProtection.AllowEditItems = false;
            this.diagramProducts.OptionsProtection.AllowFlipImage = false;
            this.diagramProducts.OptionsProtection.AllowMoveItems = false;
            this.diagramProducts.OptionsProtection.AllowResizeItems = false;
            this.diagramProducts.OptionsProtection.AllowRotateItems = false;
            this.diagramProducts.OptionsProtection.AllowUndoRedo = false;
            this.diagramProducts.OptionsProtection.AllowZoom = false;
            this.diagramProducts.OptionsProtection.IsReadOnly = true;
            this.diagramProducts.OptionsView.PaperKind = System.Drawing.Printing.PaperKind.Letter;
            this.diagramProducts.OptionsView.PropertiesPanelVisibility = DevExpress.Diagram.Core.PropertiesPanelVisibility.Closed;
            this.diagramProducts.OptionsView.ShowGrid = false;
            this.diagramProducts.OptionsView.ShowPageBreaks = false;
            this.diagramProducts.OptionsView.ShowPanAndZoomPanel = true;
            this.diagramProducts.OptionsView.ShowRulers = false;
            this.diagramProducts.Size = new System.Drawing.Size(774, 482);
            this.diagramProducts.TabIndex = 23;
            this.diagramProducts.Text = "diagramControl1";
            this.diagramProducts.SelectionChanged += new System.EventHandler<DevExpress.XtraDiagram.DiagramSelectionChangedEventArgs>(this.diagramProducts_SelectionChanged);
            this.diagramProducts.Click += new System.EventHandler(this.diagramProducts_Click);
            this.diagramProducts.DoubleClick += new System.EventHandler(this.diagramProducts_DoubleClick);
            // 
            // pnlHeader
            // 
            this.pnlHeader.BackColor = System.Drawing.Color.Silver;
            this.pnlHeader.Controls.Add(this.cmdNavigateToStartPage);
            this.pnlHeader.Controls.Add(this.picInfo);
            this.pnlHeader.Controls.Add(this.picHeader);
            this.pnlHeader.Controls.Add(this.lblHeader);
            this.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlHeader.Location = new System.Drawing.Point(0, 0);
            this.pnlHeader.Name = "pnlHeader";
            this.pnlHeader.Size = new System.Drawing.Size(774, 32);
            this.pnlHeader.TabIndex = 22;
            // 
            // cmdNavigateToStartPage
            // 
            this.cmdNavigateToStartPage.EditValue = resources.GetObject("cmdNavigateToStartPage.EditValue");
            this.cmdNavigateToStartPage.Location = new System.Drawing.Point(123, 4);
            this.cmdNavigateToStartPage.Name = "cmdNavigateToStartPage";
            this.cmdNavigateToStartPage.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.cmdNavigateToStartPage.Properties.Appearance.Options.UseBackColor = true;
            this.cmdNavigateToStartPage.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.cmdNavigateToStartPage.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.cmdNavigateToStartPage.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.cmdNavigateToStartPage.Size = new System.Drawing.Size(24, 24);
            this.cmdNavigateToStartPage.TabIndex = 25;
            this.cmdNavigateToStartPage.Click += new System.EventHandler(this.cmdNavigateToStartPage_Click);
            // 
            // picInfo
            // 
            this.picInfo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.picInfo.EditValue = resources.GetObject("picInfo.EditValue");
            this.picInfo.Location = new System.Drawing.Point(747, 3);
            this.picInfo.Name = "picInfo";
            this.picInfo.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picInfo.Properties.Appearance.Options.UseBackColor = true;
            this.picInfo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picInfo.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picInfo.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picInfo.Size = new System.Drawing.Size(24, 24);
            this.picInfo.TabIndex = 22;
            this.picInfo.ToolTip = "Hier können Sie eine Übersicht der Norvena-Produkte einsehen.\r\nAußerdem stehen hier zusätzliche Dokumente zum Download bereit.";
            this.picInfo.Visible = false;
            // 
            // picHeader
            // 
            this.picHeader.EditValue = global::Produktassistent.Properties.Resources.machine_learning_24px;
            this.picHeader.Location = new System.Drawing.Point(3, 4);
            this.picHeader.Name = "picHeader";
            this.picHeader.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picHeader.Properties.Appearance.Options.UseBackColor = true;
            this.picHeader.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picHeader.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picHeader.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picHeader.Size = new System.Drawing.Size(24, 24);
            this.picHeader.TabIndex = 24;
            // 
            // lblHeader
            // 
            this.lblHeader.AutoSize = true;
            this.lblHeader.Font = new System.Drawing.Font("Tahoma", 14F);
            this.lblHeader.Location = new System.Drawing.Point(33, 4);
            this.lblHeader.Name = "lblHeader";
            this.lblHeader.Size = new System.Drawing.Size(84, 23);
            this.lblHeader.TabIndex = 0;
            this.lblHeader.Text = "Produkte";
            // 
            // navPaneRight
            // 
            this.navPaneRight.Controls.Add(this.navPageDetails);
            this.navPaneRight.Dock = System.Windows.Forms.DockStyle.Right;
            this.navPaneRight.Location = new System.Drawing.Point(774, 0);
            this.navPaneRight.Name = "navPaneRight";
            this.navPaneRight.Pages.AddRange(new DevExpress.XtraBars.Navigation.NavigationPageBase[] {
            this.navPageDetails});
            this.navPaneRight.RegularSize = new System.Drawing.Size(353, 514);
            this.navPaneRight.SelectedPage = this.navPageDetails;
            this.navPaneRight.Size = new System.Drawing.Size(46, 514);
            this.navPaneRight.State = DevExpress.XtraBars.Navigation.NavigationPaneState.Collapsed;
            this.navPaneRight.TabIndex = 0;
            this.navPaneRight.Text = "navigationPane1";
            this.navPaneRight.StateChanged += new DevExpress.XtraBars.Navigation.StateChangedEventHandler(this.navPaneRight_StateChanged);
            this.navPaneRight.SelectedPageChanged += new DevExpress.XtraBars.Navigation.SelectedPageChangedEventHandler(this.navPaneRight_SelectedPageChanged);
            // 
            // navPageDetails
            // 
            this.navPageDetails.Caption = "Produktdetails";
            this.navPageDetails.Controls.Add(this.pnlProductDetails);
            this.navPageDetails.ImageOptions.SvgImage = ((DevExpress.Utils.Svg.SvgImage)(resources.GetObject("navPageDetails.ImageOptions.SvgImage")));
            this.navPageDetails.ImageOptions.SvgImageSize = new System.Drawing.Size(24, 24);
            this.navPageDetails.Name = "navPageDetails";
            this.navPageDetails.Size = new System.Drawing.Size(0, 0);
            // 
            // pnlProductDetails
            // 
            this.pnlProductDetails.Controls.Add(this.lblProductName);
            this.pnlProductDetails.Controls.Add(this.grdDocuments);
            this.pnlProductDetails.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlProductDetails.Location = new System.Drawing.Point(0, 0);
            this.pnlProductDetails.Name = "pnlProductDetails";
            this.pnlProductDetails.Size = new System.Drawing.Size(0, 0);
            this.pnlProductDetails.TabIndex = 0;
            // 
            // lblProductName
            // 
            this.lblProductName.Appearance.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblProductName.Appearance.Options.UseFont = true;
            this.lblProductName.Location = new System.Drawing.Point(3, 3);
            this.lblProductName.Name = "lblProductName";
            this.lblProductName.Size = new System.Drawing.Size(65, 19);
            this.lblProductName.TabIndex = 1;
            this.lblProductName.Text = "Produkt";
            // 
            // grdDocuments
            // 
            this.grdDocuments.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grdDocuments.ContextMenuStrip = this.ctxDocuments;
            this.grdDocuments.Location = new System.Drawing.Point(3, 28);
            this.grdDocuments.MainView = this.grdViewDocuments;
            this.grdDocuments.Name = "grdDocuments";
            this.grdDocuments.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.picDocumentType});
            this.grdDocuments.Size = new System.Drawing.Size(0, 0);
            this.grdDocuments.TabIndex = 0;
            this.grdDocuments.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.grdViewDocuments});
            // 
            // ctxDocuments
            // 
            this.ctxDocuments.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ctxShowDocument,
            this.ctxShowDocumentInExplorer});
            this.ctxDocuments.Name = "ctxDocuments";
            this.ctxDocuments.Size = new System.Drawing.Size(181, 48);
            this.ctxDocuments.Opening += new System.ComponentModel.CancelEventHandler(this.ctxDocuments_Opening);
            // 
            // ctxShowDocument
            // 
            this.ctxShowDocument.Image = global::Produktassistent.Properties.Resources.Dok_ok_16;
            this.ctxShowDocument.Name = "ctxShowDocument";
            this.ctxShowDocument.Size = new System.Drawing.Size(180, 22);
            this.ctxShowDocument.Text = "Anzeigen";
            this.ctxShowDocument.Click += new System.EventHandler(this.ctxShowDocument_Click);
            // 
            // ctxShowDocumentInExplorer
            // 
            this.ctxShowDocumentInExplorer.Image = global::Produktassistent.Properties.Resources.folder_open;
            this.ctxShowDocumentInExplorer.Name = "ctxShowDocumentInExplorer";
            this.ctxShowDocumentInExplorer.Size = new System.Drawing.Size(180, 22);
            this.ctxShowDocumentInExplorer.Text = "In Explorer anzeigen";
            this.ctxShowDocumentInExplorer.Click += new System.EventHandler(this.ctxShowDocumentInExplorer_Click);
            // 
            // grdViewDocuments
            // 
            this.grdViewDocuments.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.colDocumentType,
            this.colDocumentName,
            this.colDocumentState});
            this.grdViewDocuments.GridControl = this.grdDocuments;
            this.grdViewDocuments.Name = "grdViewDocuments";
            this.grdViewDocuments.OptionsBehavior.Editable = false;
            this.grdViewDocuments.OptionsView.ShowGroupPanel = false;
            this.grdViewDocuments.OptionsView.ShowIndicator = false;
            this.grdViewDocuments.FocusedRowObjectChanged += new DevExpress.XtraGrid.Views.Base.FocusedRowObjectChangedEventHandler(this.grdViewDocuments_FocusedRowObjectChanged);
            this.grdViewDocuments.CustomUnboundColumnData += new DevExpress.XtraGrid.Views.Base.CustomColumnDataEventHandler(this.grdViewDocuments_CustomUnboundColumnData);
            this.grdViewDocuments.DoubleClick += new System.EventHandler(this.grdViewDocuments_DoubleClick);
            // 
            // colDocumentType
            // 
            this.colDocumentType.Caption = "Typ";
            this.colDocumentType.ColumnEdit = this.picDocumentType;
            this.colDocumentType.FieldName = "TypeIcon";
            this.colDocumentType.Name = "colDocumentType";
            this.colDocumentType.OptionsColumn.FixedWidth = true;
            this.colDocumentType.Visible = true;
            this.colDocumentType.VisibleIndex = 0;
            this.colDocumentType.Width = 35;
            // 
            // picDocumentType
            // 
            this.picDocumentType.Name = "picDocumentType";
            this.picDocumentType.NullText = " ";
            this.picDocumentType.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            // 
            // colDocumentName
            // 
            this.colDocumentName.Caption = "Dokument";
            this.colDocumentName.FieldName = "Name";
            this.colDocumentName.Name = "colDocumentName";
            this.colDocumentName.Visible = true;
            this.colDocumentName.VisibleIndex = 1;
            this.colDocumentName.Width = 183;
            // 
            // colDocumentState
            // 
            this.colDocumentState.Caption = "Status";
            this.colDocumentState.ColumnEdit = this.picDocumentType;
            this.colDocumentState.FieldName = "colDocumentState";
            this.colDocumentState.Name = "colDocumentState";
            this.colDocumentState.OptionsColumn.FixedWidth = true;
            this.colDocumentState.UnboundType = DevExpress.Data.UnboundColumnType.Object;
            this.colDocumentState.Visible = true;
            this.colDocumentState.VisibleIndex = 2;
            this.colDocumentState.Width = 30;
            // 
            // ProductsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlBg);
            this.Name = "ProductsControl";
            this.Size = new System.Drawing.Size(820, 514);
            this.pnlBg.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.diagramProducts)).EndInit();
            this.pnlHeader.ResumeLayout(false);
            this.pnlHeader.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cmdNavigateToStartPage.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picInfo.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picHeader.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.navPaneRight)).EndInit();
            this.navPaneRight.ResumeLayout(false);
            this.navPageDetails.ResumeLayout(false);
            this.pnlProductDetails.ResumeLayout(false);
            this.pnlProductDetails.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdDocuments)).EndInit();
            this.ctxDocuments.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grdViewDocuments)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picDocumentType)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
