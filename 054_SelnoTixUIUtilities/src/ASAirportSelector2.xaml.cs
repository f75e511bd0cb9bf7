/*
 * Implements a WPF airport picker: the user types into a text box or opens a popup list, and the
 * chosen airport is published through SelectedAirport. The Airports collection is turned by
 * setListBoxItems into a grouped ListCollectionView with priority airports first. The view is
 * rebuilt at once when the popup is open, or deferred to the next OpenList through
 * m_shouldUpdateAirportsOnOpen. Mouse, keyboard and button paths all commit through SelectAirport,
 * and SelectedAirportChanged writes the display text back into the box while txtInput_TextChanged
 * clears the selection on typing; two flags stop these two handlers undoing each other's work. A
 * side box beside the list shows extra airport information and starts an asynchronous NOTAM load,
 * tracked by IsUpdatingNOTAM.
 */
using System;
using SelnoTix.UIUtilities.AirportSelectability;
using SelnoTix.UIUtilities.Common;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using GalaSoft.MvvmLight.Command;

namespace SelnoTix.UIUtilities
{
    /// <summary>
    /// Interaction logic for AirportSelector2.xaml
    /// </summary>
    public partial class ASAirportSelector2 : UserControl
    {
#region DependencyProperties
        /// <summary>
        /// Set to true by openExtendedAirportBox when it starts a NOTAM load for an item that has
        /// none. It goes back to false only when that item later raises a "Notam" property change.
        /// </summary>
        public bool IsUpdatingNOTAM
        {
            get { return (bool)GetValue(IsUpdatingNOTAMProperty); }
            set
            {
                SetValue(IsUpdatingNOTAMProperty, value);
            }
        }
        /// <summary>
        /// The committed airport. List clicks, Enter, Tab, double-click and the info button set it
        /// through SelectAirport; Escape and typing clear it. Every change runs
        /// SelectedAirportChanged, which closes the popup and updates the text box.
        /// </summary>
        public NewAirportDisplayItem SelectedAirport
        {
            get { return (NewAirportDisplayItem)GetValue(SelectedAirportProperty); }
            set
            { 
                SetValue(SelectedAirportProperty, value);
            }
        }
        /// <summary>
        /// Receives the text box contents on each user edit. It is reset to empty when a selection
        /// writes its display text into the box.
        /// </summary>
        public string SearchText
        {
            get { return (string)GetValue(SearchTextProperty); }
            set
            {

                SetValue(SearchTextProperty, value);
            }
        }
        /// <summary>
        /// The Value of this Lazy is read only in setListBoxItems, so the collection is created the
        /// first time the list is built, not when the property is assigned.
        /// </summary>
        public Lazy<ObservableCollection<NewAirportDisplayItem>> Airports
        {
            get { return (Lazy<ObservableCollection<NewAirportDisplayItem>>)GetValue(AirportsProperty); }
            set
            {
                SetValue(AirportsProperty, value);
            }
        }

        /// <summary>
        /// Replaced by a new grouped view each time setListBoxItems runs with a non-empty
        /// collection. An empty or null collection leaves the previous view in place.
        /// </summary>
        public ListCollectionView ListBoxSourceItems
        {
            get { return (ListCollectionView)GetValue(ListBoxSourceItemsProperty); }
            set
            {

                SetValue(ListBoxSourceItemsProperty, value);
            }
        }
        public bool ShouldIncludeVFRAirports
        {
            get { return (bool)GetValue(ShouldIncludeVFRAirportsProperty); }
            set { SetValue(ShouldIncludeVFRAirportsProperty, value); }
        }
        public bool ShouldIncludeBelowMinReqRwyLengthAirports
        {
            get { return (bool)GetValue(ShouldIncludeBelowMinReqRwyLengthAirportsProperty); }
            set { SetValue(ShouldIncludeBelowMinReqRwyLengthAirportsProperty, value); }
        }
        public bool ShowShouldIncludeVFRAirports
        {
            get { return (bool)GetValue(ShowShouldIncludeVFRAirportsProperty); }
            set { SetValue(ShowShouldIncludeVFRAirportsProperty, value); }
        }
        public bool ShowShouldIncludeBelowMinReqRwyLengthAirports
        {
            get { return (bool)GetValue(ShowShouldIncludeBelowMinReqRwyLengthAirportsProperty); }
            set { SetValue(ShowShouldIncludeBelowMinReqRwyLengthAirportsProperty, value); }
        }

