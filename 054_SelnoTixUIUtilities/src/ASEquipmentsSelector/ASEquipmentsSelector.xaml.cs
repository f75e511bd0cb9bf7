/*
 * Implements a WPF user control where the user picks equipment items, sees the resulting code as a
 * preview, and writes that code to EquipmentsCode on confirmation. On load it groups the wrap
 * panel's checkboxes into columns by their measured heights, so the arrow keys can jump to the
 * nearest checkbox in the neighbouring column. Items in EquipmentsSource are watched for property
 * changes, and each change rebuilds the preview text through ASEquipmentsUtility. Making
 * SelectorVisibility Visible parses EquipmentsCode back into the items and the 'no equipments'
 * checkbox. Confirming writes a new code and hides the control, while cancelling restores only the
 * 'no equipments' state and hides it.
 */
using Microsoft.Windows.Controls;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace SelnoTix.UIUtilities.ASEquipmentsSelector
{
    /// <summary>
    /// Interaction logic for ASEquipmentsSelector.xaml
    /// </summary>
    public partial class ASEquipmentsSelector : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Maps a column index to a map from each checkbox's Y offset inside the wrap panel to that
        /// checkbox. It is built on Loaded and read by the arrow-key navigation.
        /// </summary>
        private Dictionary<int, Dictionary<double, System.Windows.Controls.CheckBox>> checkBoxMatrix;
        /// <summary>
        /// Holds the state of the 'no equipments' checkbox at the last confirmation, which Cancel
        /// puts back.
        /// </summary>
        bool? noEquipsPreviouslyCheckedVal = false;

        public ASEquipmentsSelector()
        {
            this.InitializeComponent();
            InitializeShortcuts();
        }

        #region ShortcutsSetup
        /// <summary>
        /// Registers the keys on the control itself: Ctrl+Enter confirms like the select button,
        /// Escape cancels, and Left/Right move focus to the nearest checkbox in the adjacent
        /// column. Because these are control-level bindings, they react only to key input routed
        /// through this control.
        /// </summary>
        private void InitializeShortcuts()
        {
            var confirmationShortcut = new KeyBinding(new GalaSoft.MvvmLight.Command.RelayCommand(() => SelectEquipments()),
                new KeyGesture(Key.Return, ModifierKeys.Control));
            var cancelShortcut = new KeyBinding(new GalaSoft.MvvmLight.Command.RelayCommand(() => Cancel()),
                new KeyGesture(Key.Escape));
            var navigateNabourRightCbShortcut = new KeyBinding(new GalaSoft.MvvmLight.Command.RelayCommand(() => FocusNabourCheckBox(Key.Right)),
                new KeyGesture(Key.Right));
            var navigateNabourLeftCbShortcut = new KeyBinding(new GalaSoft.MvvmLight.Command.RelayCommand(() => FocusNabourCheckBox(Key.Left)),
                new KeyGesture(Key.Left));

            this.InputBindings.Add(confirmationShortcut);
            this.InputBindings.Add(cancelShortcut);
            this.InputBindings.Add(navigateNabourRightCbShortcut);
            this.InputBindings.Add(navigateNabourLeftCbShortcut);
        }

        private void equipSelector_Loaded(object sender, RoutedEventArgs e)
        {
            // Building the matrix needs ActualHeight values and positions that exist only after
            // layout, so it happens on Loaded rather than in the constructor.
            InitializeCheckBoxMatrix();
        }

        /// <summary>
        /// Splits the wrap panel's children into columns by adding up their heights. When the
        /// running total passes the panel height, that item starts a new column and the total
        /// restarts at that item's height. Example: with a panel 100 high and items 40 high, the
        /// totals 40, 80 and 120 put the third item in column 1 and reset the total to 40. Each
        /// checkbox is keyed by its Y offset in the panel, and that key serves as its row for
        /// navigation.
        /// </summary>
        private void InitializeCheckBoxMatrix()
        {
            checkBoxMatrix = new Dictionary<int, Dictionary<double, CheckBox>>();

            // Follows first children down from equipmentsContainer to the wrap panel that hosts
            // the generated items.
            var equipWrapPanel = GetControlObject<WrapPanel>(equipmentsContainer);
            double equipWrapPanelHeight = equipWrapPanel.ActualHeight;

            double itemHeight_yAccumulator = 0.0;
            int col = 0;

            var checkBoxCount = VisualTreeHelper.GetChildrenCount(equipWrapPanel);
            checkBoxMatrix[col] = new Dictionary<double, CheckBox>();
            for (int i = 0; i < checkBoxCount; i++)
            {
                // Each child is the presenter that wraps one generated item; its height feeds the
                // column split and its offset gives the row key.
                var panel = GetControlObject<ContentPresenter>(VisualTreeHelper.GetChild(equipWrapPanel, i));
                itemHeight_yAccumulator += panel.ActualHeight;

                var cb = GetControlObject<CheckBox>(panel);
                var itemPositionInPanel = panel.TranslatePoint(new Point(0, 0), equipWrapPanel);

                if (itemHeight_yAccumulator > equipWrapPanelHeight)
                {
                    itemHeight_yAccumulator = panel.ActualHeight;
                    col++;
                    checkBoxMatrix[col] = new Dictionary<double, CheckBox>();
                }

                checkBoxMatrix[col][itemPositionInPanel.Y] = cb;
            }
        }

        /// <summary>
        /// Moves focus to the checkbox in the neighbouring column whose Y offset is closest to the
        /// focused one. It walks that column's entries while keeping the previous entry as a
        /// candidate. At the first entry at or below the current Y, it focuses whichever of the two
        /// is nearer, and the earlier one wins a tie. Example: with focus at Y 40 and neighbour
        /// keys 0, 30 and 60, the distances are 10 and 20, so the Y 30 box gets focus. Nothing
        /// happens when no matrix checkbox has focus or the neighbouring column does not exist.
        /// </summary>
        private void FocusNabourCheckBox(Key arrowKey)
        {
            int? currFocusedCheckBoxCol;
            var currFocusedCheckBoxRow = GetFocusedCheckBoxDepth(out currFocusedCheckBoxCol);

            if (currFocusedCheckBoxRow != null)
            {
                // -1 is never a column key, so any other key, or Left from column 0, falls through
                // without moving focus.
                int nbourColKey = -1;
                if (arrowKey == Key.Right)
                    nbourColKey = currFocusedCheckBoxCol.Value + 1;
                else if (arrowKey == Key.Left)
                    nbourColKey = currFocusedCheckBoxCol.Value - 1;

                if (checkBoxMatrix.ContainsKey(nbourColKey))
                {
                    var nbourColRowCount = checkBoxMatrix[nbourColKey].Count;
                    if (nbourColRowCount > 1)
                    {
                        KeyValuePair<double, CheckBox>? candidateCbItem = null;
                        foreach (var item in checkBoxMatrix[nbourColKey].ToArray())
                        {
                            if (candidateCbItem == null)
                            {
                                candidateCbItem = item;
                            }
                            else
                            {
                                if (currFocusedCheckBoxRow <= item.Key)
                                {
                                    var diffBetweenCurrAndPrim = Math.Abs(currFocusedCheckBoxRow.Value - candidateCbItem.Value.Key);
                                    var diffBetweenCurrAndSec = Math.Abs(currFocusedCheckBoxRow.Value - item.Key);
                                    if (Math.Min(diffBetweenCurrAndPrim, diffBetweenCurrAndSec) == diffBetweenCurrAndPrim)
                                    {
                                        candidateCbItem.Value.Value.Focus();
                                        return;
                                    }

                                    item.Value.Focus();
                                    return;
                                }
                                else if(item.Equals(checkBoxMatrix[nbourColKey].Last()))
                                {
                                    // All entries so far lie above the current Y, so the last one
                                    // is taken as the nearest.
                                    checkBoxMatrix[nbourColKey].Last().Value.Focus();
                                }

                                candidateCbItem = item;
                            }
                        }
                    }
                    else if (nbourColRowCount == 1)
                    {
                        // A column with a single checkbox needs no distance comparison.
                        checkBoxMatrix[nbourColKey].First().Value.Focus();
                    }
                }
            }
        }

        /// <summary>
        /// Finds which checkbox in the matrix has keyboard focus. It returns that checkbox's Y key
        /// and sets column to its column index. Both are null when focus is elsewhere, for example
        /// on a button or the text box.
        /// </summary>
        private double? GetFocusedCheckBoxDepth(out int? column)
        {
            foreach (var colCheckBoxPositions in checkBoxMatrix)
            {
                IEnumerable<KeyValuePair<double, CheckBox>> focusedCheckBoxes = colCheckBoxPositions.Value.Where(cbPair => cbPair.Value.IsFocused);

                if (focusedCheckBoxes.Count() > 0)
                {
                    column = colCheckBoxPositions.Key;
                    var focusedCheckBox = focusedCheckBoxes.First();
                    return (double?)focusedCheckBox.Key;
                }
            }

            column = null;
            return null;
        }

        /// <summary>
        /// Returns parent if it is a T; otherwise it follows the first visual child again and again
        /// until it meets a T. Only the first child at each level is checked, so T must lie on that
        /// chain.
        /// </summary>
        private T GetControlObject<T>(DependencyObject parent)
            where T : DependencyObject
        {
            if (!(parent is T))
            {
                var niu = VisualTreeHelper.GetChild(parent, 0);
                if (!(niu is T))
                {
                    return GetControlObject<T>(niu);
                }

                return niu as T;
            }

            return parent as T;
        }
        #endregion

        #region Dependency Properties

        // Using a DependencyProperty as the backing store for Equipments.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty EquipmentsProperty =
            DependencyProperty.Register("EquipmentsSource", typeof(ObservableCollection<ASEquipSelectorItem>), typeof(ASEquipmentsSelector), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnEquipmentsChanged)));

        public ObservableCollection<ASEquipSelectorItem> EquipmentsSource
        {
            get { return (ObservableCollection<ASEquipSelectorItem>)GetValue(EquipmentsProperty); }
            set { SetValue(EquipmentsProperty, value); }
        }

        /// <summary>
        /// Moves the change subscriptions from the old collection to the new one. This covers the
        /// collection's CollectionChanged, each item's PropertyChanged, and, for multiple-choice
        /// items, each radio choice's PropertyChanged, so picking a radio option refreshes the
        /// preview. Unsubscribing the old collection stops a replaced collection from still
        /// updating this control.
        /// </summary>
        private static void OnEquipmentsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var owner = d as ASEquipmentsSelector;
            var oldData = e.OldValue as ObservableCollection<ASEquipSelectorItem>;
            if (oldData != null)
            {
                oldData.CollectionChanged -= owner.OnEquipmentsCollectionChanged;
                foreach (var item in oldData)
                {
                    item.PropertyChanged -= owner.OnEquipmentItemChanged;

                    // The exact type test means subclasses of ASEquipMultipleChoiceItem are
                    // handled as plain items here.
                    if (item.GetType() == typeof(ASEquipMultipleChoiceItem))
                    {
                        (item as ASEquipMultipleChoiceItem).RadioButtonChoices.ToList().ForEach(x => x.PropertyChanged -= owner.OnEquipmentItemChanged);
                    }
                }
            }

            var newData = e.NewValue as ObservableCollection<ASEquipSelectorItem>;
            if (newData != null)
            {
                newData.CollectionChanged += owner.OnEquipmentsCollectionChanged;
                foreach (var item in newData)
                {
                    item.PropertyChanged += owner.OnEquipmentItemChanged;

                    if (item.GetType() == typeof(ASEquipMultipleChoiceItem))
                    {
                        (item as ASEquipMultipleChoiceItem).RadioButtonChoices.ToList().ForEach(x => x.PropertyChanged += owner.OnEquipmentItemChanged);
                    }
                }
            }
        }

        /// <summary>
        /// Keeps the item subscriptions in step with items added to or removed from the current
        /// collection.
        /// </summary>
        private void OnEquipmentsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.NewItems != null)
            {
                foreach (ASEquipSelectorItem item in e.NewItems)
                {
                    item.PropertyChanged += OnEquipmentItemChanged;
                }
            }

            if (e.OldItems != null)
            {
                foreach (ASEquipSelectorItem item in e.OldItems)
                {
                    item.PropertyChanged -= OnEquipmentItemChanged;
                }
            }
        }

        /// <summary>
        /// Any property change on any watched item or radio choice rebuilds the whole preview from
        /// the full collection.
        /// </summary>
        private void OnEquipmentItemChanged(object sender, EventArgs e)
        {
            equipCodePreviewTxtBox.Text = ASEquipmentsUtility.Instance.GenerateEquipmentsCode(EquipmentsSource, NoEquipsChecked);
        }

        // Using a DependencyProperty as the backing store for Title.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty TitleProperty =
            DependencyProperty.Register("Title", typeof(string), typeof(ASEquipmentsSelector), new FrameworkPropertyMetadata(null));

        public string Title
        {
            get { return (string)GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }

        // Using a DependencyProperty as the backing store for EquipmentsCode.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty EquipmentsCodeProperty =
            DependencyProperty.Register("EquipmentsCode", typeof(string), typeof(ASEquipmentsSelector), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnEquipmentsCodeChanged)));

        public string EquipmentsCode
        {
            get { return (string)GetValue(EquipmentsCodeProperty); }
            set { SetValue(EquipmentsCodeProperty, value); }
        }

        // Using a DependencyProperty as the backing store for SelectorVisibility.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty SelectorVisibilityProperty =
            DependencyProperty.Register("SelectorVisibility", typeof(Visibility), typeof(ASEquipmentsSelector), new FrameworkPropertyMetadata(Visibility.Hidden, new PropertyChangedCallback(OnVisibilityChanged)));

        public Visibility SelectorVisibility
        {
            get { return (Visibility)GetValue(SelectorVisibilityProperty); }
            set { SetValue(SelectorVisibilityProperty, value); }
        }

        /// <summary>
        /// When the bound code changes, it is parsed into the items' IsSelected flags through
        /// TryParseEquipmentsCode. The 'no equipments' checkbox is set from the code only when the
        /// control becomes visible.
        /// </summary>
        private static void OnEquipmentsCodeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ASEquipmentsSelector owner = d as ASEquipmentsSelector;
            bool noEquipmentsChecked = false;
            bool result = ASEquipmentsUtility.Instance.TryParseEquipmentsCode(owner.EquipmentsCode, owner.EquipmentsSource, ref noEquipmentsChecked);
        }

        /// <summary>
        /// Each time the control becomes Visible, it resyncs from EquipmentsCode: the item
        /// selections, the 'no equipments' checkbox, and whether the item list is enabled. A code
        /// that fails to parse blanks the preview, and a code of N disables the list and shows N.
        /// Because this runs on every show, selections left behind by a cancel are replaced by the
        /// last confirmed code.
        /// </summary>
        private static void OnVisibilityChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var visibility = (Visibility)e.NewValue;

            if (visibility == Visibility.Visible)
            {
                ASEquipmentsSelector owner = d as ASEquipmentsSelector;
                bool isNoEquipsChecked = false;
                bool result = ASEquipmentsUtility.Instance.TryParseEquipmentsCode(owner.EquipmentsCode, owner.EquipmentsSource, ref isNoEquipsChecked);

                owner.noEquipsChkBox.IsChecked = isNoEquipsChecked;
                if (!result)
                {
                    owner.equipCodePreviewTxtBox.Text = "";
                }

                owner.equipmentsContainer.IsEnabled = !isNoEquipsChecked;

                if (isNoEquipsChecked)
                {
                    owner.equipCodePreviewTxtBox.Text = "N";
                }
            }
        }
        #endregion

        /// <summary>
        /// Reads IsChecked.Value, so it expects the checkbox to hold true or false rather than
        /// null.
        /// </summary>
        private bool NoEquipsChecked { get { return this.noEquipsChkBox.IsChecked.Value; } }

        #region InteractionEvents
        /// <summary>
        /// Resets to an empty selection: all items cleared, 'no equipments' unchecked, the list
        /// re-enabled and the preview blank. EquipmentsCode itself stays the same until the user
        /// confirms.
        /// </summary>
        private void ClearSelectedEquipments_Click(object sender, RoutedEventArgs e)
        {
            EquipmentsSource.ToList().ForEach(x => x.IsSelected = false);
            noEquipsChkBox.IsChecked = false;
            equipmentsContainer.IsEnabled = true;

            equipCodePreviewTxtBox.Text = "";
        }

        private void SelectEquipments_Click(object sender, RoutedEventArgs e)
        {
            SelectEquipments();
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            Cancel();
        }

        /// <summary>
        /// Restores only the 'no equipments' checkbox from the last confirmation before hiding.
        /// Item selections come back from the re-parse done the next time the control is shown.
        /// </summary>
        private void Cancel()
        {
            noEquipsChkBox.IsChecked = noEquipsPreviouslyCheckedVal;
            equipmentsContainer.IsEnabled = !NoEquipsChecked;
            SelectorVisibility = Visibility.Hidden;
        }

        /// <summary>
        /// Writes the code built from the current selection into EquipmentsCode, which re-parses it
        /// into the items when the value differs. It then records the 'no equipments' state for
        /// Cancel and hides the control.
        /// </summary>
        private void SelectEquipments()
        {
            EquipmentsCode = ASEquipmentsUtility.Instance.GenerateEquipmentsCode(EquipmentsSource, NoEquipsChecked);
            noEquipsPreviouslyCheckedVal = noEquipsChkBox.IsChecked;
            equipmentsContainer.IsEnabled = !NoEquipsChecked;
            SelectorVisibility = Visibility.Hidden;
        }

        /// <summary>
        /// Records the current 'no equipments' state as the value Cancel restores, and syncs the
        /// list's enabled state to it.
        /// </summary>
        private void SavePreviousEquipmentsState(ObservableCollection<ASEquipSelectorItem> equipments)
        {
            noEquipsPreviouslyCheckedVal = noEquipsChkBox.IsChecked;
            equipmentsContainer.IsEnabled = !NoEquipsChecked;
        }

        /// <summary>
        /// Checking 'no equipments' disables the item list and shows N in the preview. Unchecking
        /// it re-enables the list and previews the code of the items still selected.
        /// </summary>
        private void NoEquips_Clicked(object sender, RoutedEventArgs e)
        {
            if (noEquipsChkBox.IsChecked != null)
            {
                equipmentsContainer.IsEnabled = !NoEquipsChecked;
                equipCodePreviewTxtBox.Text = ASEquipmentsUtility.Instance.
                    GenerateEquipmentsCode(EquipmentsSource, NoEquipsChecked);
            }
        }
        #endregion
    }
}
