/*
 * Code-behind for the route editing control: it rewrites pasted route text into one line, moves
 * focus to the ATC route box when the view model asks for it, and limits a numeric box to 0–999.
 * The focus link depends on order: UserControl_Loaded subscribes to the view model's
 * FocusRequested event, and the Unloaded handler set in the constructor removes it, so the view
 * model keeps no handler once the control is gone.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using SelnoTix.FlightPlanning.ViewModel;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for EditRouteView.xaml
    /// </summary>
    public partial class EditRouteView : UserControl
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance of <see cref="EditRouteView"/> class.
        /// </summary>
        public EditRouteView()
        {
            InitializeComponent();

            // Hooks the route box so pasted text goes through OnAtcRoutePaste before it is
            // inserted.
            DataObject.AddPastingHandler(CustomAtcRouteStringBox, OnAtcRoutePaste);

            Unloaded += (s, args) =>
            {
                if (DataContext is IRequestFocus viewModel)
                {
                    viewModel.FocusRequested -= OnFocusRequested;
                }
            };
        }

        #endregion

        #region Callbacks
        private void OnAtcRoutePaste(object sender, DataObjectPastingEventArgs e)
        {
            if (!e.SourceDataObject.GetDataPresent(DataFormats.UnicodeText, true))
            {
                return;
            }

            var text = e.SourceDataObject.GetData(DataFormats.UnicodeText) as string;
            
            if (string.IsNullOrEmpty(text))
            {
                return;
            }

            var parent = sender as TextBox;
            if (parent == null)
            {
                return;
            }

            // The existing text is split into what stays before and after the pasted text; with
            // the caret at 0, all existing text ends up after it.
            var textFirstPart = "";
            var textSecondPart = parent.Text;

            if (parent.CaretIndex > 0)
            {
                textFirstPart = parent.Text.Substring(0, parent.CaretIndex);
                textSecondPart = parent.Text.Substring(parent.CaretIndex);
            }
            
            var selected = parent.SelectedText;
            if (!String.IsNullOrEmpty(selected))
            {
                // Removes only the selected span, wherever the caret sits in it.
                textFirstPart = parent.Text.Substring(0, parent.SelectionStart);
                textSecondPart = parent.Text.Substring(parent.SelectionStart + parent.SelectionLength);
            }

            // Line breaks become spaces, then one pass turns each pair of spaces into one, so a
            // run of four spaces ends as two. Example: pasting "X\r\nY " into "ABCDEF" with the
            // caret at 3 gives "X Y" after trimming, then the text "ABCX YDEF" with the caret at
            // 6.
            text = text.Replace(Environment.NewLine, " ").Replace('\n', ' ').Replace('\r', ' ');
            text = text.Replace("  ", " ");
            text = text.TrimEnd();
            var newCaretIndex = textFirstPart.Length + text.Length;
            
            // Cancels the built-in paste so the text is not inserted a second time after Text is
            // set.
            e.CancelCommand();
            parent.Text = textFirstPart + text + textSecondPart;
            parent.CaretIndex = newCaretIndex;
        }

        private void OnFocusRequested(object sender, FocusRequestedEventArgs e)
        {
            if (e.PropertyName == "UnconfirmedATCRouteString")
            {
                CustomAtcRouteStringBox.Focus();
                CustomAtcRouteStringBox.SelectAll();
            }
        }

        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            var viewModel = (IRequestFocus)DataContext;

            if (viewModel == null)
            {
                return;
            }

            // Removing the handler before adding it keeps a single subscription when Loaded fires
            // more than once.
            viewModel.FocusRequested -= OnFocusRequested;
            viewModel.FocusRequested += OnFocusRequested;
        }

        void NumberValidationTextBox(object sender, TextCompositionEventArgs e)
        {
            System.Text.RegularExpressions.Regex regex = new System.Text.RegularExpressions.Regex("[^0-9]+");

            // Blocks the input when it holds any non-digit or does not parse to a number from 0 to
            // 999; setting Handled stops the characters from reaching the box.
            e.Handled = regex.IsMatch(e.Text) || !(int.TryParse(e.Text, out _) && Convert.ToInt32(e.Text) <= 999 && Convert.ToInt32(e.Text) >= 0);
        }
        #endregion
    }
}