        /// <summary>
        /// Reads both Show flags on every access and returns true when either is true. As a plain
        /// property it raises no change notification of its own.
        /// </summary>
        public bool ShowShouldIncludeVFRAirportsOrShowShouldIncludeBelowMinReqRwyLengthAirports
        {
            get
            {
                bool vFR = (bool)GetValue(ShowShouldIncludeVFRAirportsProperty);
                bool minReqRwy = (bool)GetValue(ShowShouldIncludeBelowMinReqRwyLengthAirportsProperty);
                bool either = false;
                if (vFR || minReqRwy)
                {
                    either = true;
                }
                return either;
            }
        }

        public ICommand LaunchExtendedAirportCommand
        {
            get { return (ICommand)GetValue(LaunchExtendedAirportCommandProperty); }
            set
            {
                SetValue(LaunchExtendedAirportCommandProperty, value);
            }
        }

        /// <summary>
        /// Executed on mouse-up in the list whenever the selected item is an airport, before and
        /// independently of any commit to SelectedAirport.
        /// </summary>
        public RelayCommand<NewAirportDisplayItem> AirportSelectedInListCommand
        {
            get { return (RelayCommand<NewAirportDisplayItem>)GetValue(AirportSelectedInListCommandProperty); }
            set { SetValue(AirportSelectedInListCommandProperty, value); }
        }

        public bool ShowGCDHeader
        {
            get { return (bool)GetValue(ShowGCDHeaderProperty); }
            set { SetValue(ShowGCDHeaderProperty, value); }
        }

        public string PriorityGroupName
        {
            get { return (string)GetValue(PriorityGroupNameProperty); }
            set { SetValue(PriorityGroupNameProperty, value); }
        }

        /// <summary>
        /// Read by GetAdditionalPriorityHeaderText to build the extra text for the priority group
        /// header.
        /// </summary>
        public ASLength AircraftMinRWYL
        {
            get { return (ASLength)GetValue(AircraftMinRWYLProperty); }
            set { SetValue(AircraftMinRWYLProperty, value); }
        }

        /// <summary>
        /// WPF does not call a PropertyChangedCallback for the default value. So
        /// PriorityListHeaderName pushes a header into m_priorityConverter only when this property
        /// is actually set.
        /// </summary>
        public static readonly DependencyProperty PriorityGroupNameProperty
            = DependencyProperty.Register("PriorityGroupName", typeof(string), typeof(ASAirportSelector2),
            new FrameworkPropertyMetadata("Priority Airports", PriorityListHeaderName));

        public static readonly DependencyProperty ShowGCDHeaderProperty
            = DependencyProperty.Register("ShowGCDHeader", typeof(bool), typeof(ASAirportSelector2), new UIPropertyMetadata(true));

        public static readonly DependencyProperty LaunchExtendedAirportCommandProperty =
            DependencyProperty.Register("LaunchExtendedAirportCommand", typeof(ICommand), typeof(ASAirportSelector2),
                                        new UIPropertyMetadata(null));

        public static readonly DependencyProperty AirportSelectedInListCommandProperty =
            DependencyProperty.Register("AirportSelectedInListCommand", typeof(RelayCommand<NewAirportDisplayItem>), typeof(ASAirportSelector2),
                                        new UIPropertyMetadata(null));

        public static readonly DependencyProperty ListBoxSourceItemsProperty =
            DependencyProperty.Register("ListBoxSourceItems", typeof(ListCollectionView), typeof(ASAirportSelector2),
                                        new UIPropertyMetadata(null));

        public static readonly DependencyProperty SearchTextProperty =
            DependencyProperty.Register("SearchText", typeof(string), typeof(ASAirportSelector2),
                                        new FrameworkPropertyMetadata(null));

        /// <summary>
        /// SelectedAirportChanged keeps the text box, its colour and the popup state in step with
        /// this value.
        /// </summary>
        public static readonly DependencyProperty SelectedAirportProperty = DependencyProperty.Register("SelectedAirport", typeof(NewAirportDisplayItem),
            typeof(ASAirportSelector2), new PropertyMetadata(null, SelectedAirportChanged));

