/*
 * Implements a pop-up selector that builds a code string from two collections of selectable items,
 * shows it in a preview text box and commits it to OtherInfoCode on OK. The collections are
 * dependency properties whose change callbacks subscribe to each item's PropertyChanged, so an
 * item edit rebuilds the preview through GetConcatenatedItemsString. When the child window becomes
 * visible, the current selections are cloned into snapshots; Cancel puts those snapshots back, and
 * OK optionally validates, then commits and takes a new snapshot. After the child window loads,
 * the check boxes are mapped into columns by their layout position, so the Left and Right arrow
 * bindings can move focus to the checkbox at the nearest height in the next column.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using GalaSoft.MvvmLight.Command;
using Telerik.Windows.Controls;

namespace SelnoTix.UIUtilities.ASOtherInfoSelector
{
    public partial class ASOtherInfoSelector
    {
        /// <summary>
        /// Assigning a new collection runs OnItemsChanged, which moves the item and collection
        /// handlers from the old collection to the new one.
        /// </summary>
        public static readonly DependencyProperty SmallOtherInfoItemsProperty = DependencyProperty.Register(
        "SmallOtherInfoItems", typeof(ObservableCollection<ASOtherInfoItem>), typeof(ASOtherInfoSelector),
        new FrameworkPropertyMetadata(OnItemsChanged));

        /// <summary>
        /// Wired the same way as the small items, through OnBigItemsChanged; elsewhere its items
        /// are also handled as ASOtherInfoItem (Union, ClearSelectedItems).
        /// </summary>
        public static readonly DependencyProperty BigOtherInfoItemsProperty = DependencyProperty.Register(
        "BigOtherInfoItems", typeof(ObservableCollection<ASOtherInfoBigItem>), typeof(ASOtherInfoSelector),
        new FrameworkPropertyMetadata(OnBigItemsChanged));

        /// <summary>
        /// Holds the committed result: the preview text that SelectItems copies in.
        /// </summary>
        public static readonly DependencyProperty OtherInfoCodeProperty = DependencyProperty.Register(
        "OtherInfoCode", typeof(string), typeof(ASOtherInfoSelector));

        /// <summary>
        /// SelectItems and Cancel set this to Hidden to close the selector;
        /// ChildWindow_IsVisibleChanged takes a snapshot only while this is Visible, which is also
        /// the value when unset.
        /// </summary>
        public static readonly DependencyProperty SelectorVisibilityProperty = DependencyProperty.Register(
        "SelectorVisibility", typeof(Visibility), typeof(ASOtherInfoSelector));

        /// <summary>
        /// InitializeDimensions sets this to 410 minus the same reduction it subtracts from Height.
        /// </summary>
        public static readonly DependencyProperty ItemsContainerHeightProperty = DependencyProperty.Register(
        "ItemsContainerHeight", typeof(double), typeof(ASOtherInfoSelector));

        /// <summary>
        /// Registered on this type, so it is a property separate from FrameworkElement.Height; the
        /// new CLR wrapper below hides the inherited one only when the control is accessed as this
        /// type.
        /// </summary>
        public static readonly DependencyProperty HeightProperty = DependencyProperty.Register(
        "Height", typeof(double), typeof(ASOtherInfoSelector));

        public static readonly DependencyProperty WidthProperty = DependencyProperty.Register(
        "Width", typeof(double), typeof(ASOtherInfoSelector));

        /// <summary>
        /// SelectItems reads this to allow a commit despite blank values; the noItemsChkBox check
        /// state is tracked separately.
        /// </summary>
        public static readonly DependencyProperty NoItemsCheckedProperty = DependencyProperty.Register(
        "NoItemsChecked", typeof(bool), typeof(ASOtherInfoSelector));

        /// <summary>
        /// When false, SelectItems commits without the NAV and blank-value checks.
        /// </summary>
        public static readonly DependencyProperty AutoValidationEnabledProperty = DependencyProperty.Register(
        "AutoValidationEnabled", typeof(bool), typeof(ASOtherInfoSelector));

        /// <summary>
        /// The change callback opens or closes testChildWindow.
        /// </summary>
        public static readonly DependencyProperty DialogBoxVisibilityProperty = DependencyProperty.Register(
        "DialogBoxVisibility", typeof(Visibility), typeof(ASOtherInfoSelector),
        new FrameworkPropertyMetadata(DialogBoxVisibilityChanged));

        public static readonly DependencyProperty DialogBoxMessageProperty = DependencyProperty.Register(
        "DialogBoxMessage", typeof(string), typeof(ASOtherInfoSelector));


        /// <summary>
        /// Clones of the items, taken when the selector opens, commits or cancels; Cancel assigns
        /// them back as the live collections. They stay null until the first snapshot, and until
        /// then Cancel clears the selections instead.
        /// </summary>
        private ObservableCollection<ASOtherInfoItem> smallSnapshot;
        private ObservableCollection<ASOtherInfoBigItem> bigSnapshot;
        /// <summary>
        /// Maps a column index to a second map from each checkbox's Y offset in the wrap panel to
        /// that checkbox; InitializeCheckBoxMatrix builds it and the arrow-key navigation reads it.
        /// </summary>
        private Dictionary<int, Dictionary<double, CheckBox>> checkBoxMatrix;
        /// <summary>
        /// State of the no-items check box at the last snapshot, which Cancel restores.
        /// </summary>
        private bool? prevNoItemsChecked;

        public ObservableCollection<ASOtherInfoItem> SmallOtherInfoItems
        {
            get { return (ObservableCollection<ASOtherInfoItem>)GetValue(SmallOtherInfoItemsProperty); }
            set { SetValue(SmallOtherInfoItemsProperty, value); }
        }

        public ObservableCollection<ASOtherInfoBigItem> BigOtherInfoItems
        {
            get

            { return (ObservableCollection<ASOtherInfoBigItem>)GetValue(BigOtherInfoItemsProperty); }
            set { SetValue(BigOtherInfoItemsProperty, value); }
        }

        /// <summary>
        /// Detaches the control's handlers from the outgoing collection and its items and attaches
        /// them to the incoming one, so only the current collection drives preview updates. A null
        /// old or new value skips that half of the work.
        /// </summary>
        private static void OnItemsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = d as ASOtherInfoSelector;
            var oldValue = e.OldValue as ObservableCollection<ASOtherInfoItem>;
            if (oldValue != null)
            {
                oldValue.CollectionChanged -= control.OnItemsCollectionChanged;
                foreach (var item in oldValue)
                {
                    item.PropertyChanged -= control.OnOtherInfoItemChanged;
                }
            }

            var newValue = e.NewValue as ObservableCollection<ASOtherInfoItem>;
            if (newValue != null)
            {
                newValue.CollectionChanged += control.OnItemsCollectionChanged;
                foreach (var item in newValue)
                {
                    item.PropertyChanged += control.OnOtherInfoItemChanged;
                }
            }
        }

        /// <summary>
        /// Keeps per-item subscriptions in step with additions and removals. Adding or removing an
        /// item does not rebuild the preview by itself; only a later item PropertyChanged does.
        /// </summary>
        private void OnItemsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.NewItems != null)
            {
                foreach (ASOtherInfoItem ele in e.NewItems)
                {
                    ele.PropertyChanged += OnOtherInfoItemChanged;
                }
            }
            if (e.OldItems != null)
            {
                foreach (ASOtherInfoItem ele in e.OldItems)
                {
                    ele.PropertyChanged -= OnOtherInfoItemChanged;
                }
            }
        }

        /// <summary>
        /// Shared handler for item property changes in both collections; it rebuilds the whole
        /// preview string each time.
        /// </summary>
        private void OnOtherInfoItemChanged(object sender, EventArgs e)
        {
            this.infoPreviewTxtBox.Text = this.GetConcatenatedItemsString();
        }

        /// <summary>
        /// Mirrors OnItemsChanged for the big items and uses the same item-level handler.
        /// </summary>
        private static void OnBigItemsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = d as ASOtherInfoSelector;
            var oldValue = e.OldValue as ObservableCollection<ASOtherInfoBigItem>;
            if (oldValue != null)
            {
                oldValue.CollectionChanged -= control.OnBigItemsCollectionChanged;
                foreach (var item in oldValue)
                {
                    item.PropertyChanged -= control.OnOtherInfoItemChanged;
                }
            }

            var newValue = e.NewValue as ObservableCollection<ASOtherInfoBigItem>;
            if (newValue != null)
            {
                newValue.CollectionChanged += control.OnBigItemsCollectionChanged;
                foreach (var item in newValue)
                {
                    item.PropertyChanged += control.OnOtherInfoItemChanged;
                }
            }
        }

        private void OnBigItemsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.NewItems != null)
            {
                foreach (ASOtherInfoBigItem ele in e.NewItems)
                {
                    ele.PropertyChanged += OnOtherInfoItemChanged;
                }
            }
            if (e.OldItems != null)
            {
                foreach (ASOtherInfoBigItem ele in e.OldItems)
                {
                    ele.PropertyChanged -= OnOtherInfoItemChanged;
                }
            }
        }

        public string OtherInfoCode
        {
            get { return (string)GetValue(OtherInfoCodeProperty); }
            set { SetValue(OtherInfoCodeProperty, value); }
        }

        public Visibility SelectorVisibility
        {
            get { return (Visibility)GetValue(SelectorVisibilityProperty); }
            set { SetValue(SelectorVisibilityProperty, value); }
        }

        public double ItemsContainerHeight
        {
            get { return (double)GetValue(ItemsContainerHeightProperty); }
            set { SetValue(ItemsContainerHeightProperty, value); }
        }

        public new double Height
        {
            get { return (double)GetValue(HeightProperty); }
            set { SetValue(HeightProperty, value); }
        }

        public new double Width
        {
            get { return (double)GetValue(WidthProperty); }
            set { SetValue(WidthProperty, value); }
        }

        public bool NoItemsChecked
        {
            get { return (bool)GetValue(NoItemsCheckedProperty); }
            set { SetValue(NoItemsCheckedProperty, value); }
        }

        public bool AutoValidationEnabled
        {
            get { return (bool)GetValue(AutoValidationEnabledProperty); }
            set { SetValue(AutoValidationEnabledProperty, value); }
        }

        public Visibility DialogBoxVisibility
        {
            get { return (Visibility)GetValue(DialogBoxVisibilityProperty); }
            set { SetValue(DialogBoxVisibilityProperty, value); }
        }

        public string DialogBoxMessage
        {
            get { return (string)GetValue(DialogBoxMessageProperty); }
            set { SetValue(DialogBoxMessageProperty, value); }
        }

        /// <summary>
        /// Visible opens testChildWindow; any other value, Hidden or Collapsed, closes it.
        /// </summary>
        public static void DialogBoxVisibilityChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ASOtherInfoSelector control = d as ASOtherInfoSelector;

            if (control != null)
            {
                if (control.DialogBoxVisibility == Visibility.Visible)
                {
                    control.testChildWindow.WindowState = Microsoft.Windows.Controls.WindowState.Open;
                }
                else
                {
                    control.testChildWindow.WindowState = Microsoft.Windows.Controls.WindowState.Closed;
                }
            }
        }

        /// <summary>
        /// Clears both collections; each call also unchecks the no-items check box.
        /// </summary>
        private void ClearSelectedItems_Click(object sender, RoutedEventArgs e)
        {
            this.ClearSelectedItems(this.SmallOtherInfoItems);
            this.ClearSelectedItems(this.BigOtherInfoItems);
        }

        private void testChildWindow_Closed(object sender, EventArgs e)
        {
            this.testChildWindow.Visibility = Visibility.Hidden;
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            this.Cancel();
        }

        private void Ok_Click(object sender, RoutedEventArgs e)
        {
            this.SelectItems();
        }

        /// <summary>
        /// Concatenate each selected item from both sets
        /// </summary>
        private string GetConcatenatedItemsString()
        {
            // Joins the selected items from both collections with single spaces, but holds back
            // the RMK item and appends it last. Example: selecting A, RMK and B gives "A B RMK"; A
            // then RMK gives "A RMK"; only RMK gives "RMK". With nothing selected the result is an
            // empty string.
            string concatenatedItems = "";
            // If the no-items box is checked or either collection is null, the result is "0" and
            // the item container is disabled; otherwise the container is enabled again.
            if (!noItemsChkBox.IsChecked.Value && SmallOtherInfoItems != null && BigOtherInfoItems != null)
            {
                this.otherInfoItemsContainer.IsEnabled = true;
                // Union yields the distinct selected items as ASOtherInfoItem, with the small
                // items first.
                var selectedItems = SmallOtherInfoItems.Where(e => e.IsSelected).Union(BigOtherInfoItems.Where(e => e.IsSelected));
                if (selectedItems.Count() > 0)
                {
                    ASOtherInfoItem rmk = null;
                    foreach (ASOtherInfoItem item in selectedItems)
                    {
                        if (item.ItemIndicator != "RMK")
                        {
                            concatenatedItems += item.ToString();
                        }
                        else
                        {
                            rmk = item;
                        }
                        // The last-item test evaluates the query again and compares with ==. On
                        // the last item a held RMK is appended, with a separating space unless the
                        // last item is the RMK itself.
                        if (item == selectedItems.Last())
                        {
                            if (rmk != null)
                            {
                                concatenatedItems += (item != rmk ? " " : "") + rmk.ToString();
                            }
                        }
                        else if (item != rmk)
                        {
                            // A space follows each item that is not last, except the RMK, so
                            // holding the RMK back leaves no double space.
                            concatenatedItems += " ";
                        }
                    }
                }
            }
            else
            {
                concatenatedItems = "0";
                this.otherInfoItemsContainer.IsEnabled = false;
            }
            return concatenatedItems;
        }

        /// <summary>
        /// Builds new collections from each item's Clone, replacing any earlier snapshot, so Cancel
        /// can bring back this state together with the no-items check state.
        /// </summary>
        private void SaveCurrentSelections()
        {
            this.smallSnapshot = new ObservableCollection<ASOtherInfoItem>();
            this.bigSnapshot = new ObservableCollection<ASOtherInfoBigItem>();

            if (SmallOtherInfoItems != null)
            {
                foreach (var item in SmallOtherInfoItems)
                {
                    this.smallSnapshot.Add(item.Clone() as ASOtherInfoItem);
                }
            }
            if (BigOtherInfoItems != null)
            {
                foreach (var item in BigOtherInfoItems)
                {
                    this.bigSnapshot.Add(item.Clone() as ASOtherInfoBigItem);
                }
            }
            this.prevNoItemsChecked = noItemsChkBox.IsChecked;
        }

        /// <summary>
        /// With auto-validation on, nothing is committed when IsNAVAutoSelected has just selected
        /// NAV. An alert appears instead when a selected small item has a blank value and
        /// NoItemsChecked is false. A commit copies the current preview text into OtherInfoCode,
        /// takes a snapshot and hides the selector.
        /// </summary>
        private void SelectItems()
        {
            if (AutoValidationEnabled)
            {
                if (!IsNAVAutoSelected())
                {
                    if (!BlankSelectedItemsExists() || this.NoItemsChecked)
                    {
                        this.OtherInfoCode = this.infoPreviewTxtBox.Text;
                        this.SaveCurrentSelections();
                        this.SelectorVisibility = Visibility.Hidden;
                    }
                    else
                    {
                        RadWindow.Alert(
                            new DialogParameters()
                            {
                                Header = new ContentPresenter() { Content = "Empty fields" },
                                Content = "Some of the selected items' values are empty.",
                                Theme = new Telerik.Windows.Controls.Office_SilverTheme()
                            });
                    }
                }
            }
            else
            {
                this.OtherInfoCode = this.infoPreviewTxtBox.Text;
                this.SaveCurrentSelections();
                this.SelectorVisibility = Visibility.Hidden;
            }
        }

        /// <summary>
        /// Assigning a snapshot as the property value runs OnItemsChanged, so the restored
        /// collection becomes the one wired for preview updates.
        /// </summary>
        private void Cancel()
        {
            // Restore previous selections
            if (this.smallSnapshot != null)
                this.SmallOtherInfoItems = this.smallSnapshot;
            else this.ClearSelectedItems(this.SmallOtherInfoItems);

            if (this.bigSnapshot != null)
                this.BigOtherInfoItems = this.bigSnapshot;
            else this.ClearSelectedItems(this.BigOtherInfoItems);

            // Restored before the preview is rebuilt, because GetConcatenatedItemsString reads
            // this check box.
            this.noItemsChkBox.IsChecked = this.prevNoItemsChecked;
            this.infoPreviewTxtBox.Text = GetConcatenatedItemsString();
            this.SelectorVisibility = Visibility.Hidden;
            // Snapshots again after restoring, so the live collection (the former snapshot) and
            // the new snapshot are separate collections of separate clones.
            this.SaveCurrentSelections();
        }

        /// <summary>
        /// Calls ClearSelection on each item and unchecks the no-items box; the generic constraint
        /// lets one method take both collections.
        /// </summary>
        private void ClearSelectedItems<T>(ObservableCollection<T> items) where T : ASOtherInfoItem
        {
            foreach (T ele in items)
            {
                ele.ClearSelection();
            }
            this.noItemsChkBox.IsChecked = false;
        }

        /// <summary>
        /// Returns true only when a selected PBN item's value contains one of the listed codes and
        /// the NAV item is not yet selected; it then selects NAV and shows an alert, so the user
        /// can enter a NAV value before committing. Example: a PBN value containing "D1" with NAV
        /// unselected gives true; with NAV already selected it gives false. The first listed code
        /// found decides the result.
        /// </summary>
        private bool IsNAVAutoSelected()
        {
            var pbnItem = SmallOtherInfoItems.SingleOrDefault(e => e.ItemIndicator == "PBN");

            if (pbnItem.IsSelected)
            {
                foreach (var navVal in new string[] { "B1", "B2", "C1", "C2", "D1", "D2", "O1", "O2" })
                {
                    if (pbnItem.ItemValue.Contains(navVal))
                    {
                        var nvgItem = SmallOtherInfoItems.SingleOrDefault(e => e.ItemIndicator == "NAV");
                        if (!nvgItem.IsSelected)
                        {
                            nvgItem.IsSelected = true;
                            string str = "The PBN code:  " + pbnItem.ToString() + " has automatically selected equipment 'G' in item 10.A.\n\nBecause equipment 'G' has been selected, the NAV/ has now also been selected for you. Please enter a NAV/ code.";
                            RadWindow.Alert(
                                new DialogParameters()
                                {
                                    Header = new ContentPresenter() { Content = "NAV/ code required" },
                                    Content = new TextBlock() { Text = str, TextWrapping = TextWrapping.Wrap, Width = 250 },
                                    Theme = new Telerik.Windows.Controls.Office_SilverTheme()
                                });

                            return true;
                        }
                        else
                        {
                            return false;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Checks only the small items: true when any selected one has a null, empty or whitespace
        /// ItemValue.
        /// </summary>
        private bool BlankSelectedItemsExists()
        {
            var emptySelectedItems = (from e in this.SmallOtherInfoItems where e.IsSelected && String.IsNullOrWhiteSpace(e.ItemValue) select e);

            if (emptySelectedItems == null)
            {
                return true;
            }
            return (emptySelectedItems.Count() > 0);
        }

        /// <summary>
        /// When resolution is less than 1080 the "Other Info" selector box cannot fit in the FPL window
        /// Therefore when resolution is less than 1080 we need to reduce the height of the selector box
        /// </summary>
        private void InitializeDimensions()
        {
            // Example: at a screen height of 768 the reduction is (1080 - 768) / 312 * 100 = 100,
            // giving Height 500 and ItemsContainerHeight 310. At 1080 or more they stay 600 and
            // 410.
            var primaryScreenHeight = SystemParameters.PrimaryScreenHeight;
            var heightReduction = 0.0;

            if (primaryScreenHeight < 1080)
            {
                heightReduction = (((1080 - primaryScreenHeight) / 312) * 100);
            }
            this.Height = 600 - heightReduction;
            this.Width = 615;
            this.ItemsContainerHeight = 410 - heightReduction;
        }

        /// <summary>
        /// Checkbox matrix is a column same as column in the ui for the check boxes.
        /// We use this to determine which key to focus when pressing left and right arrow keys
        /// </summary>
        private void InitializeCheckBoxMatrix()
        {
            // Columns are inferred from heights: child heights are summed, and when the total
            // passes the panel's ActualHeight a new column starts, with that child's height as the
            // new total. Example: a panel 100 high with children 40 high gives totals 40, 80, then
            // 120, so the third child opens column 1 with a total of 40.
            this.checkBoxMatrix = new Dictionary<int, Dictionary<double, CheckBox>>();

            // Needs ActualHeight and TranslatePoint from the laid-out items, so it runs from
            // ChildWindow_Loaded.
            var othersItemsContainer = this.GetControlObject<WrapPanel>(this.otherInfoContainer);
            var othersItemsContainerHeight = othersItemsContainer.ActualHeight;

            var accumulatedItemHeight = 0.0;
            var column = 0;
            var othersItemsContainerChildCount = VisualTreeHelper.GetChildrenCount(othersItemsContainer);
            this.checkBoxMatrix[column] = new Dictionary<double, CheckBox>();
            for (var childIndex = 0; childIndex < othersItemsContainerChildCount; childIndex++)
            {
                var containerObj = this.GetControlObject<ContentPresenter>(VisualTreeHelper.GetChild(othersItemsContainer, childIndex));
                accumulatedItemHeight += containerObj.ActualHeight;
                var checkBoxItem = this.GetControlObject<CheckBox>(containerObj);
                var checkBoxPoint = containerObj.TranslatePoint(new Point(0, 0), othersItemsContainer);

                if (accumulatedItemHeight > othersItemsContainerHeight)
                {
                    accumulatedItemHeight = containerObj.ActualHeight;
                    column++;
                    this.checkBoxMatrix[column] = new Dictionary<double, CheckBox>();
                }

                // Keyed by the container's Y offset in the panel; two containers at the same
                // offset in one column share an entry, and the later one is kept.
                this.checkBoxMatrix[column][checkBoxPoint.Y] = checkBoxItem;
            }
        }

        /// <summary>
        /// Focus to a checkbox that has same depth
        /// This looks for object by depth of the focused checkbox
        /// </summary>
        private void FocusNabourCheckBox(Key arrowKey)
        {
            // Right targets the next column and Left the previous one. Nothing happens when no
            // mapped checkbox has focus or when the target column does not exist, as beyond either
            // edge.
            int? column;
            var focusedCheckboxDepth = GetFocusedCheckBoxDepth(out column);
            if (focusedCheckboxDepth.HasValue)
            {
                int nextColumn = -1;
                if (arrowKey == Key.Right) nextColumn = column.Value + 1;
                else if (arrowKey == Key.Left) nextColumn = column.Value - 1;

                if (checkBoxMatrix.ContainsKey(nextColumn))
                {
                    var checkboxSetCount = checkBoxMatrix[nextColumn].Count;

                    if (checkboxSetCount > 1)
                    {
                        // Walks the target column in the dictionary's enumeration order, keeping
                        // the previous entry as nearest. At the first entry whose Y is not less
                        // than the focused depth, it focuses whichever of that entry and the
                        // previous one is closer; the previous entry wins a tie. If no entry
                        // qualifies, the last entry gets focus. Example: keys 0, 30 and 60 with
                        // focused depth 40: 30 becomes nearest, then at 60 the distances are 10
                        // and 20, so 30 gets focus.
                        KeyValuePair<double, CheckBox>? nearest = null;
                        foreach (var item in checkBoxMatrix[nextColumn].ToArray())
                        {
                            if (nearest == null)
                            {
                                nearest = item;
                            }
                            else
                            {
                                if (focusedCheckboxDepth.Value <= item.Key)
                                {
                                    var nearestCheckboxOld = Math.Abs(focusedCheckboxDepth.Value - nearest.Value.Key);
                                    var nearestCheckboxNew = Math.Abs(focusedCheckboxDepth.Value - item.Key);
                                    if (Math.Min(nearestCheckboxOld, nearestCheckboxNew) == nearestCheckboxOld)
                                    {
                                        nearest.Value.Value.Focus();
                                    }
                                    else
                                    {
                                        item.Value.Focus();
                                    }
                                    return;
                                }
                                else
                                {
                                    if (item.Key == checkBoxMatrix[nextColumn].ToArray()[checkboxSetCount - 1].Key)
                                    {
                                        checkBoxMatrix[nextColumn].ToArray()[checkboxSetCount - 1].Value.Focus();
                                    }
                                    nearest = item;
                                }
                            }
                        }
                    }
                    else if (checkboxSetCount == 1)
                    {
                        // A column with one entry just gets focus; an empty column is skipped.
                        checkBoxMatrix[nextColumn].First().Value.Focus();
                    }
                }
            }
        }

        /// <summary>
        /// Get the last focused checkbox depth/height
        /// This is needed to know which checkboxes is near by the currently focused one
        /// </summary>
        /// <param name="column">Return the detected focused column index</param>
        /// <returns>Return the height of the detected focused checkbox</returns>
        private double? GetFocusedCheckBoxDepth(out int? column)
        {
            // Returns the Y key and column of the first focused checkbox found; both are null when
            // no mapped checkbox has focus.
            foreach (var item in checkBoxMatrix)
            {
                var checkBoxRows = item.Value.Where(e => e.Value.IsFocused);
                if (checkBoxRows.Count() > 0)
                {
                    column = item.Key;
                    var row = checkBoxRows.First();

                    return row.Key;
                }
            }

            column = null;
            return null;
        }

        /// <summary>
        /// Looks for any dependancy object of any specified type
        /// </summary>
        private T GetControlObject<T>(DependencyObject parent) where T : DependencyObject
        {
            // Descends only through the first visual child at each level until it reaches a node
            // of type T, and returns the parent itself when it already matches; sibling branches
            // are never searched.
            if (!(parent is T))
            {
                var childObj = VisualTreeHelper.GetChild(parent, 0);
                if (!(childObj is T))
                {
                    return GetControlObject<T>(childObj);
                }
                else
                {
                    return childObj as T;
                }
            }
            else
            {
                return parent as T;
            }
        }

        /// <summary>
        /// A snapshot is taken each time the window becomes visible while the selector is shown,
        /// and Cancel later restores it; the preview is refreshed at the same time.
        /// </summary>
        private void ChildWindow_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if ((bool)e.NewValue && this.SelectorVisibility == Visibility.Visible)
            {
                this.SaveCurrentSelections();
                this.infoPreviewTxtBox.Text = this.GetConcatenatedItemsString();
            }
        }

        private void ChildWindow_Loaded(object sender, RoutedEventArgs e)
        {
            InitializeCheckBoxMatrix();
        }

        /// <summary>
        /// Ctrl+Enter takes the same path as OK and Escape the same as Cancel; the Left and Right
        /// arrows move focus across checkbox columns. As bindings on the control, these gestures
        /// act while focus is inside it.
        /// </summary>
        private void InitializeShortcuts()
        {
            KeyBinding okkey = new KeyBinding(new RelayCommand(() =>
            {
                SelectItems();
            }), Key.Return, ModifierKeys.Control);
            KeyBinding cancelkey = new KeyBinding(new RelayCommand(() =>
            {
                this.Cancel();
            }), new KeyGesture(Key.Escape));
            KeyBinding nextCheckboxKey = new KeyBinding(new RelayCommand(() =>
            {
                FocusNabourCheckBox(Key.Right);
            }), new KeyGesture(Key.Right));
            KeyBinding previousCheckboxKey = new KeyBinding(new RelayCommand(() =>
            {
                FocusNabourCheckBox(Key.Left);
            }), new KeyGesture(Key.Left));

            this.InputBindings.Add(okkey);
            this.InputBindings.Add(cancelkey);
            this.InputBindings.Add(nextCheckboxKey);
            this.InputBindings.Add(previousCheckboxKey);
        }
    }
}
