/*
 * Provides a runway picker made of a text box, a popup list of runways, and a side box listing the
 * procedures of the highlighted runway. Typing drops any chosen runway, copies the text into
 * SearchText and opens the popup. Choosing an item with Return, Tab or a double click sets
 * SelectedRunway, whose change callback closes the popup and writes the runway's DisplayText into
 * the text box. Two guard flags stop that callback and the text box handler from undoing each
 * other. Runways is read lazily, and changes that arrive while the popup is closed are applied on
 * the next OpenList.
 */
namespace SelnoTix.UIUtilities.RunwaySelector
{
    using SelnoTix.UIUtilities.Utilities;
    using SelnoTix.Utility.ASErrorHandling;
    using GalaSoft.MvvmLight.Command;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Controls.Primitives;
    using System.Windows.Data;
    using System.Windows.Input;
    using SelnoTix.NavigationDatabase.Route;


    /// <summary>
    /// Interaction logic for ASRunwaySelector.xaml
    /// </summary>
    public partial class ASRunwaySelector : UserControl
    {
        #region "Dependency Properties"
        /// <summary>
        /// listBox_MouseUp executes this command with the clicked item. It is skipped when null.
        /// </summary>
        public static readonly DependencyProperty RunwaySelectedInListCommandProperty = DependencyProperty.Register(nameof(RunwaySelectedInListCommand), typeof(RelayCommand<RunwayDisplayItem>), typeof(ASRunwaySelector), new UIPropertyMetadata(null));
        public RunwayDisplayItem SelectedRunway
        {
            get => (RunwayDisplayItem)GetValue(SelectedRunwayProperty);
            set => SetValue(SelectedRunwayProperty, value);
        }

        /// <summary>
        /// SetListBoxItems replaces this with a view over a copy of Runways.Value, so later edits
        /// to that collection only appear after the next rebuild.
        /// </summary>
        public static readonly DependencyProperty ListBoxSourceItemsProperty = DependencyProperty.Register(nameof(ListBoxSourceItems), typeof(ListCollectionView), typeof(ASRunwaySelector), new UIPropertyMetadata(null));
        public string SearchText
        {
            get => (string)GetValue(SearchTextProperty);
            set => SetValue(SearchTextProperty, value);
        }

        /// <summary>
        /// Value is read only in SetListBoxItems, so the collection is first built when the list
        /// opens or when Runways changes while the popup is open.
        /// </summary>
        public Lazy<ObservableCollection<RunwayDisplayItem>> Runways
        {
            get => (Lazy<ObservableCollection<RunwayDisplayItem>>)GetValue(RunwaysProperty);
            set => SetValue(RunwaysProperty, value);
        }

        public ListCollectionView ListBoxSourceItems
        {
            get => (ListCollectionView)GetValue(ListBoxSourceItemsProperty);
            set => SetValue(ListBoxSourceItemsProperty, value);
        }

        /// <summary>
        /// Set to null when the procedure box opens, and refilled once the highlighted item reports
        /// a ProcedureList change.
        /// </summary>
        public ListCollectionView ProcedureListBoxSourceItems
        {
            get => (ListCollectionView)GetValue(ProcedureListBoxSourceItemsProperty);
            set => SetValue(ProcedureListBoxSourceItemsProperty, value);
        }



        public RelayCommand<RunwayDisplayItem> RunwaySelectedInListCommand
        {
            get => (RelayCommand<RunwayDisplayItem>)GetValue(RunwaySelectedInListCommandProperty);
            set => SetValue(RunwaySelectedInListCommandProperty, value);
        }

        public bool IsLandingAirport
        {
            get => (bool)GetValue(IsLandingAirportProperty);
            set => SetValue(IsLandingAirportProperty, value);
        }

        public static readonly DependencyProperty SearchTextProperty = DependencyProperty.Register(nameof(SearchText), typeof(string), typeof(ASRunwaySelector), new FrameworkPropertyMetadata(null));

        public static readonly DependencyProperty SelectedRunwayProperty = DependencyProperty.Register(nameof(SelectedRunway), typeof(RunwayDisplayItem), typeof(ASRunwaySelector), new PropertyMetadata(null, SelectedRunwayChanged));