        public static readonly DependencyProperty IsUpdatingNOTAMProperty =
            DependencyProperty.Register("IsUpdatingNOTAM", typeof(bool), typeof(ASAirportSelector2), new UIPropertyMetadata(false));

        /// <summary>
        /// AirportsChanged fires only when a different Lazy instance is assigned. Adding or
        /// removing items inside the collection does not rebuild the list.
        /// </summary>
        public static readonly DependencyProperty AirportsProperty =
            DependencyProperty.Register("Airports", typeof(Lazy<ObservableCollection<NewAirportDisplayItem>>), typeof(ASAirportSelector2),
            new FrameworkPropertyMetadata(null, AirportsChanged));

        public static readonly DependencyProperty AircraftMinRWYLProperty =
            DependencyProperty.Register("AircraftMinRWYL", typeof(ASLength), typeof(ASAirportSelector2), new FrameworkPropertyMetadata(null));

        public static readonly DependencyProperty ShouldIncludeVFRAirportsProperty =
            DependencyProperty.Register("ShouldIncludeVFRAirports", typeof(bool), typeof(ASAirportSelector2),
            new PropertyMetadata(false, ShouldIncludeVFRAirportsChanged));

        public static readonly DependencyProperty ShowShouldIncludeVFRAirportsProperty =
            DependencyProperty.Register("ShowShouldIncludeVFRAirports", typeof(bool), typeof(ASAirportSelector2),
            new PropertyMetadata(false));

        public static readonly DependencyProperty ShouldIncludeBelowMinReqRwyLengthAirportsProperty =
            DependencyProperty.Register("ShouldIncludeBelowMinReqRwyLengthAirports", typeof(bool), typeof(ASAirportSelector2),
            new PropertyMetadata(false, ShouldIncludeBelowMinReqRwyLengthAirportsChanged));

        public static readonly DependencyProperty ShowShouldIncludeBelowMinReqRwyLengthAirportsProperty =
            DependencyProperty.Register("ShowShouldIncludeBelowMinReqRwyLengthAirports", typeof(bool), typeof(ASAirportSelector2),
            new FrameworkPropertyMetadata(false));

#endregion //Dependency Properties
        /// <summary>
        /// Assigned only by registerToListBoxScrollViewer, so it may remain null; callers check for
        /// null before scrolling.
        /// </summary>
        private ScrollViewer listBoxScrollViewer;
        /// <summary>
        /// Set around the clearing of SelectedAirport in txtInput_TextChanged.
        /// SelectedAirportChanged then leaves the typed text alone instead of blanking it.
        /// </summary>
        private bool m_isRessetingAirportDueToTextChanged = false;
        /// <summary>
        /// True while SelectedAirportChanged writes an airport's display text, so
        /// txtInput_TextChanged ignores that programmatic edit.
        /// </summary>
        private bool isSettingAirportText = false;
        private bool isExtendedAirportInfoBoxOpen = false;//map information box, the one that opens to the right of the list box.

        /// <summary>
        /// One converter is shared by every view built in setListBoxItems. Its extra header text is
        /// refreshed on each build.
        /// </summary>
        private PriorityConverter m_priorityConverter;
        /// <summary>
        /// Set when Airports changes while the popup is closed; OpenList builds the list and then
        /// clears the flag.
        /// </summary>
        private bool m_shouldUpdateAirportsOnOpen = false;

        /// <summary>
        /// InitializeComponent must run first, because every later line uses named elements from
        /// the XAML.
        /// </summary>
        public ASAirportSelector2()
        {
            InitializeComponent();
            // At this point AircraftMinRWYL still holds its null default, so the extra header text
            // is only the two leading spaces; setListBoxItems recomputes it before each build.
            m_priorityConverter = new PriorityConverter("All Airports", GetAdditionalPriorityHeaderText());
            Resources.Add("weatherIcon", BitmapLoader.Instance.LoadImageSource("weather.png", ImageCategory.LARGE_DAY_ICONS));
            Resources.Add("airportOfEntryIcon", BitmapLoader.Instance.LoadImageSource("airportOfEntry.png", ImageCategory.LARGE_DAY_ICONS));
            // Forces the list template to be applied, so its visuals exist before the Loaded
            // handler measures the list.
            listBox.ApplyTemplate();
            extendedAirportInfoButton.Click += extendedAirportInfoButton_Click;
            extendedAirportInfoBox.Visibility = Visibility.Hidden;
            Loaded += new RoutedEventHandler(ASAirportSelector2_Loaded);
            registerEventHandlers();

        }

