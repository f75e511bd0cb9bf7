using System;
using System.Windows;

namespace SelnoTix.Controller.FlightDataController.EventArgClasses
{
    /// <summary>
    /// EventArgs for airport information to start in a child window
    /// </summary>
    public class LaunchAirportInformationAsChildWindowEventArgs : EventArgs
    {
        /// <summary>
        /// ICAO of airport
        /// </summary>
        public String ICAO { get; internal set; }
        /// <summary>
        /// Time of airport snapshot
        /// </summary>
        public DateTime Time { get; internal set; }
        /// <summary>
        /// The user that requested the snapshot
        /// </summary>
        public ASInterfaces.UserInterfaces.IUser User { get; internal set; }
    }
}
