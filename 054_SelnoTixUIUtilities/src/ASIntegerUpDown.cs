using System;
using Microsoft.Windows.Controls;

namespace SelnoTix.UIUtilities
{
    /// <summary>
    /// Raises the base text change as a public event carrying both the old and new text.
    /// </summary>
    public class ASIntegerUpDown : IntegerUpDown
    {
        /// <summary>
        /// Occurs when [text changed].
        /// </summary>
        public event IntegerUpDownTextChangedEventHandler TextChanged;

        /// <summary>
        /// Called when [text changed].
        /// </summary>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        protected override void OnTextChanged(string oldValue, string newValue)
        {
            // The base handler runs before subscribers, so they see the control after its own
            // update.
            base.OnTextChanged(oldValue, newValue);
            if (this.TextChanged != null)
            {
                // One args object is created per change, and only when a subscriber exists.
                IntegerUpDownTextChangedEventArgs args = new IntegerUpDownTextChangedEventArgs(oldValue, newValue);
                this.TextChanged(this, args);
            }
        }
    }

    /// <summary>
    /// A container for integer up down text changed events
    /// </summary>
    public class IntegerUpDownTextChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Constructor for the container
        /// </summary>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        public IntegerUpDownTextChangedEventArgs(string oldValue, string newValue)
        {
            this.OldValue = oldValue;
            this.NewValue = newValue;
        }

        /// <summary>
        /// The old text value of the integer up down
        /// </summary>
        public string OldValue { get; set; }

        /// <summary>
        /// The new text value of the integer up down
        /// </summary>
        public string NewValue { get; set; }
    }

    public delegate void IntegerUpDownTextChangedEventHandler(object sender, IntegerUpDownTextChangedEventArgs e);
}