        public static readonly DependencyProperty RunwaysProperty = DependencyProperty.Register(nameof(Runways), typeof(Lazy<ObservableCollection<RunwayDisplayItem>>), typeof(ASRunwaySelector), new FrameworkPropertyMetadata(null, RunwaysChanged));
        public static readonly DependencyProperty IsLandingAirportProperty = DependencyProperty.Register(nameof(IsLandingAirport), typeof(bool), typeof(ASRunwaySelector), new PropertyMetadata(false));
        public static readonly DependencyProperty ProcedureListBoxSourceItemsProperty = DependencyProperty.Register(nameof(ProcedureListBoxSourceItems), typeof(ListCollectionView), typeof(ASRunwaySelector), new UIPropertyMetadata(null));

        #endregion
        private readonly ASLog m_Log = ASLogManager.Instance.GetLogger(typeof(ASRunwaySelector));
        /// <summary>
        /// Located in the list box template on Loaded and null before then. OpenList scrolls it, so
        /// it must be set before the list can be opened.
        /// </summary>
        private ScrollViewer m_ListBoxScrollViewer;

        /// <summary>
        /// True while the text handler clears SelectedRunway, so SelectedRunwayChanged keeps the
        /// text the user typed instead of erasing it.
        /// </summary>
        private bool m_IsResettingRunwayDueToTextChanged;
        /// <summary>
        /// True while SelectedRunwayChanged writes the display text, so txtInput_TextChanged
        /// returns at once rather than clearing the runway it was just given.
        /// </summary>
        private bool m_IsSettingRunwayText;

        private bool m_IsExtendedRunwayInfoBoxOpen;
        /// <summary>
        /// Set when Runways changes while the popup is closed; OpenList rebuilds the items and
        /// clears it.
        /// </summary>
        private bool m_shouldUpdateRunwaysOnOpen;

        /// <summary>
        /// Loaded can fire more than once in WPF, for example when the control re-enters the visual
        /// tree, and this keeps the handlers from being attached twice.
        /// </summary>
        private bool m_AreEventHandlersRegistered;


        public ASRunwaySelector()
        {
            this.InitializeComponent();
            listBox.ApplyTemplate();
            extendedRunwayInfoBox.Visibility = Visibility.Collapsed;
            Loaded += ASRunwaySelector_Loaded;
        }

        public bool IsUpdatingProcedureList { get; set; }

        /// <summary>
        /// Only handler registration is one-time; the scroll viewer lookup and the width setup
        /// repeat on each Loaded.
        /// </summary>
        private void ASRunwaySelector_Loaded(object sender, RoutedEventArgs e)
        {
            if (!m_AreEventHandlersRegistered)
            {
                registerEventHandlers();
                m_AreEventHandlersRegistered = true;
            }
            InitializeListBoxScrollFunctionality();
            InitialiseExtendedRunwayInfoBox();
        }

        private void InitialiseExtendedRunwayInfoBox()
        {
            // Measuring with unlimited space gives the list's natural width, which becomes the
            // column's minimum; for example, a list that wants 180 keeps the column at least 180
            // wide.
            listBox.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            ListColumn.MinWidth = listBox.DesiredSize.Width;
            listBox.InvalidateMeasure();
            SetExtraRunwayInfoBoxWidth();
        }

        private void InitializeListBoxScrollFunctionality()
        {
            // The template must be applied before its scroll viewer can be searched for.
            listBox.ApplyTemplate();
            RegisterToListBoxScrollViewer();
            m_ListBoxScrollViewer.Focusable = true;
        }

        private void registerEventHandlers()
        {
            radButton.Click += (o, arg) => OpenList();
            // PreviewKeyDown tunnels before the text box handles keys, so arrows, Tab and Return
            // act on the list while focus stays in the text box.
            PreviewKeyDown += HandleKeyboardEvents;
            listBox.MouseDoubleClick += HandleComboboxDoubleClickClick;
            listBox.MouseUp += listBox_MouseUp;
            SizeChanged += UpdateSizeParameters;
            listBox.SelectionChanged += HandleListboxSelectionChanged;
            popListView.Closed += HandlePopupClosed;
        }

        private void listBox_MouseUp(object sender, MouseButtonEventArgs e)
        {
            // Clicks that leave nothing selected are ignored.
            if (listBox.SelectedItem == null)
            {
                return;
            }

            // Shows the procedures of the clicked item, returns focus to the text box so typing
            // and keys keep working, then runs the command with that item.
            OpenExtendedRunwayBox();
            txtInput.Focus();
            RunwaySelectedInListCommand?.Execute(listBox.SelectedItem);
        }

        private void HandlePopupClosed(object sender, EventArgs e)
        {
            // Closing the popup also hides the procedure box, which only makes sense next to the
            // list.
            if (m_IsExtendedRunwayInfoBoxOpen)
            {
                CloseExtendedRunwayBox();
            }
        }

