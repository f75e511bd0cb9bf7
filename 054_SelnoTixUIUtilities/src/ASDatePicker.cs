/*
 * Extends the date picker so that typed eight-digit strings become dates, and adds keyboard
 * shortcuts that a caller forwards through SendKey. Pressing Return or losing keyboard focus runs
 * TryTransformDate before the base handler, so the base picker sees the rewritten text. SendKey
 * moves the selected date by one day with Down and Up, sets today on Ctrl+D and opens the
 * drop-down on F4.
 */
namespace SelnoTix.UIUtilities
{
    using System;
    using System.Globalization;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    public class ASDatePicker : DatePicker
    {
        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            if (e.Key == Key.Return)
            {
                this.TryTransformDate();
            }

            base.OnPreviewKeyDown(e);    
        }

        protected override void OnPreviewLostKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            this.TryTransformDate();
            base.OnPreviewLostKeyboardFocus(e);
        }

        /// <summary>
        /// Eight characters are split by culture. A short date pattern starting with "m" reads
        /// MMDDYYYY; any other pattern reads DDMMYYYY. For example, "24121990" becomes 24 Dec 1990
        /// in a day-first culture. Other lengths are left untouched.
        /// </summary>
        protected void TryTransformDate() 
        {
            string enteredText = this.Text;
            // Only input of exactly eight characters is rewritten, because the fixed substring
            // splits below depend on that length.
            if (this.Text.Length == 8)
            {

                string dayString, monthString, yearString;
                // Lower-casing lets patterns such as M/d/yyyy and MM/dd/yyyy both count as month
                // first.
                if (DateTimeFormatInfo.CurrentInfo.ShortDatePattern.ToLowerInvariant().StartsWith("m", StringComparison.Ordinal))
                {
                    monthString = enteredText.Substring(0, 2);
                    dayString = enteredText.Substring(2, 2);
                    yearString = enteredText.Substring(4, 4);

                }
                else 
                {
                    dayString = enteredText.Substring(0, 2);
                    monthString = enteredText.Substring(2, 2);
                    yearString = enteredText.Substring(4, 4);
                
                }
                int day, month, year;
                // All three parts must parse and form a real calendar date. For example, 31022020
                // fails because February 2020 has 29 days, and the text is then left as typed.
                if (int.TryParse(dayString, out day) && int.TryParse(monthString, out month) && int.TryParse(yearString, out year)
                    && year >= 1 && month >= 1 && month <= 12 && day >= 1 && day <= DateTime.DaysInMonth(year, month))
                {
                    

                    var newDate = new DateTime(year, month, day);
                    // Rewriting Text in the culture's short date format gives the picker text it
                    // can parse as a date.
                    this.Text = newDate.ToShortDateString();


                }
            }

        }

        public void SendKey(KeyEventArgs keyEventArgs)
        {
            if (keyEventArgs == null)
            {
                return;
            }

            if (keyEventArgs.Key == Key.Down)
            {
                if (this.SelectedDate.HasValue)
                {
                    // Rebuilding the date from year, month and day drops any time of day before
                    // stepping. Down moves one day later.
                    this.SelectedDate = new DateTime(this.SelectedDate.Value.Year, this.SelectedDate.Value.Month, this.SelectedDate.Value.Day).AddDays(1);
                }
            }
            else if (keyEventArgs.Key == Key.Up)
            {
                if (this.SelectedDate.HasValue)
                {
                    // Up moves one day earlier. Nothing happens while no date is selected.
                    this.SelectedDate = new DateTime(this.SelectedDate.Value.Year, this.SelectedDate.Value.Month, this.SelectedDate.Value.Day).AddDays(-1);
                }
            }
            else if (keyEventArgs.Key == Key.D && Keyboard.Modifiers==ModifierKeys.Control)
            {
                // Only Ctrl alone counts, because the modifiers must equal Control exactly, so
                // Ctrl+Shift+D is ignored. The key is marked handled, today is set and the
                // calendar closes.
                keyEventArgs.Handled = true;
                this.SetValue(DatePicker.SelectedDateProperty, DateTime.Today);
                this.IsDropDownOpen = false;
            }
            else if (keyEventArgs.Key == Key.F4)
            {
                // F4 only opens the drop-down and never closes it.
                keyEventArgs.Handled = true;
                this.IsDropDownOpen = true;

            }
        }

    }
}