        /// <summary>
        /// Commits the list's current airport when the info button is clicked. A non-airport
        /// selection, such as nothing selected, is ignored.
        /// </summary>
        private void extendedAirportInfoButton_Click(object sender, RoutedEventArgs e)
        {
            if (listBox.SelectedItem is NewAirportDisplayItem airportItem)
            {
                this.SelectAirport(airportItem);
            }
        }

        /// <summary>
        /// Sizes the list column once the control is loaded.
        /// </summary>
        void ASAirportSelector2_Loaded(object sender, RoutedEventArgs e)
        {
            //not very elegant, but necessary to make sure the listbox section of the popup 
            //has the correct size before the popup is opened
            initialiseExtendedAirportInfoBox();

            Style s = new Style();
            Trigger t = new Trigger();
            t.Property = FlatGroupListCollectionView.IsHeaderProperty;
            t.Value = false;
        }

        /// <summary>
        /// Measuring with infinite space gives the list's natural width. That width becomes
        /// ListColumn.MinWidth, so the column cannot be squeezed narrower than its content, and
        /// setExtraAirportInfoBoxWidth then picks the actual width.
        /// </summary>
        private void initialiseExtendedAirportInfoBox()
        {
            listBox.Measure(new Size(Double.PositiveInfinity, Double.PositiveInfinity));
            this.ListColumn.MinWidth = listBox.DesiredSize.Width;
            listBox.InvalidateMeasure();
            this.setExtraAirportInfoBoxWidth();

        }
        private void initializeListBoxScrollFunctionality()
        {
            listBox.ApplyTemplate();
            this.registerToListBoxScrollViewer();
            listBoxScrollViewer.Focusable = true;
        }

        private void registerEventHandlers()
        {
            // The drop-down button shares OpenList with F4, so both paths apply any deferred list
            // rebuild.
            radButton.Click += (o, arg) => OpenList();
            // PreviewKeyDown tunnels from the control down to its children. This lets
            // handleKeyboardEvents claim arrows, Enter and the other keys before the text box or
            // list box acts on them.
            this.PreviewKeyDown += new KeyEventHandler(handleKeyboardEvents);
            listBox.MouseDoubleClick += handleComboboxDoubleClickClick;
            listBox.MouseUp += new MouseButtonEventHandler(listBox_MouseUp);
            this.SizeChanged += updateSizeParameters;
            listBox.SelectionChanged += handleListboxSelectionChanged;
            popListView.Closed += handlePopupClosed;
        }

        /// <summary>
        /// A mouse-up on a selected row shows the info box and runs AirportSelectedInListCommand,
        /// but leaves SelectedAirport unchanged.
        /// </summary>
        private void listBox_MouseUp(object sender, MouseButtonEventArgs e)
        {
            if (listBox.SelectedItem != null)
            {
                openExtendedAirportBox();
                // Moves focus away from the info button, which openExtendedAirportBox just
                // focused, back to the text box so the user can keep typing.
                txtInput.Focus();
                if (this.AirportSelectedInListCommand != null && listBox.SelectedItem is NewAirportDisplayItem)
                {
                    this.AirportSelectedInListCommand.Execute(listBox.SelectedItem);
                }

            }
        }

        /// <summary>
        /// Do any clean up we need.
        /// </summary>
        /// <param name="sender">The popup</param>
        /// <param name="e"></param>
        private void handlePopupClosed(object sender, EventArgs e)
        {
            // When the popup closes, the info box beside the list is hidden with it.
            if (this.isExtendedAirportInfoBoxOpen)
            {
                closeExtendedAirportBox();
            }

        }