        private void HandleKeyboardEvents(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.F4)
            {
                e.Handled = true;
                OpenList();
                listBox.Focus();
            }
            else if (e.Key == Key.Down)
            {
                // While the procedure box is shown, Down scrolls that list by 12 offset units
                // instead of moving the runway highlight.
                if (m_IsExtendedRunwayInfoBoxOpen)
                {
                    e.Handled = true;
                    var procedureScrollViewer = VisualHelpers.GetDescendantByType(ProcedureListBox, typeof(ScrollViewer)) as ScrollViewer;
                    procedureScrollViewer?.ScrollToVerticalOffset(procedureScrollViewer.VerticalOffset + 12);
                }
                else if (popListView.IsOpen)
                {
                    e.Handled = true;
                    SelectNextItem();
                }
            }
            else if (e.Key == Key.Up)
            {
                // Mirrors the Down case: scrolls the procedure list back by 12 units, or moves the
                // highlight up while only the popup is open.
                if (m_IsExtendedRunwayInfoBoxOpen)
                {
                    e.Handled = true;
                    var procedureScrollViewer = VisualHelpers.GetDescendantByType(ProcedureListBox, typeof(ScrollViewer)) as ScrollViewer;
                    procedureScrollViewer?.ScrollToVerticalOffset(procedureScrollViewer.VerticalOffset - 12);
                }
                else if (popListView.IsOpen)
                {
                    e.Handled = true;
                    SelectPreviousItem();
                }
            }
            else if (e.Key == Key.Escape)
            {
                // Clearing the text re-enters txtInput_TextChanged first; Escape is not marked
                // handled, so it still reaches other handlers.
                txtInput.Text = "";
                SelectedRunway = null;
                popListView.IsOpen = false;
                txtInput.Focus();
            }
            else if (e.Key == Key.Tab && popListView.IsOpen)
            {
                // Tab commits the highlighted runway but leaves e.Handled false, so focus still
                // moves on as usual.
                if (listBox.SelectedItem is RunwayDisplayItem selectedItem)
                {
                    SelectRunway(selectedItem);
                    popListView.IsOpen = false;
                    e.Handled = false;
                }
            }
            else if (e.Key == Key.Return && popListView.IsOpen)
            {
                // Return closes the popup even with nothing highlighted, and is marked handled so
                // the text box does not act on it.
                if (listBox.SelectedItem != null)
                {
                    SelectRunway((RunwayDisplayItem)listBox.SelectedItem);
                }
                popListView.IsOpen = false;
                e.Handled = true;
            }
            else if (e.Key == Key.Right && popListView.IsOpen && listBox.SelectedItem != null && !m_IsExtendedRunwayInfoBoxOpen && listBox.SelectedItem is RunwayDisplayItem)
            {
                e.Handled = true;
                OpenExtendedRunwayBox();
            }
            else if (e.Key == Key.Left && m_IsExtendedRunwayInfoBoxOpen)
            {
                e.Handled = true;
                txtInput.Focus();
                CloseExtendedRunwayBox();
            }
        }

        private void HandleComboboxDoubleClickClick(object sender, MouseButtonEventArgs e)
        {
            var item = listBox.SelectedItem as RunwayDisplayItem;
            if (item != null)
            {
                SelectRunway(item);
            }
        }

        private void txtInput_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (m_IsSettingRunwayText)
            {
                return;
            }

            // Editing the text of a chosen runway drops the selection, and the flag keeps
            // SelectedRunwayChanged from wiping what was typed.
            if (SelectedRunway != null)
            {
                m_IsResettingRunwayDueToTextChanged = true;
                SelectedRunway = null;
                m_IsResettingRunwayDueToTextChanged = false;

                // If the first change only removed characters, such as one Backspace after a
                // runway was chosen, the whole text is cleared rather than leaving part of its
                // name. That assignment re-enters this handler with SelectedRunway already null.
                var firstChange = e.Changes.First();
                if (firstChange.RemovedLength > 0 && firstChange.AddedLength < 1)
                {
                    txtInput.Text = "";
                }
            }

            SearchText = txtInput.Text;
            SetValue(SearchTextProperty, txtInput.Text);
            // Each text change brings the list view back to its first row.
            m_ListBoxScrollViewer?.ScrollToTop();

