/*
 * Code-behind for a WPF user control with two input handlers. One rewrites pasted text into a
 * single line and splices it in at the caret. The other blocks typed text that is not a number
 * from 0 to 999.
 */
using System;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using TextBox = System.Windows.Controls.TextBox;

namespace SelnoTix.FlightPlanning.View
{
    public partial class SelectedRouteView : UserControl
    {
        public SelectedRouteView()
        {
            InitializeComponent();
        }


        /// <summary>
        /// Handles the paste itself by building the new text and setting it directly, instead of
        /// letting the default paste run.
        /// </summary>
        private void OnAtcRoutePaste(object sender, DataObjectPastingEventArgs e)
        {
            if (!e.SourceDataObject.GetDataPresent(DataFormats.UnicodeText, true))
            {
                return;
            }

            var pastedContent = e.SourceDataObject.GetData(DataFormats.UnicodeText) as string;

            if (string.IsNullOrEmpty(pastedContent))
            {
                return;
            }

            var textBox = sender as TextBox;

            if (textBox is null)
            {
                return;
            }

            var beforeCaret = "";
            var afterCaret = textBox.Text;

            // At caret 0 the whole text stays in afterCaret. Otherwise the text is split at the
            // caret.
            if (textBox.CaretIndex > 0)
            {
                beforeCaret = textBox.Text.Substring(0, textBox.CaretIndex);
                afterCaret = textBox.Text.Substring(textBox.CaretIndex);
            }

            var selected = textBox.SelectedText;

            if (!string.IsNullOrEmpty(selected))
            {
                // Removes the first match of the selected text found after the caret, so the
                // selection is replaced rather than kept.
                var selectedIndex = afterCaret.IndexOf(selected, StringComparison.Ordinal);
                if (selectedIndex >= 0)
                {
                    afterCaret = afterCaret.Remove(selectedIndex, selected.Length);
                }
            }

            // Line breaks become spaces, so "A\r\nB" becomes "A B". One pass of the double-space
            // replace turns three spaces into two.
            pastedContent = pastedContent.Replace(Environment.NewLine, " ").Replace('\n', ' ').Replace('\r', ' ');
            pastedContent = pastedContent.Replace("  ", " ");
            pastedContent = pastedContent.TrimEnd();

            int newCaretPosition = beforeCaret.Length + pastedContent.Length;

            // Cancelling stops WPF from pasting the raw text on top of this edit.
            e.CancelCommand();
            textBox.Text = beforeCaret + pastedContent + afterCaret;
            textBox.CaretIndex = newCaretPosition;
        }
        private void NumberValidationTextBox(object sender, TextCompositionEventArgs e)
        {
            var regex = new Regex("[^0-9]+"); //regex that matches disallowed text
            // Rejects the fragment if it has any non-digit, doesn't parse as an int, or is above
            // 999. Setting Handled keeps it out of the box.
            bool handled = regex.IsMatch(e.Text) || !int.TryParse(e.Text, out _) || Convert.ToInt32(e.Text) > 999 || Convert.ToInt32(e.Text) < 0;
            e.Handled = handled;
        }
    }
}