        /// <summary>
        /// Keys are checked in order, and a key marked handled is not processed further by the text
        /// box or list. Down and Up scroll the info box when it is open, otherwise they move the
        /// list selection. With neither open they pass through unhandled.
        /// </summary>
        private void handleKeyboardEvents(object sender, KeyEventArgs e)
        {
            // F4 opens the list and gives it focus, even though OpenList itself finishes by
            // focusing the text box.
            if (e.Key == Key.F4)
            {
                e.Handled = true;
                this.OpenList();
                listBox.Focus();
                return;
            }

            if (e.Key == Key.Down)
            {
                if (this.isExtendedAirportInfoBoxOpen)
                {
                    e.Handled = true;
                    // Scrolls the info box content down by 12 units instead of changing the list
                    // selection.
                    this.extendedAirportBoxScrollViewer.ScrollToVerticalOffset(this.extendedAirportBoxScrollViewer.VerticalOffset + 12);
                    return;
                }
                else if (this.popListView.IsOpen)
                {
                    e.Handled = true;
                    this.selectNexItem();
                    return;
                }
            }
            else if (e.Key == Key.Up)
            {
                if (this.isExtendedAirportInfoBoxOpen)
                {
                    e.Handled = true;
                    this.extendedAirportBoxScrollViewer.ScrollToVerticalOffset(this.extendedAirportBoxScrollViewer.VerticalOffset - 12);
                    return;
                }
                else if (this.popListView.IsOpen)
                {
                    e.Handled = true;
                    this.selectPreviousItem();
                    return;
                }
            }
            else if (e.Key == Key.Escape)
            {
                // Escape is not marked handled, so it still reaches the text box and any outer
                // handlers after the selection and text are cleared.
                this.txtInput.Text = "";
                this.SelectedAirport = null;
                this.popListView.IsOpen = false;
                this.txtInput.Focus();
                return;
            }
            else if (e.Key == Key.Tab && popListView.IsOpen)
            {
                // Tab commits the highlighted airport and closes the popup. Handled stays false so
                // the normal Tab focus move still happens.
                if (this.listBox.SelectedItem != null && this.listBox.SelectedItem is NewAirportDisplayItem)
                {
                    this.SelectAirport(listBox.SelectedItem as NewAirportDisplayItem);
                    popListView.IsOpen = false;
                    e.Handled = false;
                }
            }
            else if (e.Key == Key.Return && popListView.IsOpen)
            {
                // Enter with no airport highlighted is swallowed and the popup stays open. With an
                // airport highlighted it commits, closes the popup and is also swallowed.
                if (!(listBox.SelectedItem is NewAirportDisplayItem))
                {
                    e.Handled = true;
                    return;
                }
                else if (listBox.SelectedItem is NewAirportDisplayItem)
                {
                    this.SelectAirport(listBox.SelectedItem as NewAirportDisplayItem);
                }
                popListView.IsOpen = false;
                e.Handled = true;
                return;
            }
            else if (e.Key == Key.Right && popListView.IsOpen && this.listBox.SelectedItem != null && !this.isExtendedAirportInfoBoxOpen && this.listBox.SelectedItem is NewAirportDisplayItem)
            {
                e.Handled = true;
                openExtendedAirportBox();
                return;
            }
            // Left closes the info box and hands focus back to the text box.
            if (e.Key == Key.Left && this.isExtendedAirportInfoBoxOpen)
            {
                e.Handled = true;
                this.txtInput.Focus();
                closeExtendedAirportBox();
            }
        }

        /// <summary>
        /// A double-click commits whatever airport row is selected.
        /// </summary>
        private void handleComboboxDoubleClickClick(object sender, MouseButtonEventArgs e)
        {
            if (this.listBox.SelectedItem is NewAirportDisplayItem airportItem)
            {
                this.SelectAirport(airportItem);
            }
        }

