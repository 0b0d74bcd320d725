/*
 * Start page control that turns clicks on its setup, tool and product tiles into request events
 * for a host, and shows news from a StartpageViewModel in a flyout. The host passes the view model
 * through SetBindings and an adorner manager through SetAdornerManager. The badge count reads the
 * view model, so SetBindings has to come first. Changes to IsBusy toggle a busy overlay and
 * changes to News refresh the badge. The news grid itself is bound only when the flyout is first
 * opened.
 */
using CongaSupportModels.News;
using System;
using System.Linq;
using System.Windows.Forms;

namespace Produktassistent.Controls
{
    public partial class Startpage : UserControl
    {
        public Startpage()
        {
            InitializeComponent();

            // The products tile starts hidden and is shown only for a customer id from 1 to 999;
            // with no customer settings it stays hidden.
            if (Globals.CustomerSettings != null && Globals.CustomerSettings.CustomerId > 0 && Globals.CustomerSettings.CustomerId < 1000)
            {
                picProducts.Visible = true;
                lblProducts.Visible = true;

            }
        }

        public void SetAdornerManager(DevExpress.Utils.VisualEffects.AdornerUIManager adornerUIManager)
        {
            _badgeManager = adornerUIManager;

            CreateBadge();

            SetNewsBadge();
        }

        private void CreateBadge()
        {
            // Without a manager no badge is created, and SetNewsBadge then does nothing.
            if (_badgeManager != null)
            {
                DevExpress.Utils.VisualEffects.Badge badgeNews = new DevExpress.Utils.VisualEffects.Badge();
                badgeNews.TargetElement = cmdOpenFlyoutNews;
                badgeNews.Properties.Location = System.Drawing.ContentAlignment.TopRight;
                badgeNews.Visible = true;
                _badgeNews = badgeNews;
                _badgeManager.Elements.Add(badgeNews);
            }
        }

        #region Binding

        StartpageViewModel vm;
        
        public void SetBindings(StartpageViewModel vm)
        {
            // The handler stays attached from here until Dispose removes it.
            this.vm = vm ?? throw new ArgumentNullException(nameof(vm));

            vm.PropertyChanged += VM_PropertyChanged;
        }

        private void SetNewsBindings(StartpageViewModel vm)
        {
            // The count check keeps repeated flyout openings from adding a second binding for the
            // same property.
            if (vm != null && grdNews.DataBindings.Count == 0)
            {
                grdNews.DataBindings.Add(new PropertyBinding(this, nameof(grdNews.DataSource), vm, nameof(vm.News)));
            }
        }

        private void VM_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case nameof(StartpageViewModel.IsBusy):
                    HandleOverlay();
                    break;
                case nameof(StartpageViewModel.News):
                    SetNewsBadge();
                    break;
            }
        }

        private void SetNewsBadge()
        {
             if (_badgeNews != null)
            {
                // An empty or null list hides the badge; with three entries, for example, the
                // badge shows the text "3".
                if (vm.News != null && vm.News.Count() > 0)
                {
                    _badgeNews.Visible = true;
                    _badgeNews.Properties.Text = vm.News.Count().ToString();
                }
                else
                {
                    _badgeNews.Visible = false;
                }
            }
        }

        private DevExpress.XtraSplashScreen.IOverlaySplashScreenHandle splashHandle;
        private void HandleOverlay()
        {
            if (vm.IsBusy)
            {
                // The handle is kept so the later close call can remove this same overlay.
                splashHandle = DevExpress.XtraSplashScreen.SplashScreenManager.ShowOverlayForm(this, new DevExpress.XtraSplashScreen.OverlayWindowOptions(false, false));
            }
            else
            {
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseOverlayForm(splashHandle);
            }
        }
        #endregion

        #region Page navigation events
        public delegate void ShowTabRequestHandler();

        public event ShowTabRequestHandler ShowProductsRequested;
        /// <summary>
        /// The image and label of each tile raise the same event, so either one can be clicked.
        /// </summary>
        private void picProducts_Click(object sender, EventArgs e)
        {
            ShowProductsRequested?.Invoke();
        }

        private void lblProducts_Click(object sender, EventArgs e)
        {
            ShowProductsRequested?.Invoke();
        }

        public event ShowTabRequestHandler ShowToolsRequested;

        private void picTools_Click(object sender, EventArgs e)
        {
            ShowToolsRequested?.Invoke();
        }

        private void lblTools_Click(object sender, EventArgs e)
        {
            ShowToolsRequested?.Invoke();
        }

        public event ShowTabRequestHandler ShowSetupsRequested;
        private void picSetups_Click(object sender, EventArgs e)
        {
            ShowSetupsRequested?.Invoke();
        }

        private void lblSetups_Click(object sender, EventArgs e)
        {
            ShowSetupsRequested?.Invoke();
        }

        #endregion

        #region News handling
        private void tvNews_CustomUnboundColumnData(object sender, DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs e)
        {
            // Fills the unbound "Sichtbar ab" column. Only the date part is compared, so an entry
            // from today at any hour shows "Heute" and one from the day before shows "Gestern".
            // Older or future entries show the date as dd.MM.yyyy.
            NewsEntry newsEntry = (NewsEntry)e.Row;
            DateTime today = DateTime.Now.Date;
            DateTime visibleFromDate = newsEntry.VisibleFrom.Date;
            if (today == visibleFromDate)
            {
                e.Value = "Heute";
            }
            else if (visibleFromDate == today.AddDays(-1))
            {
                e.Value = "Gestern";
            }
            else
            {
                e.Value = visibleFromDate.ToString("dd.MM.yyyy");
            }
        }

        private void cmdOpenFlyoutNews_Click(object sender, EventArgs e)
        {
            // Binding after showing the flyout means the grid gets its data source only when the
            // user first opens the news.
            flyoutPanelNews.ShowBeakForm();

            SetNewsBindings(vm);
        }
        #endregion


    }
}
