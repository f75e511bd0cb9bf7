/*
 * A drop-down style selector for NAV cycles, made of a text box, a button and a popup list box
 * built from a lazily supplied collection of NAVCycleViewItem wrappers. When NavCycles changes,
 * the list is rebuilt at once if the popup is open; otherwise a flag defers the rebuild to the
 * next OpenList. Keyboard, mouse-up and double-click handlers are wired once, on the first Loaded.
 * They route every pick through SelectNavCycle, which rejects items whose dataset is missing or
 * known to be unreachable. Setting SelectedNavCycle closes the popup and writes the item's
 * upper-cased name into the text box.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using GalaSoft.MvvmLight.Command;
using Telerik.Windows.Controls;

namespace SelnoTix.UIUtilities.NavCycleSelector
{

	/// <summary>
	/// Interaction logic for ASNavCycleSelector.xaml
	/// </summary>
	public partial class ASNavCycleSelector : UserControl
	{
		public static readonly DependencyProperty NavCycleSelectedInListCommandProperty = DependencyProperty.Register("NavCycleSelectedInListCommand", typeof(RelayCommand<NAVCycleViewItem>), typeof(ASNavCycleSelector), new UIPropertyMetadata((PropertyChangedCallback)null));

		/// <summary>
		/// Each SetListBoxItems run that finds items replaces this with a new ListCollectionView
		/// over a copy of NavCycles.Value.
		/// </summary>
		public static readonly DependencyProperty ListBoxSourceItemsProperty = DependencyProperty.Register("ListBoxSourceItems", typeof(ListCollectionView), typeof(ASNavCycleSelector), new UIPropertyMetadata((PropertyChangedCallback)null));

		public static readonly DependencyProperty SearchTextProperty = DependencyProperty.Register("SearchText", typeof(string), typeof(ASNavCycleSelector), new FrameworkPropertyMetadata((PropertyChangedCallback)null));

		public static readonly DependencyProperty SelectedNavCycleProperty = DependencyProperty.Register("SelectedNavCycle", typeof(NAVCycleViewItem), typeof(ASNavCycleSelector), new PropertyMetadata((object)null, SelectedNavCycleChanged));

		/// <summary>
		/// NavCycles is Lazy, so the collection is only materialised when SetListBoxItems runs,
		/// either from OpenList or from a change that arrives while the popup is open.
		/// </summary>
		public static readonly DependencyProperty NavCyclesProperty = DependencyProperty.Register("NavCycles", typeof(Lazy<ObservableCollection<NAVCycleViewItem>>), typeof(ASNavCycleSelector), new FrameworkPropertyMetadata((PropertyChangedCallback)null, NavCyclesChanged));

		/// <summary>
		/// When true, clearing SelectedNavCycle leaves the text box contents untouched instead of
		/// emptying them.
		/// </summary>
		private bool m_IsResettingNavCycleDueToTextChanged;

		/// <summary>
		/// Set when NavCycles changes while the popup is closed; OpenList consumes it by rebuilding
		/// the list and then clearing it.
		/// </summary>
		private bool m_shouldUpdateNavCyclesOnOpen;

		private readonly ASLog m_Log = ASLogManager.Instance.GetLogger(typeof(ASNavCycleSelector));

		public NAVCycleViewItem SelectedNavCycle
		{
			get
			{
				return (NAVCycleViewItem)GetValue(SelectedNavCycleProperty);
			}
			set
			{
				SetValue(SelectedNavCycleProperty, value);
			}
		}

		public string SearchText
		{
			get
			{
				return (string)GetValue(SearchTextProperty);
			}
			set
			{
				SetValue(SearchTextProperty, value);
			}
		}

		public Lazy<ObservableCollection<NAVCycleViewItem>> NavCycles
		{
			get
			{
				return (Lazy<ObservableCollection<NAVCycleViewItem>>)GetValue(NavCyclesProperty);
			}
			set
			{
				SetValue(NavCyclesProperty, value);
			}
		}

		public ListCollectionView ListBoxSourceItems
		{
			get
			{
				return (ListCollectionView)GetValue(ListBoxSourceItemsProperty);
			}
			set
			{
				SetValue(ListBoxSourceItemsProperty, value);
			}
		}

		public RelayCommand<NAVCycleViewItem> NavCycleSelectedInListCommand
		{
			get
			{
				return (RelayCommand<NAVCycleViewItem>)GetValue(NavCycleSelectedInListCommandProperty);
			}
			set
			{
				SetValue(NavCycleSelectedInListCommandProperty, value);
			}
		}

		public ASNavCycleSelector()
		{
			InitializeComponent();
			// Forces the list box template to be built during construction rather than on first
			// layout.
			listBox.ApplyTemplate();
			Loaded += ASNavCycleSelector_Loaded;
		}

		private void ASNavCycleSelector_Loaded(object sender, RoutedEventArgs e)
		{
			// Detaching first means a later Loaded, such as after the control is removed and
			// re-added to a visual tree, does not register the handlers a second time.
			Loaded -= ASNavCycleSelector_Loaded;
			registerEventHandlers();
		}

		private void InitializeListBoxScrollFunctionality()
		{
			// The template must exist before the visual-tree walk, because the walk begins at the
			// list box's first visual child.
			listBox.ApplyTemplate();
			RegisterToListBoxScrollViewer();
		}

		#region event handlers

		private void registerEventHandlers()
		{
			radButton.Click += delegate
			{
				OpenList();
			};
			PreviewKeyDown += HandleKeyboardEvents;
			listBox.MouseDoubleClick += HandleComboboxDoubleClickClick;
			listBox.MouseUp += listBox_MouseUp;
		}

		/// <summary>
		/// A single mouse-up commits the highlighted item. Double-click does the same, but
		/// assigning the already-selected item again does not re-raise the change callback.
		/// </summary>
		private void listBox_MouseUp(object sender, MouseButtonEventArgs e)
		{
			if (listBox.SelectedItem is NAVCycleViewItem item)
			{
				SelectNavCycle(item);
			}
		}

		private void HandleKeyboardEvents(object sender, KeyEventArgs e)
		{
			// F4 opens the list and marks the key handled. OpenList focuses the text box, and the
			// listBox.Focus call after it moves focus into the list.
			if (e.Key == Key.F4)
			{
				e.Handled = true;
				OpenList();
				listBox.Focus();
			}
			else if (e.Key == Key.Escape)
			{
				// Escape clears the text and the selection and closes the popup. Setting
				// SelectedNavCycle to null also runs SelectedNavCycleChanged, which empties the
				// text again unless the reset flag is set.
				txtInput.Text = "";
				SelectedNavCycle = null;
				popListView.IsOpen = false;
				txtInput.Focus();
			}
			else if (e.Key == Key.Tab && popListView.IsOpen)
			{
				// Tab commits only when the popup is open and a NAVCycleViewItem is highlighted.
				// Handled stays false, so focus still moves on to the next control.
				if (listBox.SelectedItem != null && listBox.SelectedItem is NAVCycleViewItem)
				{
					SelectNavCycle((NAVCycleViewItem)listBox.SelectedItem);
					popListView.IsOpen = false;
					e.Handled = false;
				}
			}
			else if (e.Key == Key.Return && popListView.IsOpen)
			{
				// Return closes the popup and consumes the key even when nothing is highlighted.
				if (listBox.SelectedItem != null)
				{
					SelectNavCycle((NAVCycleViewItem)listBox.SelectedItem);
				}
				popListView.IsOpen = false;
				e.Handled = true;
			}
		}

		private void HandleComboboxDoubleClickClick(object sender, MouseButtonEventArgs e)
		{
			if (listBox.SelectedItem is NAVCycleViewItem item)
			{
				SelectNavCycle(item);
			}
		}
		#endregion

		private void RegisterToListBoxScrollViewer()
		{
			// The walk starts at the list box's first visual child, cast to Decorator, and follows
			// Decorator.Child until it reaches a ScrollViewer. A null Child ends the loop and
			// leads to the exception below.
			UIElement frameworkElement = (Decorator)VisualTreeHelper.GetChild(listBox, 0);


			while (frameworkElement != null) //loop down the visual tree from border to scrollviewer
			{
				if (frameworkElement is ScrollViewer)
					break;

				if (frameworkElement is Decorator)
					frameworkElement = (frameworkElement as Decorator).Child;
			}

			if (!(frameworkElement is ScrollViewer))
			{
				throw new Exception("Could not locate scroll viewer of listbox control. If this happens, subclass the listbox and expose the scrollviewer!");
			}
		}

		private void SelectNavCycle(NAVCycleViewItem item)
		{
			// An item is rejected when it is null, has no dataset, or its dataset has connected
			// before (LastConnectTime later than MinValue) and now reports CanConnect false. A
			// dataset that has never connected is accepted whatever CanConnect says. Rejection
			// only closes the popup and keeps the previous selection.
			if (item == null || item.DataSet == null || (item.DataSet.LastConnectTime > DateTime.MinValue && !item.DataSet.CanConnect))
			{
				popListView.IsOpen = false;
			}
			else
			{
				SelectedNavCycle = item;
			}
		}

		private void OpenList()
		{
			// This is the only place a deferred rebuild happens, and the flag is cleared only once
			// a rebuild has run.
			if (m_shouldUpdateNavCyclesOnOpen && NavCycles != null)
			{
				SetListBoxItems();
				m_shouldUpdateNavCyclesOnOpen = false;
			}
			popListView.IsOpen = true;
			// Highlights the current selection in the list, but only when that item is among the
			// list's items.
			if (SelectedNavCycle != null && listBox.Items.Contains(SelectedNavCycle))
			{
				listBox.SelectedItem = SelectedNavCycle;
				listBox.Items.IndexOf(SelectedNavCycle);
			}
			txtInput.Focus();
		}

		private void SetListBoxItems()
		{
			if (NavCycles.Value != null && NavCycles.Value.Count > 0)
			{
				NoNavCyclesLabel.Visibility = Visibility.Collapsed;
				listBox.Visibility = Visibility.Visible;

				// The list is a copied snapshot, so items added later to the ObservableCollection
				// do not appear until the next rebuild.
				var sourceItems = new ListCollectionView(new System.Collections.Generic.List<NAVCycleViewItem>(NavCycles.Value));

				ListBoxSourceItems = sourceItems;
			}
			else
			{
				// A null or empty collection shows the label and clears the highlight;
				// ListBoxSourceItems keeps its previous view.
				NoNavCyclesLabel.Visibility = Visibility.Visible;
				listBox.SelectedItem = null;
				listBox.Visibility = Visibility.Collapsed;
			}
			// This only logs and keeps the selection. Contains uses NAVCycleViewItem.Equals, so a
			// new wrapper around the same dataset still counts as present.
			if (NavCycles.Value != null && !NavCycles.Value.Contains(SelectedNavCycle) && SelectedNavCycle != null)
			{
				m_Log.Warning("Collection does not contain currently selected Nav Cycle!");
			}
		}

		/// <summary>
		/// A null NavCycles is ignored: the list keeps its old items and no rebuild is flagged.
		/// </summary>
		private static void NavCyclesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			ASNavCycleSelector aSNavCycleSelector = (ASNavCycleSelector)d;
			if (aSNavCycleSelector.NavCycles != null)
			{
				if (aSNavCycleSelector.popListView.IsOpen)
				{
					aSNavCycleSelector.SetListBoxItems();
					return;
				}
				aSNavCycleSelector.m_shouldUpdateNavCyclesOnOpen = true;
			}
		}

		private static void SelectedNavCycleChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			ASNavCycleSelector aSNavCycleSelector = (ASNavCycleSelector)d;
			// Any selection change, including a change to null, closes the popup.
			aSNavCycleSelector.popListView.IsOpen = false;
			// For a new item the name is shown upper-cased and SearchText is cleared; for example,
			// the name "cycle a" is shown as "CYCLE A".
			if (e.NewValue is NAVCycleViewItem { Name: var name })
			{
				var upperCased = name.ToUpperInvariant();
				aSNavCycleSelector.txtInput.Text = upperCased;
				aSNavCycleSelector.SearchText = "";
			}
			else if (!aSNavCycleSelector.m_IsResettingNavCycleDueToTextChanged)
			{
				// A change to null empties the text unless the reset flag marks the clear as
				// coming from text editing.
				aSNavCycleSelector.txtInput.Text = "";
			}
		}
	}

	/// <summary>
	/// Wraps an INAVDataSet for display. Every text property falls back to a fixed message when the
	/// dataset is null, and equality and hashing follow the wrapped dataset rather than the wrapper
	/// instance.
	/// </summary>
	public class NAVCycleViewItem : IEquatable<NAVCycleViewItem>
	{
		private readonly INAVDataSet m_NavDataSet;

		public string Name
		{
			get
			{
				if (m_NavDataSet == null)
				{
					return "NAV dataset is missing";
				}
				return m_NavDataSet.Name;
			}
		}

		public string ValidFrom
		{
			get
			{
				if (m_NavDataSet == null)
				{
					return "NAV dataset is missing";
				}
				return m_NavDataSet.ValidFrom.ToShortDateString();
			}
		}

		public string ValidTo
		{
			get
			{
				if (m_NavDataSet == null)
				{
					return "NAV dataset is missing";
				}
				return m_NavDataSet.ValidTo.ToShortDateString();
			}
		}

		public string Created
		{
			get
			{
				if (m_NavDataSet == null)
				{
					return "NAV dataset is missing";
				}
				return m_NavDataSet.CreateDate.ToShortDateString();
			}
		}

		public string ToolTipText => DisplayText;

		public string DisplayText
		{
			get
			{
				if (m_NavDataSet == null)
				{
					return "NAV dataset is missing";
				}
				// For a dataset named "q1" this gives "Q1 valid from " followed by the two short
				// dates joined by " to ". The warning suffix is added under the same
				// previously-connected-but-now-unreachable test that SelectNavCycle uses.
				string result = m_NavDataSet.Name.ToUpperInvariant() + " valid from " + m_NavDataSet.ValidFrom.ToShortDateString() + " to " + m_NavDataSet.ValidTo.ToShortDateString();
				if (m_NavDataSet.LastConnectTime > DateTime.MinValue && !m_NavDataSet.CanConnect)
				{
					result += " - WARNING!! CANNOT CONNECT TO DATABASE";
				}
				return result;
			}
		}

		public System.Windows.Media.Brush ForeColor
		{
			get
			{
				// Red marks a missing dataset or one that is reachable no longer, and black marks
				// everything else; each read creates a new brush.
				if (m_NavDataSet == null || (m_NavDataSet.LastConnectTime > DateTime.MinValue && !m_NavDataSet.CanConnect))
				{
					return new System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Red);
				}
				return new System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black);
			}
		}

		public INAVDataSet DataSet => m_NavDataSet;

		public NAVCycleViewItem(INAVDataSet navDataSet)
		{
			m_NavDataSet = navDataSet;
		}

		public bool Equals(NAVCycleViewItem other)
		{
			if (other == null)
			{
				return false;
			}
			if (this == other)
			{
				return true;
			}
			// Two wrappers of null datasets compare equal here, which matches GetHashCode
			// returning 0 for both.
			return object.Equals(m_NavDataSet, other.m_NavDataSet);
		}

		public override bool Equals(object obj)
		{
			if (obj == null)
			{
				return false;
			}
			if (this == obj)
			{
				return true;
			}
			// An exact type match keeps a derived-type instance from comparing equal to a base
			// instance.
			if (obj.GetType() != GetType())
			{
				return false;
			}
			return Equals((NAVCycleViewItem)obj);
		}

		public override int GetHashCode()
		{
			if (m_NavDataSet == null)
			{
				return 0;
			}
			return m_NavDataSet.GetHashCode();
		}
	}
}
