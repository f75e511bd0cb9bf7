using SelnoTix.UIUtilities.TelerikExtensions;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using IO = System.IO;
using Telerik.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for RouteView.xaml
    /// </summary>
    public partial class RouteView : UserControl
    {
        // boolean on whether this is the first time through
        private bool m_FirstTime = true;

        /// <summary>
        /// constructor
        /// </summary>
        public RouteView() : base()
        {
            InitializeComponent();
            this.Loaded += RouteView_Loaded;
            this.IsVisibleChanged += RouteView_IsVisibleChanged;
        }

        /// <summary>
        /// when the route view is made visible set the focus to the tab control
        /// </summary>
        /// <param name="sender">source of event</param>
        /// <param name="e">event details</param>
        private void RouteView_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // This tests Visibility rather than the new IsVisible value, so it also runs when the
            // view becomes hidden through a parent while its own Visibility stays Visible.
            if (this.Visibility == Visibility.Visible)
            {
                tabControl.Focus();
                // With no tab selected the grid focus logic has nothing to act on, so the first
                // tab is picked.
                if (tabControl.SelectedIndex<0)
                {
                    tabControl.SelectedIndex = 0;
                }

            }
        }

        /// <summary>
        /// Called when we load the view so that we can load the settings for the user.
        /// </summary>
        /// <param name="sender">source of event</param>
        /// <param name="e">event details</param>
        private void RouteView_Loaded(object sender, RoutedEventArgs e)
        {
            // Loads the settings for the various route grids

           
            //RouteGridView_Destination
            if (destinationRoutesView.RadGridViewSettings == null)
            {
                // The key names both the embedded default layout file and the settings entry, so
                // renaming one means renaming the embedded resource too.
                string resourceKeyName = "RouteViewGrid_Destination";
                string layout = GetResourceText(resourceKeyName + ".xml");
                // Settings are only created when none exist, so loading again does not replace a
                // layout already in use; pdpRouteView gets no settings here.
                destinationRoutesView.RadGridViewSettings = new RadGridViewSettings(this.Parent.ParentOfType<FlightView>(), destinationRoutesView.RouteRadGridView, layout, resourceKeyName);
            }

            //RouteGridView_Alternate1
            if (alt1RouteView.RadGridViewSettings == null)
            {
                string resourceKeyName = "RouteViewGrid_Alternate1";
                string layout = GetResourceText(resourceKeyName + ".xml");
                alt1RouteView.RadGridViewSettings = new RadGridViewSettings(this.Parent.ParentOfType<FlightView>(), alt1RouteView.RouteRadGridView, layout, resourceKeyName);
            }

            //RouteGridView_Alternate2
            if (alt2RouteView.RadGridViewSettings == null)
            {
                string resourceKeyName = "RouteViewGrid_Alternate2";
                string layout = GetResourceText(resourceKeyName + ".xml");
                alt2RouteView.RadGridViewSettings = new RadGridViewSettings(this.Parent.ParentOfType<FlightView>(), alt2RouteView.RouteRadGridView, layout, resourceKeyName);
            }

            //rRouteGridView_DepartureAlternate
            if (daltRouteView.RadGridViewSettings == null)
            {
                string resourceKeyName = "RouteViewGrid_DepartureAlternate";
                string layout = GetResourceText(resourceKeyName + ".xml");
                daltRouteView.RadGridViewSettings = new RadGridViewSettings(this.Parent.ParentOfType<FlightView>(), daltRouteView.RouteRadGridView, layout, resourceKeyName);
            }
            // Focusing the tab control raises GotFocus, which puts the selected tab's grid in
            // focus the first time.
            tabControl.Focus();
        }

        /// <summary>
        /// Takes a resource string and returns the contents as a string.
        /// </summary>
        /// <param name="resourceFileName">the resource to read</param>
        /// <returns>the contents of the resource as a string</returns>
        private string GetResourceText(string resourceFileName)
        {
            string resourceText = string.Empty;
            // A missing resource gives a null stream, and the StreamReader constructor throws on
            // it, so every layout named here must be embedded under this prefix.
            using (IO.Stream stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("SelnoTix.FlightPlanning.Resources."+resourceFileName))
            using (IO.StreamReader sr = new IO.StreamReader(stream))
            {
                resourceText = sr.ReadToEnd();
            }
            return resourceText;
         }

        /// <summary>
        /// Handles the selection changed event on the tab control
        /// </summary>
        /// <param name="sender">Source of the event</param>
        /// <param name="e">Event details</param>
        private void TabControl_OnSelectionChanged(object sender, RadSelectionChangedEventArgs e)
        {
            RadTabControl rtc = sender as RadTabControl;
            if (rtc == null) return;
            SetRadGridViewFocus(rtc);
        }

        /// <summary>
        /// Handles the got focus event on the tab control
        /// </summary>
        /// <param name="sender">source of event</param>
        /// <param name="e">event  details</param>
        private void TabControl_OnGotFocus(object sender, RoutedEventArgs e)
        {
            RadTabControl rtc = sender as RadTabControl;
            if (rtc == null) return;
            SetRadGridViewFocus(rtc);
        }

        /// <summary>
        /// Makes sure that the RadGridView of the selected tab is focused.
        /// </summary>
        /// <param name="tabControl"></param>
        private void SetRadGridViewFocus(RadTabControl tabControl )
        {
            // we use this to initially get the focus so that down arrow and up arrow keys work
            // and then set it so that the focus doesn't get lost when arrow keys are use.
            RadTabItem rti = tabControl.SelectedItem as RadTabItem;
            if (rti == null) return;
            RouteViewGrid routeViewGrid = rti.Content as RouteViewGrid;
            if (routeViewGrid == null) return;
            // Only the first call moves focus into the grid; after that, tab changes and focus
            // events leave focus where the user put it.
            if (m_FirstTime)
            {
                routeViewGrid.RouteRadGridView.Focus();
                m_FirstTime = false;
            }
        }

        /// <summary>
        /// If the down or up arrow key is pressed when a Tab Item has focus do something useful
        /// </summary>
        /// <param name="sender">source of event</param>
        /// <param name="e">event details</param>
        private void RadTabItem_OnKeyDown(object sender, KeyEventArgs e)
        {
            if(e.Key==Key.Down||e.Key==Key.Up)
            {
                RadTabItem rti = sender as RadTabItem;
                if (rti == null) return;
                RouteViewGrid routeViewGrid = rti.Content as RouteViewGrid;
                if (routeViewGrid == null) return;
                // An arrow key on a tab selects the first row when none is selected, so the grid
                // has a row to move from once it is focused.
                if (routeViewGrid.RouteRadGridView.SelectedItems.Count==0 && routeViewGrid.RouteRadGridView.Items.Count>0)
                {
                    routeViewGrid.RouteRadGridView.SelectedItems.Add(routeViewGrid.RouteRadGridView.Items[0]);
                }
                routeViewGrid.RouteRadGridView.Focus();
            }
        }
    }
}
