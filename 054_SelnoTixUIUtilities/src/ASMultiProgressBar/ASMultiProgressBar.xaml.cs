/*
 * Cycles through the progress items of a bound collection, showing one item's text and progress at
 * a time. Changes to ItemsSource and its collection events rebuild a queue in UpdateItems on the
 * UI thread. A System.Timers.Timer ticks on a pool thread and hands RunTimerElapsed to the
 * dispatcher, which rotates the queue by one. Assigning CurrentProgressItem fades the display in
 * and rebinds text and percentage to that item. The control hides itself when there is nothing to
 * show. It detaches from the collection and stops the timer when unloaded.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Timers;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media.Animation;

namespace SelnoTix.UIUtilities.ASMultiProgressBar {
    public partial class ASMultiProgressBar : INotifyPropertyChanged {
        protected static readonly DependencyProperty PercentageCompleteProperty = DependencyProperty.Register("PercentageComplete", typeof(int), typeof(ASMultiProgressBar), new UIPropertyMetadata(0));
        protected static readonly DependencyProperty LoadingTextProperty = DependencyProperty.Register("LoadingText", typeof(string), typeof(ASMultiProgressBar), new UIPropertyMetadata(""));
        protected static readonly DependencyProperty IsIndeterminateProperty = DependencyProperty.Register("IsIndeterminate", typeof(bool), typeof(ASMultiProgressBar), new UIPropertyMetadata(false));

        /// <summary>
        /// Only a change of this value reaches the timer, as value times 1000 ms; setting 5, for
        /// example, gives 5000 ms. The default never passes through the callback, so the timer
        /// keeps its own 4000 ms until the property is set. Timer rejects an interval of zero or
        /// less, and an int product above roughly 2.1 million seconds overflows.
        /// </summary>
        public static readonly DependencyProperty ChangeIntervalInSecondsProperty =
            DependencyProperty.Register("ChangeIntervalInSeconds", typeof(int), typeof(ASMultiProgressBar), new FrameworkPropertyMetadata(4000, ChangeIntervalInSecondsChanged));

        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(System.Collections.Generic.IEnumerable<ASProgressItem>), typeof(ASMultiProgressBar), new FrameworkPropertyMetadata(null, ItemsSourceChanged));

        public static readonly DependencyProperty CurrentProgressItemProperty =
            DependencyProperty.Register("CurrentProgressItem", typeof(ASProgressItem), typeof(ASMultiProgressBar), new FrameworkPropertyMetadata(null, CurrentProgressItemChanged));

        /// <summary>
        /// Where both locks are held, the queue lock is taken before the timer lock. UpdateItems
        /// also takes ASLoadHelper's lock inside the queue lock, so nested locking should keep that
        /// order.
        /// </summary>
        private readonly object m_queueLock = new object();
        private readonly object m_timerLock = new object();

        private readonly System.Collections.Generic.Queue<ASProgressItem> m_progressItemsQueue;
        private Timer m_changeTimer;
        private DoubleAnimation m_fadeInAnimation;

        public ASMultiProgressBar() {
            InitializeComponent();
            // At run time the control starts hidden until items arrive; in the designer it stays
            // visible.
            if (DesignerProperties.GetIsInDesignMode(this) == false) {
                Visibility = Visibility.Collapsed;
            }
            m_progressItemsQueue = new System.Collections.Generic.Queue<ASProgressItem>();
            initTimer();
            // Loaded runs UpdateItems again, which subscribes once more and restarts the timer.
            // This is how a control that was unloaded and reloaded resumes cycling.
            Unloaded += (s, e) => {
                if (ItemsSource is INotifyCollectionChanged observableItemsSource) {
                    observableItemsSource.CollectionChanged -= handleCollectionChanged;
                }
                lock (m_timerLock) {
                    m_changeTimer.Stop();
                }
            };
            Loaded += (s, e) => UpdateItems();
        }

        private void initTimer() {
            lock (m_timerLock) {
                m_changeTimer = new Timer { AutoReset = true, Interval = 4000 };
                m_changeTimer.Elapsed += m_changeTimer_Elapsed;
            }
        }

        /// <summary>
        /// Elapsed is raised on a pool thread, while dependency properties may only be touched on
        /// the dispatcher's thread.
        /// </summary>
        private void m_changeTimer_Elapsed(object sender, ElapsedEventArgs e) {
            Dispatcher.BeginInvoke(new Action(RunTimerElapsed));
        }

        public string LoadingText {
            get { return (string)GetValue(LoadingTextProperty); }
            set { SetValue(LoadingTextProperty, value); }
        }

        public int ChangeIntervalInSeconds {
            get { return (int)GetValue(ChangeIntervalInSecondsProperty); }
            set { SetValue(ChangeIntervalInSecondsProperty, value); }
        }

        public ASProgressItem CurrentProgressItem {
            get { return (ASProgressItem)GetValue(CurrentProgressItemProperty); }
            set { SetValue(CurrentProgressItemProperty, value); }
        }

        public System.Collections.Generic.IEnumerable<ASProgressItem> ItemsSource {
            get { return (System.Collections.Generic.IEnumerable<ASProgressItem>)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        protected int PercentageComplete {
            get { return (int)GetValue(PercentageCompleteProperty); }
            set { SetValue(PercentageCompleteProperty, value); }
        }

        protected bool IsIndeterminate {
            get { return (bool)GetValue(IsIndeterminateProperty); }
            set { SetValue(IsIndeterminateProperty, value); }
        }

        /// <summary>
        /// Loads can be added from any thread through ASLoadHelper, so the collection event may
        /// arrive off the UI thread and is forwarded to the dispatcher.
        /// </summary>
        private void handleCollectionChanged(object sender, EventArgs e) {
            Dispatcher.BeginInvoke(new Action(() => UpdateItems()));
        }

        private void UpdateItems() {
            lock (m_queueLock) {
                if (ItemsSource is INotifyCollectionChanged observableItemsSource) {
                    // Removing the handler before adding it leaves exactly one subscription
                    // however often UpdateItems runs.
                    observableItemsSource.CollectionChanged -= handleCollectionChanged;
                    observableItemsSource.CollectionChanged += handleCollectionChanged;
                }
                m_progressItemsQueue.Clear();
                if (ItemsSource == null) {
                    CurrentProgressItem = null;
                    Visibility = Visibility.Collapsed;
                    return;
                }
                // A snapshot, so the source can change while the queue is filled. Loads are added and
                // removed from other threads under the load helper's lock, so it is taken under it too.
                System.Collections.Generic.List<ASProgressItem> itemsSource;
                lock (ASLoadHelper.Instance.m_itemsLock) {
                    itemsSource = ItemsSource.ToList();
                }
                if (itemsSource.Any() == false) {
                    CurrentProgressItem = null;
                    Visibility = Visibility.Collapsed;
                    return;
                }

                Visibility = Visibility.Visible;
                foreach (var item in itemsSource) {
                    m_progressItemsQueue.Enqueue(item);
                }
                // If the current item is still present, it stays on screen and the timer is not
                // reset. Example: with queue [A,B] and current A, the next tick dequeues A, shows
                // A again and leaves [B,A], so A shows for one more interval before B. Otherwise
                // the timer restarts so the newly shown first item gets a full interval.
                if (m_progressItemsQueue.Contains(CurrentProgressItem) == false) {
                    lock (m_timerLock) {
                        m_changeTimer.Stop();
                        m_changeTimer.Start();
                    }
                    SetNextProgressItem();
                }
                // Resumes ticking after RunTimerElapsed or Unloaded stopped the timer.
                lock (m_timerLock) {
                    if (m_changeTimer.Enabled == false) {
                        m_changeTimer.Enabled = true;
                    }
                }
            }
        }

        /// <summary>
        /// Takes the head of the queue, shows it and puts it back at the tail. With [A,B,C] it
        /// shows A and leaves [B,C,A]. Assigning the same item again does not raise
        /// CurrentProgressItemChanged, so a single item does not fade on every tick.
        /// </summary>
        private void SetNextProgressItem() {
            lock (m_queueLock) {
                if (m_progressItemsQueue.Any()) {
                    CurrentProgressItem = m_progressItemsQueue.Dequeue();
                }
                m_progressItemsQueue.Enqueue(CurrentProgressItem);
            }
        }

        /// <summary>
        /// The text is bound through CurrentProgressItem, so later LoadingText changes on the item
        /// show up. Setting PercentageComplete locally for an indeterminate item replaces any
        /// percentage binding left by a determinate item. For a null item neither branch runs.
        /// </summary>
        private void UpdateCurrentProgressItem() {
            FadeProgressBar();
            BindingOperations.SetBinding(this, LoadingTextProperty, new Binding("CurrentProgressItem.LoadingText") { Source = this });
            if (CurrentProgressItem is ASIndeterminateProgressItem) {
                PercentageComplete = 0;
                IsIndeterminate = true;
            } else if (CurrentProgressItem is ASDeterminateProgressItem) {
                IsIndeterminate = false;
                BindingOperations.SetBinding(this, PercentageCompleteProperty, new Binding("CurrentProgressItem.ProgressInPercent") { Source = this });
            }
        }

        private void RunTimerElapsed() {
            lock (m_queueLock) {
                // An empty queue stops the timer; the next UpdateItems with items turns it back
                // on.
                if (m_progressItemsQueue != null && m_progressItemsQueue.Count > 0) {
                    SetNextProgressItem();
                } else {
                    lock (m_timerLock) {
                        m_changeTimer.Stop();
                        m_changeTimer.Enabled = false;
                    }
                }
            }
        }

        private void FadeProgressBar() {
            if (m_fadeInAnimation == null) {
                // One 0-to-1 opacity animation of 250 ms is created once and reused for both the
                // text and the bar.
                m_fadeInAnimation = new DoubleAnimation(0, 1, new Duration(TimeSpan.FromMilliseconds(250)));
            }
            loadingText.BeginAnimation(OpacityProperty, m_fadeInAnimation);
            ProgressBar.BeginAnimation(OpacityProperty, m_fadeInAnimation);
        }

        private void UpdateTimerInterval() {
            m_changeTimer.Interval = ChangeIntervalInSeconds * 1000;
        }

        private static void CurrentProgressItemChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
            var control = d as ASMultiProgressBar;
            if (control != null) {
                control.UpdateCurrentProgressItem();
            }
        }

        /// <summary>
        /// The old collection is detached here. The new one is subscribed inside UpdateItems.
        /// </summary>
        private static void ItemsSourceChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
            var control = d as ASMultiProgressBar;
            if (control != null) {
                if (e.OldValue is INotifyCollectionChanged oldItemsSource) {
                    oldItemsSource.CollectionChanged -= control.handleCollectionChanged;
                }
                control.UpdateItems();
            }
        }

        private static void ChangeIntervalInSecondsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
            var control = d as ASMultiProgressBar;
            if (control != null) {
                control.UpdateTimerInterval();
            }
        }

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        protected void NotifyPropertyChanged(string info) {
                var handler = PropertyChanged;
                if (handler != null) {
                    handler(this, new PropertyChangedEventArgs(info));
                }
            }

        #endregion
    }
}