        private void txtInput_TextChanged(object sender, TextChangedEventArgs e)
        {
            // Edits made by SelectedAirportChanged are skipped, so showing an airport's name does
            // not immediately clear that airport again.
            if (isSettingAirportText) return;
            //We've typed or entered something so lets clear the selected airport
            if (this.SelectedAirport != null)
            {
                //Its not that simple, there are situations where the text will be 
                //changed through an explicit call so we dont want to reset the 
                //airport in this case
                m_isRessetingAirportDueToTextChanged = true;
                // The flag is raised only around this assignment so that SelectedAirportChanged,
                // which runs synchronously, leaves the typed text in place.
                this.SelectedAirport = null;
                m_isRessetingAirportDueToTextChanged = false;

                // Example: with an airport's display text shown, a Backspace gives RemovedLength 1
                // and AddedLength 0, so the whole name is cleared. Typing a letter gives
                // AddedLength 1 and keeps the edited text as the new search.
                if (e.Changes.First().RemovedLength > 0 && e.Changes.First().AddedLength < 1)
                {
                    //If we've deleted something, we need to clear the text.
                    //You cant do this earlier as your setting the text while still 
                    //trying to delete something (and its stupid).
                    txtInput.Text = "";
                }
            }
            SearchText = txtInput.Text;
            this.SetValue(SearchTextProperty, this.txtInput.Text);

            if (listBoxScrollViewer != null)
            {
                // Each edit returns the list to its first row.
                listBoxScrollViewer.ScrollToTop();
            }

            //If the text has changed, then we want users to be shown the pop if they keep typing
            //so they can quickly select the airport by just typing the name
            if (!popListView.IsOpen && !String.IsNullOrEmpty(txtInput.Text) && !isSettingAirportText)
            {
                popListView.IsOpen = true;
            }
        }

        private void handleListboxSelectionChanged(object sender, SelectionChangedEventArgs e)
        {

            // Any change of list selection hides the info box. Mouse-up or the Right key opens it
            // again for the new row.
            if (this.extendedAirportInfoBox.Visibility == Visibility.Visible)
            {
                this.closeExtendedAirportBox();
            }
        }
        private void updateSizeParameters(object sender, SizeChangedEventArgs e)
        {
            this.setExtraAirportInfoBoxWidth();
        }

        /// <summary>
        /// Walks up the visual tree from the child's parent, so the child itself is never tested.
        /// Returns the first ancestor of the given type, or null when the root is reached without a
        /// match.
        /// </summary>
        public static Visual FindAncestor(Visual child, System.Type typeAncestor)
        {

            DependencyObject parentVisualObject = VisualTreeHelper.GetParent(child);
            while (parentVisualObject != null && !typeAncestor.IsInstanceOfType(parentVisualObject))
            {
                parentVisualObject = VisualTreeHelper.GetParent(parentVisualObject);
            }

            return parentVisualObject as Visual;
        }

        private void setExtraAirportInfoBoxWidth()
        {
            // The column takes the larger of the list's desired width and the text box's width.
            // Example: a list wanting 180 and a text box 240 wide give a width of 240.
            if (this.listBox.DesiredSize.Width > this.txtInput.ActualWidth)
            {
                this.ListColumn.Width = new GridLength(this.listBox.DesiredSize.Width);
            }
            else
            {
                this.ListColumn.Width = new GridLength(this.txtInput.ActualWidth);
            }
        }

        private void registerToListBoxScrollViewer()
        {
            // Descends from the list's first visual child through successive Decorator.Child links
            // until a ScrollViewer is reached. If no ScrollViewer is reached, an exception is
            // thrown.
            DependencyObject current = (Decorator)VisualTreeHelper.GetChild(listBox, 0);
            while (current != null && !(current is ScrollViewer))
            {
                if (current is Decorator)
                {
                    current = (current as Decorator).Child;
                }
            }

            if (current is ScrollViewer)
            {
                listBoxScrollViewer = (ScrollViewer)current;
            }
            else
            {
                throw new Exception("Could not locate scroll viewer of listbox control. If this happens, subclass the listbox and expose the scrollviewer!");
            }
        }

        /// <summary>
        /// Always starts with two spaces. The runway phrase is added only when a minimum length is
        /// set with a BaseValue above 5.0, so a null length or a BaseValue of 5.0 gives just the
        /// two spaces.
        /// </summary>
        private string GetAdditionalPriorityHeaderText()
        {
            var sb = new StringBuilder();

            sb.Append("  ");
            if (AircraftMinRWYL != null && AircraftMinRWYL.BaseValue > 5.0)
            {
                sb.Append("with RWY length greater than ");
                sb.Append(AircraftMinRWYL.ToString());
            }
            return sb.ToString();
        }

