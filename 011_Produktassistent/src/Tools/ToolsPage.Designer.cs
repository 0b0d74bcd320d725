using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Tile;
using Produktassistent.Controls;
using Produktassistent.Properties;

namespace Produktassistent.Tools {
    partial class ToolsPage {
        /// <summary> 
        /// Erforderliche Designervariable.
        /// </summary>
        private IContainer components = null;

        /// <summary> 
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent() {
            DevExpress.XtraEditors.TableLayout.TableRowDefinition tableRowDefinition1 = new DevExpress.XtraEditors.TableLayout.TableRowDefinition();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement _tileViewItemText = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            DevExpress.XtraGrid.Views.Tile.TileViewItemElement _tileViewItemIcon;
            this.tvPageName = new DevExpress.XtraGrid.Columns.TileViewColumn();
            this.pnlHeader = new System.Windows.Forms.Panel();
            this.picHeader = new DevExpress.XtraEditors.PictureEdit();
            this.lblHeader = new System.Windows.Forms.Label();
            this.grdToolPages = new DevExpress.XtraGrid.GridControl();
            this.tvPages = new DevExpress.XtraGrid.Views.Tile.TileView();
            this.pnlTool = new System.Windows.Forms.Panel();
            this.lblSelectTool = new System.Windows.Forms.Label();
            this.pnlHeader.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeader.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grdToolPages)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.tvPages)).BeginInit();
            this.pnlTool.SuspendLayout();
            this.SuspendLayout();
            // 
            // tvPageName
            // 
            this.tvPageName.Caption = "Tool";
            this.tvPageName.FieldName = "Name";
            this.tvPageName.Name = "tvPageName";
            this.tvPageName.Visible = true;
            this.tvPageName.VisibleIndex = 0;
            // 
            // pnlHeader
            // 
            this.pnlHeader.BackColor = System.Drawing.Color.Silver;
            this.pnlHeader.Controls.Add(this.picHeader);
            this.pnlHeader.Controls.Add(this.lblHeader);
            this.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlHeader.Location = new System.Drawing.Point(0, 0);
            this.pnlHeader.Name = "pnlHeader";
            this.pnlHeader.Size = new System.Drawing.Size(761, 32);
            this.pnlHeader.TabIndex = 0;
            // 
            // picHeader
            // 
            this.picHeader.EditValue = global::Produktassistent.Properties.Resources.tools_24px;
            this.picHeader.Location = new System.Drawing.Point(3, 5);
            this.picHeader.Name = "picHeader";
            this.picHeader.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.picHeader.Properties.Appearance.Options.UseBackColor = true;
            this.picHeader.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.picHeader.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
            this.picHeader.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
            this.picHeader.Size = new System.Drawing.Size(24, 24);
            this.picHeader.TabIndex = 26;
            // 
            // lblHeader
            // 
            this.lblHeader.AutoSize = true;
            this.lblHeader.Font = new System.Drawing.Font("Tahoma", 14F);
            this.lblHeader.Location = new System.Drawing.Point(33, 5);
            this.lblHeader.Name = "lblHeader";
            this.lblHeader.Size = new System.Drawing.Size(53, 23);
            this.lblHeader.TabIndex = 25;
            this.lblHeader.Text = "Tools";
            // 
            // grdToolPages
            // 
            this.grdToolPages.Dock = System.Windows.Forms.DockStyle.Left;
            this.grdToolPages.Location = new System.Drawing.Point(0, 32);
            this.grdToolPages.MainView = this.tvPages;
            this.grdToolPages.Name = "grdToolPages";
            this.grdToolPages.Size = new System.Drawing.Size(291, 470);
            this.grdToolPages.TabIndex = 1;
            this.grdToolPages.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.tvPages});
            // 
            // tvPages
            // 
            this.tvPages.Appearance.ItemNormal.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.tvPages.Appearance.ItemNormal.Options.UseBackColor = true;
            this.tvPages.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.tvPageName});
            this.tvPages.GridControl = this.grdToolPages;
            this.tvPages.Name = "tvPages";
            this.tvPages.OptionsTiles.ColumnCount = 1;
            this.tvPages.OptionsTiles.LayoutMode = DevExpress.XtraGrid.Views.Tile.TileViewLayoutMode.List;
            this.tvPages.OptionsTiles.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.tvPages.OptionsTiles.Padding = new System.Windows.Forms.Padding(11);
            this.tvPages.OptionsTiles.RowCount = 0;
            this.tvPages.OptionsTiles.VerticalContentAlignment = DevExpress.Utils.VertAlignment.Top;
            this.tvPages.TileRows.Add(tableRowDefinition1);
            this.tvPages.ItemClick += new DevExpress.XtraGrid.Views.Tile.TileViewItemClickEventHandler(this.tvPages_ItemClick);
            this.tvPages.ItemCustomize += new DevExpress.XtraGrid.Views.Tile.TileViewItemCustomizeEventHandler(this.tvPages_ItemCustomize);
            // 
            // _tileViewItemText
            // 
            _tileViewItemText.Appearance.Normal.Font = new System.Drawing.Font("Tahoma", 14F);
            _tileViewItemText.Appearance.Normal.Options.UseFont = true;
            _tileViewItemText.Column = this.tvPageName;
            _tileViewItemText.Text = "tvPageName";
            _tileViewItemText.TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter;
            // 
            // _tileViewItemIcon
            // 
            _tileViewItemIcon = new DevExpress.XtraGrid.Views.Tile.TileViewItemElement();
            _tileViewItemIcon.ImageOptions.Image = global::Produktassistent.Properties.Resources.cloud_ok_16;
            _tileViewItemIcon.ImageOptions.ImageAlignment = DevExpress.XtraEditors.TileItemContentAlignment.TopLeft;
            _tileViewItemIcon.ImageOptions.ImageLocation = new System.Drawing.Point(5, 5);
            _tileViewItemIcon.ImageOptions.ImageScaleMode = DevExpress.XtraEditors.TileItemImageScaleMode.ZoomInside;
            _tileViewItemIcon.ImageOptions.ImageSize = new System.Drawing.Size(24, 24);
            _tileViewItemIcon.Name = "elmIcon";
            _tileViewItemIcon.Text = "";
            this.tvPages.TileTemplate.Add(_tileViewItemText);
            this.tvPages.TileTemplate.Add(_tileViewItemIcon);
            // 
            // pnlTool
            // 
            this.pnlTool.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlTool.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlTool.Controls.Add(this.lblSelectTool);
            this.pnlTool.Location = new System.Drawing.Point(297, 38);
            this.pnlTool.Name = "pnlTool";
            this.pnlTool.Size = new System.Drawing.Size(461, 461);
            this.pnlTool.TabIndex = 2;
            // 
            // lblSelectTool
            // 
            this.lblSelectTool.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lblSelectTool.AutoSize = true;
            this.lblSelectTool.Font = new System.Drawing.Font("Microsoft Sans Serif", 14F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSelectTool.Location = new System.Drawing.Point(43, 200);
            this.lblSelectTool.Name = "lblSelectTool";
            this.lblSelectTool.Size = new System.Drawing.Size(366, 24);
            this.lblSelectTool.TabIndex = 0;
            this.lblSelectTool.Text = "Bitte das zu verwendende Tool auswählen";
            // 
            // ToolsPage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlTool);
            this.Controls.Add(this.grdToolPages);
            this.Controls.Add(this.pnlHeader);
            this.Name = "ToolsPage";
            this.Size = new System.Drawing.Size(761, 502);
            this.pnlHeader.ResumeLayout(false);
            this.pnlHeader.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeader.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grdToolPages)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.tvPages)).EndInit();
            this.pnlTool.ResumeLayout(false);
            this.pnlTool.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private Panel pnlHeader;
        private PictureEdit picHeader;
        private Label lblHeader;
        private GridControl grdToolPages;
        private TileView tvPages;
        private TileViewColumn tvPageName;
        private Panel pnlTool;
        private Label lblSelectTool;
    }
}
