using System;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Event argument for requestion focus in a UI element within a ViewModel.
    /// </summary>
    public class FocusRequestedEventArgs : EventArgs
    {
        /// <summary>
        /// PropertName of the Property to get the element focus for.
        /// </summary>
        public string PropertyName { get; }
        /// <summary>
        /// PropertyName is stored as given, without validation; an empty or null name is passed on
        /// unchanged.
        /// </summary>
        public FocusRequestedEventArgs(string propertyName) : base()
        {
            PropertyName = propertyName;
        }

    }
}