        private void selectNexItem()
        {
            // Stops at the last row. With nothing selected the index is -1, so Down selects the
            // first row.
            if (listBox.SelectedIndex < this.listBox.Items.Count - 1)
            {
                try
                {
                    listBox.SelectedIndex++;
                    listBox.ScrollIntoView(listBox.SelectedItem);
                }
                catch (Exception ex)
                {
                    // Failures while moving or scrolling are logged as warnings instead of being
                    // thrown out of the key handler.
                    string msg = "Could not perform this.listBox.ScrollIntoView()";
                    ASLogManager.Instance.GetLogger(this.GetType()).Warning(msg, ex);
                }
            }
        }

        private void selectPreviousItem()
        {
            // Stops at the first row. With nothing selected, at index -1, Up does nothing.
            if (listBox.SelectedIndex > 0)
            {
                listBox.SelectedIndex--;
                listBox.ScrollIntoView(listBox.SelectedItem);
            }
        }

        protected override void OnLostFocus(RoutedEventArgs e)
        {
            // Whenever the control loses focus, the info box is hidden.
            this.closeExtendedAirportBox();
            base.OnLostFocus(e);
        }

        private void openExtendedAirportBox()
        {
            this.extendedAirportInfoBox.Visibility = Visibility.Visible;
            isExtendedAirportInfoBoxOpen = true;

            // The handler is subscribed before updateNotamDataAsync starts, so a completion raised
            // quickly is still seen. Items whose NOTAM is already initialised only get their box
            // shown and the info button focused.
            if (listBox.SelectedItem is NewAirportDisplayItem selectedAirport)
            {
                if (!selectedAirport.IsNotamInitialised)
                {
                    IsUpdatingNOTAM = true;
                    selectedAirport.PropertyChanged += selectedAirportPropertyChanged;
                    selectedAirport.updateNotamDataAsync();
                }
                this.extendedAirportInfoButton.Focus();
            }
        }

        /// <summary>
        /// When notam has finished updating, update binding and unregister.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void selectedAirportPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // The work is queued on the control's Dispatcher, so IsUpdatingNOTAM, a dependency
            // property, is set on the UI thread whichever thread raised the event. Only a "Notam"
            // change, compared case-insensitively, ends the wait and unsubscribes; other property
            // changes leave the subscription in place.
            Action act = () =>
            {
                NewAirportDisplayItem selectedAirport = (NewAirportDisplayItem)sender;
                if (e.PropertyName.Equals("Notam", StringComparison.CurrentCultureIgnoreCase))
                {
                    selectedAirport.PropertyChanged -= selectedAirportPropertyChanged;
                    IsUpdatingNOTAM = false;
                }
            };
            Dispatcher.BeginInvoke(act);

        }
        private void closeExtendedAirportBox()
        {
            // Resets both the visibility and the flag that the key handler reads.
            this.extendedAirportInfoBox.Visibility = Visibility.Hidden;
            isExtendedAirportInfoBoxOpen = false;
        }

        /// <summary>
        /// The single commit point used by every selection path; all side effects come from
        /// SelectedAirportChanged.
        /// </summary>
        private void SelectAirport(NewAirportDisplayItem item)
        {
            SelectedAirport = item;
        }

        private void OpenList()
        {
            // A rebuild deferred by AirportsChanged runs before the popup opens, so the rows exist
            // when the current airport is looked up below.
            if (m_shouldUpdateAirportsOnOpen && Airports != null)
            {
                setListBoxItems();
                m_shouldUpdateAirportsOnOpen = false;
            }

            popListView.IsOpen = true;
            // Re-highlights the committed airport and scrolls near its row, provided the rebuilt
            // list still contains it.
            if (SelectedAirport != null && listBox.Items.Contains(SelectedAirport))
            {
                listBox.SelectedItem = SelectedAirport;
                int index = listBox.Items.IndexOf(SelectedAirport);
                listBoxScrollViewer?.ScrollToVerticalOffset(index - 2);
            }

            txtInput.Focus();
        }

