using SelnoTix.FlightPlanning.ViewModel;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for RouteValidationView.xaml
    /// </summary>
    public partial class RouteValidationView : UserControl
    {
        public RouteValidationView()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Called when a key is pressed when focus is in the textbox. 
        /// </summary>
        /// <param name="sender">textbox</param>
        /// <param name="e">event args</param>
        private void AtcRouteStringBox_OnKeyDown(object sender, KeyEventArgs e)
        {
            // Shift is tested first because plain Return would otherwise match as well and
            // validate instead of adding a line.
            if ((Keyboard.Modifiers & ModifierKeys.Shift) == ModifierKeys.Shift && e.Key == Key.Return)
            {
                // add a new line at the point of the cursor
                InsertNewLine(sender);
                // Marking the key handled keeps the text box from acting on Return itself.
                e.Handled = true;
            } 
            else if (e.Key == Key.Return)
            {
                // validate the route
                Validate();
                e.Handled = true;
            }
        }

        /// <summary>
        /// Validates the ATC Route String.
        /// </summary>
        private void Validate()
        {
            RouteValidationViewModel routeValidationViewModel = this.DataContext as RouteValidationViewModel;
            // With no RouteValidationViewModel as data context, Return does nothing.
            if (routeValidationViewModel == null) return;
            routeValidationViewModel.ValidateRouteCommand.Execute(null);
        }

        /// <summary>
        /// Does a housekeeping exercise, but basically inserts a <code>System.Enviroment.NewLine</code> at the
        /// carot position of the TextBox represented by <code>sender</code>.
        /// </summary>
        /// <param name="sender"></param>
        private static void InsertNewLine(object sender)
        {
            var textBox = (TextBox) sender;
            if (textBox == null) return;
            // At caret 0 there is no first half, so the new line is simply put in front of the
            // text.
            if (textBox.CaretIndex <= 0)
            {
                textBox.Text = Environment.NewLine + textBox.Text;
            }
            else
            {
                // Whitespace on both sides of the caret is trimmed, so "A  |  B" becomes "A", a
                // new line, then "B"; the caret is then placed at the start of the new line.
                string firstHalf = textBox.Text.Substring(0, textBox.CaretIndex).TrimEnd();
                string secondHalf = textBox.Text.Substring(textBox.CaretIndex).TrimStart();
                textBox.Text = firstHalf + Environment.NewLine + secondHalf;
                textBox.CaretIndex = firstHalf.Length + Environment.NewLine.Length;
            }
        }

        /// <summary>
        ///  when the route tab becomes visible put the focus on the AtcRouteStringBox
        /// </summary>
        /// <param name="sender">The route validation tab view</param>
        /// <param name="e">event args</param>
        private void RouteValidationView_OnIsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            object EventArgs = e.NewValue;
            // Only a change to visible moves focus to the route box; hiding leaves focus alone.
            if (!(EventArgs is bool)) return;
            bool visibility = (bool)EventArgs;
            if (!visibility) return;
            AtcRouteStringBox.Focus();
            // Keyboard.Focus is also called so the box gets keyboard focus and not just logical
            // focus.
            Keyboard.Focus(AtcRouteStringBox);
        }
    }
}