            // The popup opens on its own only when there is text; clearing the box does not open
            // it.
            if (!popListView.IsOpen && !string.IsNullOrEmpty(txtInput.Text) && !m_IsSettingRunwayText)
            {
                popListView.IsOpen = true;
            }
        }

        private void HandleListboxSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Moving the highlight hides the procedure box, which was showing the previous item's
            // procedures.
            if (extendedRunwayInfoBox.Visibility == Visibility.Visible)
            {
                CloseExtendedRunwayBox();
            }
        }

        private void UpdateSizeParameters(object sender, SizeChangedEventArgs e)
        {
            SetExtraRunwayInfoBoxWidth();
        }

        private void SetExtraRunwayInfoBoxWidth()
        {
            double listWidth = listBox.DesiredSize.Width;
            // The column takes the larger of the list's desired width and the text box width; for
            // example, 150 against 200 gives 200.
            ListColumn.Width = listWidth > txtInput.ActualWidth ? new GridLength(listWidth) : new GridLength(txtInput.ActualWidth);
        }

        private void RegisterToListBoxScrollViewer()
        {
            m_ListBoxScrollViewer = VisualHelpers.GetDescendantByType(listBox, typeof(ScrollViewer)) as ScrollViewer;
            if (m_ListBoxScrollViewer == null)
            {
                // Without the scroll viewer, keyboard scrolling and OpenList cannot work, so
                // Loaded fails here instead.
                throw new Exception("Could not locate scroll viewer of listbox control. If this happens, subclass the listbox and expose the scrollviewer!");
            }
        }

        private void SelectNextItem()
        {
            // From no selection (-1) this highlights the first item.
            listBox.SelectedIndex++;
            listBox.ScrollIntoView(listBox.SelectedItem);
        }

        private void SelectPreviousItem()
        {
            // Stops at the first item, and does nothing when no item is highlighted.
            if (listBox.SelectedIndex <= 0)
            {
                return;
            }

            listBox.SelectedIndex--;
            listBox.ScrollIntoView(listBox.SelectedItem);
        }

        protected override void OnLostFocus(RoutedEventArgs e)
        {
            CloseExtendedRunwayBox();
            base.OnLostFocus(e);
        }

        private void OpenExtendedRunwayBox()
        {
            // Clears the old procedure view, then subscribes to an item that has a runway and
            // airport and starts its asynchronous load. SelectedRunwayPropertyChanged fills the
            // view later. Without airport data, the box stays open and nothing is loaded.
            extendedRunwayInfoBox.Visibility = Visibility.Visible;
            m_IsExtendedRunwayInfoBoxOpen = true;
            ProcedureListBoxSourceItems = null;

            var item = listBox.SelectedItem as RunwayDisplayItem;
            if (item != null && item.Runway != null && item.Runway.Airport != null)
            {
                IsUpdatingProcedureList = true;
                item.PropertyChanged += SelectedRunwayPropertyChanged;
                item.UpdateProcedureDataAsync();
            }
        }

        private void SelectedRunwayPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Hops to the UI thread because the notification may come from the asynchronous load.
            // After the first ProcedureList change the handler unsubscribes, and it fills the view
            // only if that item is still highlighted, so a late result for an item the user moved
            // past is dropped.
            Dispatcher.BeginInvoke(new Action(() =>
            {
                var item = (RunwayDisplayItem)sender;
                if (e.PropertyName.Equals("ProcedureList", StringComparison.CurrentCultureIgnoreCase))
                {
                    item.PropertyChanged -= SelectedRunwayPropertyChanged;
                    if (ReferenceEquals(item, listBox.SelectedItem))
                    {
                        SetProcedureListBoxItems(item);
                        IsUpdatingProcedureList = false;
                    }
                }
            }));
        }

        private void CloseExtendedRunwayBox()
        {
            extendedRunwayInfoBox.Visibility = Visibility.Collapsed;
            m_IsExtendedRunwayInfoBoxOpen = false;
        }

        private void SelectRunway(RunwayDisplayItem item)
        {
            SelectedRunway = item;
        }

        private void OpenList()
        {
            // Pending runway items are rebuilt first, so the Contains check below sees the current
            // list.
            if (m_shouldUpdateRunwaysOnOpen)
            {
                SetListBoxItems();
                m_shouldUpdateRunwaysOnOpen = false;
            }

            popListView.IsOpen = true;

            if (SelectedRunway != null && listBox.Items.Contains(SelectedRunway))
            {
                listBox.SelectedItem = SelectedRunway;
                int index = listBox.Items.IndexOf(SelectedRunway);
                // With item-based scrolling, index 10 gives offset 8, leaving two rows visible
                // above the selected runway.
                m_ListBoxScrollViewer.ScrollToVerticalOffset(index - 2);
            }

            txtInput.Focus();
        }

        private void SetListBoxItems()
        {
            var runways = Runways.Value;
            // A null or empty collection shows the no-runways label and hides the list, but leaves
            // ListBoxSourceItems unchanged.
            if (runways != null && runways.Count > 0)
            {
                NoRunwaysLabel.Visibility = Visibility.Collapsed;
                listBox.Visibility = Visibility.Visible;
                ListBoxSourceItems = new ListCollectionView(new List<RunwayDisplayItem>(runways));
            }
            else
            {
                NoRunwaysLabel.Visibility = Visibility.Visible;
                listBox.SelectedItem = null;
                listBox.Visibility = Visibility.Collapsed;
            }

            // A selected runway missing from the new collection is only logged; the selection
            // itself is kept.
            if (Runways.Value != null && !Runways.Value.Contains(SelectedRunway) && SelectedRunway != null)
            {
                m_Log.Warning("Collection does not contain currently selected runway!");
            }
        }

        private void SetProcedureListBoxItems(RunwayDisplayItem runway)
        {
            if (runway != null && runway.ProcedureList != null && runway.ProcedureList.Any())
            {
                NoProceduresLabel.Visibility = Visibility.Collapsed;
                ProcedureListBox.Visibility = Visibility.Visible;

                // Merges every list in NoUseProcedureList.Values into one list of identifiers to
                // be marked unavailable.
                var noUseProcedures = new List<string>();
                foreach (List<string> procedureIdentifiers in runway.NoUseProcedureList.Values)
                {
                    noUseProcedures.AddRange(procedureIdentifiers);
                }

                ProcedureListBoxSourceItems = new ListCollectionView(new List<AirportProcedureDisplayItem>(ToAirportProcedureDisplayItems(runway.ProcedureList, noUseProcedures)));
                return;
            }

            NoProceduresLabel.Visibility = Visibility.Visible;
            ProcedureListBox.Visibility = Visibility.Collapsed;
        }

        public static ObservableCollection<AirportProcedureDisplayItem> ToAirportProcedureDisplayItems(IEnumerable<SidStarWrapper> procedures, IEnumerable<string> noUseProcedures)
        {
            var displayItems = new ObservableCollection<AirportProcedureDisplayItem>();
            // A null noUseProcedures marks every procedure as available. Matching uses
            // List.Contains, which is exact and case-sensitive on Identifier. For example,
            // procedures A and B with noUse containing B give A available, B unavailable, then one
            // trailing empty item.
            List<string> unavailable = noUseProcedures == null ? new List<string>() : noUseProcedures.ToList();

            foreach (SidStarWrapper procedure in procedures)
            {
                displayItems.Add(new AirportProcedureDisplayItem
                {
                    Procedure = procedure,
                    IsAvailable = !unavailable.Contains(procedure.Identifier)
                });
            }

            if (displayItems.Any())
            {
                // A non-empty result gets one extra blank item at the end; no procedures give an
                // empty collection.
                displayItems.Add(new AirportProcedureDisplayItem());
            }

            return displayItems;
        }

        /// <summary>
        /// A null Runways cancels any pending rebuild and is otherwise ignored. An open list is rebuilt at once, and a closed one is marked
        /// for rebuild on the next OpenList.
        /// </summary>
        private static void RunwaysChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var selector = (ASRunwaySelector)d;
            if (selector.Runways == null)
            {
                selector.m_shouldUpdateRunwaysOnOpen = false;
                return;
            }

            if (selector.popListView.IsOpen)
            {
                selector.SetListBoxItems();
            }
            else
            {
                selector.m_shouldUpdateRunwaysOnOpen = true;
            }
        }

        private static void SelectedRunwayChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var selector = (ASRunwaySelector)d;
            // Any change closes the popup, which through HandlePopupClosed also hides the
            // procedure box.
            selector.popListView.IsOpen = false;

            var newRunway = e.NewValue as RunwayDisplayItem;
            if (newRunway != null)
            {
                string displayText = newRunway.DisplayText;
                // The flag keeps txtInput_TextChanged from treating this write as typing, which
                // would clear the runway just set.
                selector.m_IsSettingRunwayText = true;
                selector.txtInput.Text = displayText;
                selector.SearchText = "";
                selector.m_IsSettingRunwayText = false;
            }
            else if (!selector.m_IsResettingRunwayDueToTextChanged)
            {
                selector.txtInput.Text = "";
            }
        }
    }
}