        private void setListBoxItems()
        {
            // Priority airports are placed first, each group keeping its original order. Example:
            // B (non-priority), A, C (both priority) become A, C, B, which are then grouped on
            // IsPriority through m_priorityConverter.
            if (Airports.Value != null && Airports.Value.Count > 0)
            {
                NoAirportsLabel.Visibility = Visibility.Hidden;
                listBox.Visibility = Visibility.Visible;

                List<NewAirportDisplayItem> items = new List<NewAirportDisplayItem>();
                var priorities = Airports.Value.Where(a => a.IsPriority);
                var nonPriorities = Airports.Value.Where(a => !a.IsPriority);
                items.AddRange(priorities);
                items.AddRange(nonPriorities);

                var flatGroup = new FlatGroupListCollectionView(items);
                // Recomputed on every build, because AircraftMinRWYL may have changed since the
                // constructor ran.
                m_priorityConverter.AdditionalPriorityHeaderText = GetAdditionalPriorityHeaderText();
                flatGroup.GroupDescriptions.Add(new PropertyGroupDescription("IsPriority", m_priorityConverter));

                ListBoxSourceItems = flatGroup;
            }
            else
            {
                // A null or empty collection shows the no-airports label and clears the list
                // selection. The previous ListBoxSourceItems view is kept.
                NoAirportsLabel.Visibility = Visibility.Visible;
                listBox.SelectedItem = null;
                listBox.Visibility = Visibility.Hidden;
            }

            // Only a warning is logged; SelectedAirport is left as it is even when the new
            // collection lacks it.
            if (Airports.Value != null && !Airports.Value.Contains(SelectedAirport) && SelectedAirport != null)
            {
                ASLogManager.Instance.GetLogger(typeof(ASAirportSelector2)).Warning("Collection does not contain currently selected airport!");
            }
        }

        /// <summary>
        /// Assigning null does nothing. Otherwise the list is rebuilt at once when the popup is
        /// open, or marked for OpenList to rebuild.
        /// </summary>
        private static void AirportsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var selector = (ASAirportSelector2)d;
            if (selector.Airports != null)
            {
                if (selector.popListView.IsOpen)
                {
                    selector.setListBoxItems();
                }
                else
                {
                    selector.m_shouldUpdateAirportsOnOpen = true;
                }
            }
        }
        /// <summary>
        /// Runs for every selection change. It closes the popup first, then either shows the new
        /// airport or clears the text.
        /// </summary>
        private static void SelectedAirportChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ASAirportSelector2 airportSelector = (ASAirportSelector2)d;
            airportSelector.popListView.IsOpen = false;
            if (e.NewValue is NewAirportDisplayItem droppedDownItem)
            {
                //set the selection on the text box, we need to know if we're showing the miltary name or the actual code.
                String text = droppedDownItem.DisplayText;
                // Raising the flag makes txtInput_TextChanged skip this programmatic write, so the
                // new selection is not cleared again.
                airportSelector.isSettingAirportText = true;
                airportSelector.txtInput.Text = text;
                // The text colour comes from the airport's SelectabilityStatus through the shared
                // converter.
                airportSelector.txtInput.Foreground = (Brush)new SelectabilityStatusToColorConverter().Convert(airportSelector.SelectedAirport?.SelectabilityStatus);
                airportSelector.SearchText = "";
                airportSelector.isSettingAirportText = false;
            }
            else
            {
                // When null came from Escape or from code, the text is blanked; when it came from
                // typing, the typed text stays as the search.
                if (!airportSelector.m_isRessetingAirportDueToTextChanged)
                {
                    airportSelector.txtInput.Text = "";
                }
            }
        }

        /// <summary>
        /// Passes every change of PriorityGroupName to the shared converter. Views built afterwards
        /// pick up the new header.
        /// </summary>
        private static void PriorityListHeaderName(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ASAirportSelector2 selector = (ASAirportSelector2)d;
            selector.m_priorityConverter.PriorityHeader = (string)e.NewValue;
        }

        private static void ShouldIncludeVFRAirportsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ASAirportSelector2 selector = d as ASAirportSelector2;
            if (selector != null)
            {
                selector.ShouldIncludeVFRAirports = (bool)e.NewValue;
            }
        }
        private static void ShouldIncludeBelowMinReqRwyLengthAirportsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ASAirportSelector2 selector = d as ASAirportSelector2;
            if (selector != null)
            {
                selector.ShouldIncludeBelowMinReqRwyLengthAirports = (bool)e.NewValue;
            }
        }
    }
}
