/*
 * A WPF text box that offers ATC route suggestions in a popup list while the user types. Each text
 * change asks a lazily built ATCRouteStringHelper for flight-level changes, corrections and
 * predictions, and lists them in that order with separators between groups. Picking an entry by
 * keyboard or mouse lets the helper decide whether to rewrite the text, then pushes Text to its
 * binding source. A special entry swaps the list for flight levels around Flightlevel. Changing
 * any route-context dependency property drops the cached helper so the next lookup rebuilds it
 * from the new values.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Business.Logic.Aviation.Route;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;

namespace SelnoTix.UIUtilities.AutoCompleteATCRouteTextBox
{
    /// <summary>
    /// Interaction logic for AutoCompleteATCRouteTextBox.xaml
    /// </summary>
    public partial class AutoCompleteATCRouteTextBox : TextBox
    {
        #region Dependency properties
        public static readonly DependencyProperty RouteParserProperty = DependencyProperty.Register("RouteParser", typeof(IATCRouteResolver), typeof(AutoCompleteATCRouteTextBox), new PropertyMetadata(null, OnRouteContextChanged));
        public static readonly DependencyProperty DepartureAirportProperty = DependencyProperty.Register("DepartureAirport", typeof(IAirport), typeof(AutoCompleteATCRouteTextBox), new PropertyMetadata(null, OnRouteContextChanged));
        public static readonly DependencyProperty DestinationAirportProperty = DependencyProperty.Register("DestinationAirport", typeof(IAirport), typeof(AutoCompleteATCRouteTextBox), new PropertyMetadata(null, OnRouteContextChanged));
        /// <summary>
        /// Defaults to 0; GenerateFlightlevelList builds its list around this value.
        /// </summary>
        public static readonly DependencyProperty FlightlevelProperty = DependencyProperty.Register("Flightlevel", typeof(int), typeof(AutoCompleteATCRouteTextBox), new PropertyMetadata(0, OnRouteContextChanged));
        public static readonly DependencyProperty FlightRulesProperty = DependencyProperty.Register("FlightRules", typeof(IEFlightRules), typeof(AutoCompleteATCRouteTextBox), new PropertyMetadata(null, OnRouteContextChanged));

        /// <summary>
        /// Clearing the field is enough: the AtcRouteStringHelper getter builds a new helper from
        /// the current property values on its next use, for example the next text change.
        /// </summary>
        private static void OnRouteContextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is AutoCompleteATCRouteTextBox box)
            {
                box.m_AtcRouteStringHelper = null;
            }
        }
        #endregion

        #region Struct/private variables

        /// <summary>
        /// Sentinel entry: choosing an item with exactly this text opens the flight-level list
        /// instead of editing the route.
        /// </summary>
        private const string FlightLevelChangeItemText = "CHANGE FLIGHTLEVEL...";

        /// <summary>
        /// Set in OnApplyTemplate; OnTextChanged and OnChangeFlightlevelRequested return early
        /// before then, because the named template parts they use exist only once a template is
        /// applied.
        /// </summary>
        private bool _loaded;
        /// <summary>
        /// Route parsed from the most recent text change; Escape in the list restores it.
        /// </summary>
        private string _lastRoute;
        /// <summary>
        /// Popup open state saved when the window deactivates and restored when it activates again.
        /// </summary>
        private bool prevState;
        #endregion

        /// <summary>
        /// Template parts are looked up by name on every access, so each yields null when the
        /// template lacks that part.
        /// </summary>
        private Popup Popup => Template.FindName("PART_Popup", this) as Popup;
        private ListBox ItemList => Template.FindName("PART_ItemList", this) as ListBox;
        private Grid Root => Template.FindName("root", this) as Grid;
        private ScrollViewer Host => Template.FindName("PART_ContentHost", this) as ScrollViewer;

        private ATCRouteStringHelper m_AtcRouteStringHelper;

        #region Constructors

        public AutoCompleteATCRouteTextBox()
        {
            InitializeComponent();
        }
        #endregion
        #region Overridden methods
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            _loaded = true;
            // Handlers are attached here rather than in the constructor because ItemList and Popup
            // come from the template.
            KeyDown += AutoCompleteTextBox_KeyDown;
            PreviewKeyDown += AutoCompleteTextBox_PreviewKeyDown;

            ItemList.PreviewMouseDown += ItemList_PreviewMouseDown;
            ItemList.KeyDown += ItemList_KeyDown;

            Popup.CustomPopupPlacementCallback += Repositioning;
            var window = GetParentWindow();
            if (window != null)
            {
                // The popup is closed while the window is inactive; prevState remembers whether it
                // was open so activation reopens it only in that case.
                window.Deactivated += (a, b) =>
                {
                    prevState = Popup.IsOpen;
                    Popup.IsOpen = false;
                };
                window.Activated += (a, b) =>
                {
                    Popup.IsOpen = prevState;
                };
            }
        }

        #endregion

        #region privates
        /// <summary>
        /// Walks up the logical tree until a Window is found; returns null when there is none, and
        /// then no activation handlers are hooked.
        /// </summary>
        private Window GetParentWindow()
        {
            DependencyObject dep = this;
            while (dep != null && !(dep as Window != null))
                dep = LogicalTreeHelper.GetParent(dep);
            return dep as Window;
        }
        /// <summary>
        /// Returns one placement just below the root grid: with offset (0,0) and a root 24 pixels
        /// high, the popup's corner lands at (0.01, 24).
        /// </summary>
        private CustomPopupPlacement[] Repositioning(Size popupSize, Size targetSize, Point offset)
        {
            return new[]
            {
                new CustomPopupPlacement(new Point(0.01 - offset.X, Root.ActualHeight - offset.Y), PopupPrimaryAxis.None)
            };
        }

        /// <summary>
        /// Runs before the text box handles the key, so arrow and page keys move focus into a
        /// non-empty suggestion list instead of moving the caret; keys already coming from a list
        /// item are left to the list.
        /// </summary>
        private void AutoCompleteTextBox_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (ItemList.Items.Count > 0 && !(e.OriginalSource is ListBoxItem))
            {
                switch (e.Key)
                {
                    case Key.Down:
                    case Key.Up:
                    case Key.PageUp:
                    case Key.PageDown:
                        ItemList.Focus();
                        // Selection always restarts at the first entry.
                        ItemList.SelectedIndex = 0;
                        // The container may not be generated yet, so a null result simply skips
                        // focusing it.
                        var item = ItemList.ItemContainerGenerator.ContainerFromIndex(ItemList.SelectedIndex) as ListBoxItem;
                        item?.Focus();
                        e.Handled = true;
                        break;
                }
            }
        }
        /// <summary>
        /// Only keys raised from a list item are handled; Handled is set up front and reset in the
        /// default branch, so the closing block runs only for accept keys and Escape.
        /// </summary>
        private void ItemList_KeyDown(object sender, KeyEventArgs e)
        {
            var item = e.OriginalSource as ListBoxItem;
            if (item == null)
            {
                return;
            }

            e.Handled = true;
            switch (e.Key)
            {
                case Key.Tab:
                case Key.Return:
                case Key.Space:
                    // Separators sit in a ListBoxItem whose content is not a string, so they
                    // become an empty string that UpdateText ignores.
                    var newText = (item.Content as string) ?? "";
                    UpdateText(newText);
                    break;
                case Key.Escape:
                    // Escape drops the edit and restores the last parsed route with exactly one
                    // trailing space, e.g. "ABC DEF  " becomes "ABC DEF ".
                    Text = _lastRoute.TrimEnd(new char[] { ' ' }) + " ";
                    break;
                default:
                    e.Handled = false;
                    break;
            }

            // The popup is closed after Text is set because the text change triggers
            // OnTextChanged, which may reopen it.
            if (e.Handled)
            {
                Keyboard.Focus(this);
                Popup.IsOpen = false;
                Select(Text.Length, 0);
            }
        }
        /// <summary>
        /// The helper compares the current text with the chosen entry and returns an action; only
        /// Replace changes Text, but the binding source is pushed for every non-empty, non-sentinel
        /// entry.
        /// </summary>
        private void UpdateText(string itemContent)
        {
            if (string.IsNullOrEmpty(itemContent))
            {
                return;
            }

            if (itemContent == FlightLevelChangeItemText)
            {
                Popup.IsOpen = false;
                OnChangeFlightlevelRequested();
                return;
            }

            var item = AtcRouteStringHelper.GetUpdateAction(Text, itemContent);
            if (item.Action == AtcStringUpdateAction.Replace)
            {
                Text = item.ResultingText;
            }
            UpdateSource();
        }

        /// <summary>
        /// Return, Tab or Space typed in the box itself commits the text by closing the popup and
        /// pushing it to the binding source.
        /// </summary>
        private void AutoCompleteTextBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return || e.Key == Key.Tab || e.Key == Key.Space)
            {
                Popup.IsOpen = false;
                UpdateSource();
            }
        }
        /// <summary>
        /// Pushes Text to the bound source explicitly; with no binding on Text the expression is
        /// null and nothing happens.
        /// </summary>
        private void UpdateSource()
        {
            var exp = GetBindingExpression(TextProperty);
            exp?.UpdateSource();
        }

        /// <summary>
        /// Only a left-click landing on an entry's TextBlock selects it; clicks on anything else,
        /// such as a separator, pass through unhandled.
        /// </summary>
        private void ItemList_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            if (e.LeftButton == MouseButtonState.Pressed)
            {
                var item = e.OriginalSource as TextBlock;
                if (item == null)
                {
                    return;
                }
                var newText = item.Text ?? "";
                UpdateText(newText);
                Popup.IsOpen = false;
                e.Handled = true;
            }
        }

        /// <summary>
        /// Replaces the suggestions with the flight-level list; the popup opens only if that list
        /// has entries, and any exception is written to the console.
        /// </summary>
        protected void OnChangeFlightlevelRequested()
        {
            if (!_loaded) return;
            try
            {
                ItemList.Items.Clear();
                foreach (var item in GenerateFlightlevelList())
                    ItemList.Items.Add(item);

                Popup.IsOpen = ItemList.Items.Count > 0;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
            }
        }
        /// <summary>
        /// Builds 100 entries in steps of 10: with Flightlevel 350 the lower list, filled by front
        /// insertion, runs -140 to 350 and the higher list 350 to 840, so 350 ends one half and
        /// starts the other.
        /// </summary>
        private string[] GenerateFlightlevelList()
        {
            var lowerFlightlevels = new List<string>();
            var higherFlightlevels = new List<string>();
            for (var i = 0; i < 50; i++)
            {
                lowerFlightlevels.Insert(0, (Flightlevel - i*10).ToString());
                higherFlightlevels.Add((Flightlevel + i*10).ToString());
            }
            lowerFlightlevels.AddRange(higherFlightlevels);
            return lowerFlightlevels.ToArray();
        }

        /// <summary>
        /// Runs on every text change, including those made by UpdateText and Escape, and rebuilds
        /// the whole list.
        /// </summary>
        protected override void OnTextChanged(System.Windows.Controls.TextChangedEventArgs e)
        {
            base.OnTextChanged(e);
            if (!_loaded) return;
            try
            {
                // Lookups use the trimmed text, while each entry is compared against the untrimmed
                // Text, ignoring case, so a suggestion identical to what is typed is skipped.
                var text = Text == null ? string.Empty : Text.Trim();
                _lastRoute = ParseRoute(text);
                var corrections = LookupCorrections(text);
                var predictions = LookupPredictions(text);
                var flightlevelChanges = LookupFlightlevelChange(text);
                ItemList.Items.Clear();
                if (flightlevelChanges.Any())
                {
                    foreach (var item in flightlevelChanges)
                    {
                        if (string.Equals(item, Text, StringComparison.CurrentCultureIgnoreCase))
                        {
                            continue;
                        }

                        ItemList.Items.Add(item);
                    }
                    // The separator is added whenever the helper returned entries, even if all of
                    // them were skipped as identical.
                    ItemList.Items.Add(GetItemListSeparator());
                }
                if (corrections.Any())
                {
                    foreach (var item in corrections)
                    {
                        if (string.Equals(item, Text, StringComparison.CurrentCultureIgnoreCase))
                        {
                            continue;
                        }

                        ItemList.Items.Add(item);
                    }
                    ItemList.Items.Add(GetItemListSeparator());
                }

                foreach (var item in predictions)
                {
                    if (string.Equals(item, Text, StringComparison.CurrentCultureIgnoreCase))
                    {
                        continue;
                    }

                    ItemList.Items.Add(item);
                }

                // A lone separator also counts as an entry and opens the popup.
                Popup.IsOpen = ItemList.Items.Count > 0;
            }
            catch (Exception ex)
            {
                // Exceptions from the helper or the list are written to the console; the list
                // keeps whatever was added before the failure.
                Console.WriteLine(ex.ToString());
            }
        }

        private Separator GetItemListSeparator()
        {
            var separator = new Separator();
            return separator;
        }

        private string ParseRoute(string text)
        {
            return AtcRouteStringHelper.ParseRoute(text);
        }

        private string[] LookupPredictions(string routeString)
        {
            return AtcRouteStringHelper.LookupPredictions(routeString);
        }

        private string[] LookupCorrections(string routeString)
        {
            return AtcRouteStringHelper.LookupCorrections(routeString);
        }

        private string[] LookupFlightlevelChange(string routeString)
        {
            return AtcRouteStringHelper.LookupFlightlevelChange(routeString);
        }
        #endregion

        public ATCRouteStringHelper AtcRouteStringHelper
        {
            get
            {
                // The helper is rebuilt when missing or invalid; changes to the route parser,
                // airports, level or rules discard the current one.
                if (m_AtcRouteStringHelper == null || m_AtcRouteStringHelper.IsValid == false)
                {
                    m_AtcRouteStringHelper = new ATCRouteStringHelper(
                        RouteParser, DepartureAirportIdentifier, DestinationAirportIdentifier,
                        Flightlevel, FlightRules);

                }
                return m_AtcRouteStringHelper;
            }
        }

        #region Public properties

        /// <summary>
        /// Null when no destination airport is set, and the helper is then built with null.
        /// </summary>
        public string DestinationAirportIdentifier
        {
            get { return DestinationAirport?.Identifier; }
        }

        public string DepartureAirportIdentifier
        {
            get { return DepartureAirport?.Identifier; }
        }

        public IATCRouteResolver RouteParser
        {
            get => (IATCRouteResolver)GetValue(RouteParserProperty);
            set => SetValue(RouteParserProperty, value);
        }

        public IAirport DepartureAirport
        {
            get => (IAirport)GetValue(DepartureAirportProperty);
            set => SetValue(DepartureAirportProperty, value);
        }


        public IAirport DestinationAirport
        {
            get => (IAirport)GetValue(DestinationAirportProperty);
            set => SetValue(DestinationAirportProperty, value);
        }

        public int Flightlevel
        {
            get => (int)GetValue(FlightlevelProperty);
            set => SetValue(FlightlevelProperty, value);
        }

        public IEFlightRules FlightRules
        {
            get => (IEFlightRules)GetValue(FlightRulesProperty);
            set => SetValue(FlightRulesProperty, value);
        }
        #endregion
    }
}
