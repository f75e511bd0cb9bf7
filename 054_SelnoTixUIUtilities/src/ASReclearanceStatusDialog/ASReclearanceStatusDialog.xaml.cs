/*
 * Code-behind for the reclearance dialog that limits ASTextBox input to digits, both for typed
 * text and for pasted text, and focuses the RemainingFuel field on load.
 */
using SelnoTix.UIUtilities.ASReclearanceStatusDialog;
using System;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace SelnoTix.UIUtilities.ASReclearanceStatusDialog
{
    /// <summary>
    /// Interaction logic for ASReclearanceStatusDialog.xaml
    /// </summary>
    public partial class ASReclearanceStatusDialog : UserControl
    {
        public ASReclearanceStatusDialog()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Setting Handled to true drops the typed text, so "7" passes and "a" never reaches the
        /// box. Non-ASTextBox senders are left alone.
        /// </summary>
        private void PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            if (!(sender is ASTextBox))
            {
                return;
            }
            e.Handled = !IsTextAllowed(e.Text);
        }

        /// <summary>
        /// The pattern matches any run of non-digits, so "123" is allowed, "12a" is not, and an
        /// empty string passes.
        /// </summary>
        private static bool IsTextAllowed(string text)
        {
            var regex = new Regex("[^0-9]+"); //regex that matches disallowed text
            return !regex.IsMatch(text);
        }

        /// <summary>
        /// A paste is cancelled when its text holds any non-digit or when it carries no string data
        /// at all.
        /// </summary>
        private void TextBoxPasting(object sender, DataObjectPastingEventArgs e)
        {
            if (e.DataObject.GetDataPresent(typeof(String)))
            {
                String text = (String)e.DataObject.GetData(typeof(String));
                if (!IsTextAllowed(text))
                {
                    e.CancelCommand();
                }
            }
            else
            {
                e.CancelCommand();
            }
        }

        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            //Set initial Focus
            Keyboard.Focus(RemainingFuel);
        }
    }
}
