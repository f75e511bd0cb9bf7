/*
 * A DevExpress tabbed group that shows one LayoutPanel tab for each IPreviewItem in PreviewItems.
 * Assigning PreviewItems unhooks the old items' events, hooks the new ones and rebuilds the tabs,
 * replacing any existing tab with the same caption. Each tab's visibility follows the item's
 * IsDataAvailable, its content follows the item's UIElement, and the content's IsVisible is
 * push-bound to IsPreviewVisible. The item event handlers then create the UI element lazily on the
 * UI dispatcher and call RefreshContent while the preview is visible.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using SelnoTix.Utility.ASErrorHandling;
using DevExpress.Xpf.Docking;
using GalaSoft.MvvmLight.Threading;

namespace SelnoTix.UIUtilities.Preview_Control
{
	public class ASPreviewControl : TabbedGroup, IDisposable
	{
		public static readonly DependencyProperty PreviewItemsProperty = DependencyProperty.Register("PreviewItems", typeof(IEnumerable<IPreviewItem>), typeof(ASPreviewControl), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(PreviewItemsChanged)));

		private ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(ASPreviewControl));

		public IEnumerable<IPreviewItem> PreviewItems
		{
			get
			{
				return (IEnumerable<IPreviewItem>)GetValue(PreviewItemsProperty);
			}
			set
			{
				SetValue(PreviewItemsProperty, value);
			}
		}

		public void ReloadItems()
		{
			if (PreviewItems == null)
			{
				return;
			}
			// Only tabs whose caption matches an item's Header are rebuilt; items without a tab
			// are not added. SingleOrDefault throws if two items share a Header.
			List<IPreviewItem> list = new List<IPreviewItem>();
			foreach (BaseLayoutItem item in base.Items)
			{
				IPreviewItem page;
				if ((page = PreviewItems.SingleOrDefault((IPreviewItem p) => p.Header.Equals(item.Caption))) != null)
				{
					list.Add(page);
				}
			}
			ReloadItems(this, list);
		}

		public static void PreviewItemsChanged(DependencyObject sender, DependencyPropertyChangedEventArgs args)
		{
			ASPreviewControl aSPreviewControl = sender as ASPreviewControl;
			if (args.OldValue is IEnumerable<IPreviewItem> oldItems)
			{
				foreach (IPreviewItem oldItem in oldItems)
				{
					// The handlers are static methods, so these removals match the delegates that
					// were added for any control.
					oldItem.PropertyChanged -= item_PropertyChanged;
					oldItem.NewDataAvailable -= item_NewDataAvailable;
				}
			}
			if (sender != null && aSPreviewControl.PreviewItems != null)
			{
				foreach (IPreviewItem previewItem2 in aSPreviewControl.PreviewItems)
				{
					previewItem2.PropertyChanged += item_PropertyChanged;
					previewItem2.NewDataAvailable += item_NewDataAvailable;
					// A null GenerateUIElement throws here, after this item's handlers are
					// attached and before any tab is built.
					if (previewItem2.GenerateUIElement == null)
					{
						throw new ArgumentNullException("Generate UI element delegate cannot be null");
					}
				}
				ReloadItems(aSPreviewControl, aSPreviewControl.PreviewItems);
			}
		}

		private static void ReloadItems(ASPreviewControl previewControl, IEnumerable<IPreviewItem> items)
		{
			foreach (IPreviewItem previewItem in items)
			{
				LayoutPanel item = new LayoutPanel();
				ContentControl element = (ContentControl)(item.Content = new ContentControl());
				Binding binding = new Binding("IsDataAvailable");
				binding.Converter = new BooleanToVisibilityConverter();
				binding.Mode = BindingMode.OneWay;
				BindingOperations.SetBinding(item, UIElement.VisibilityProperty, binding);
				item.AllowDrag = false;
				// A Header of "Sales Report" gives the panel name "SalesReport_previewPanel" and
				// the control name "SalesReport_previewControl".
				item.Name = previewItem.Header.Replace(" ", string.Empty) + "_previewPanel";
				element.Name = previewItem.Header.Replace(" ", string.Empty) + "_previewControl";
				item.Caption = previewItem.Header;
				item.DataContext = previewItem;
				element.DataContext = previewItem;
				Binding binding2 = new Binding("UIElement");
				BindingOperations.SetBinding(element, ContentControl.ContentProperty, binding2);
				PushBindingCollection pushBindingCollection = new PushBindingCollection(element);
				pushBindingCollection.Add(new PushBinding
				{
					TargetProperty = "IsVisible",
					Path = new PropertyPath("IsPreviewVisible")
				});
				PushBindingManager.SetPushBindings(element, pushBindingCollection);
				BaseLayoutItem baseLayoutItem;
				// An existing tab with the same caption is removed just before the new one is
				// added, so reloading does not duplicate tabs.
				if ((baseLayoutItem = previewControl.Items.SingleOrDefault((BaseLayoutItem i) => i.Caption.Equals(item.Caption))) != null)
				{
					previewControl.Items.Remove(baseLayoutItem);
				}
				previewControl.Items.Add(item);
			}
		}

		public void Dispose()
		{
			s_Log.Info("Starting preview dispose");
		}

		private static void item_NewDataAvailable(object sender, EventArgs e)
		{
			// New data refreshes only visible previews; hidden ones wait for a later property
			// change.
			if (sender is IPreviewItem previewItem && previewItem.IsPreviewVisible && previewItem.RefreshContent != null)
			{
				previewItem.RefreshContent();
			}
		}

		private static void item_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			IPreviewItem preview = sender as IPreviewItem;
			if (preview == null)
			{
				return;
			}
			if (preview.UIElement == null && preview.IsDataAvailable && preview.IsPreviewVisible)
			{
				// The element is generated only once data exists and the preview is visible. The
				// recheck inside the queued call stops a second generation when several property
				// changes queue work before the first one runs.
				DispatcherHelper.UIDispatcher.BeginInvoke((Action)delegate
				{
					if (preview.UIElement == null)
					{
						preview.UIElement = preview.GenerateUIElement();
					}
				});
			}
			// RefreshContent runs on every property change of a visible item that has a refresh
			// delegate.
			if (preview.RefreshContent != null && preview.IsPreviewVisible)
			{
				preview.RefreshContent();
			}
		}
	}
}
