/*
 * Shows one banner message whose data context is an ASErrorMessage, and gives it a close command.
 * When the command runs, the control collapses itself and tells the message it was handled.
 * BannerMessageVisibility is a separate dependency property that starts as Visible.
 */
using SelnoTix.Utility.ASErrorHandling;
using GalaSoft.MvvmLight.Command;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.UIUtilities.ASBanner
{
    public partial class ASBannerMessageItem : UserControl
    {
        public static readonly DependencyProperty CloseMessageCommandProperty =
           DependencyProperty.Register("CloseMessageCommand", typeof(RelayCommand), typeof(ASBannerMessageItem), new PropertyMetadata(null));

        public static readonly DependencyProperty BannerMessageVisibilityProperty =
            DependencyProperty.Register("BannerMessageVisibility", typeof(Visibility), typeof(ASBannerMessageItem), new PropertyMetadata(Visibility.Visible));


        public ASBannerMessageItem()
        {
            InitializeComponent();
            DataContextChanged += ASBannerMessageItem_DataContextChanged;
        }

        /// <summary>
        /// The command is only built when the new context is an ASErrorMessage. For any other
        /// context, CloseMessageCommand keeps its earlier value, which is null before the first
        /// message arrives.
        /// </summary>
        private void ASBannerMessageItem_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (!(DataContext is ASErrorMessage))
                return;

            CloseMessageCommand = new RelayCommand(CloseMessage,
                                CloseMessage_CanExecute);
        }

        public RelayCommand CloseMessageCommand
        {
            get { return (RelayCommand)GetValue(CloseMessageCommandProperty); }
            set { SetValue(CloseMessageCommandProperty, value); }
        }

        /// <summary>
        /// This hides the item itself and leaves the message in place. The owner learns about it
        /// through RaiseMessageHandledEvent. The null-conditional call skips raising it if the
        /// context has since stopped being an ASErrorMessage.
        /// </summary>
        private void CloseMessage()
        {
            Visibility = Visibility.Collapsed;

            var message = DataContext as ASErrorMessage;
            message?.RaiseMessageHandledEvent();
        }

        private bool CloseMessage_CanExecute()
        {
            return true;
        }

        public Visibility BannerMessageVisibility
        {
            get { return (Visibility)GetValue(BannerMessageVisibilityProperty); }
            set { SetValue(BannerMessageVisibilityProperty, value); }
        }
    }

}
