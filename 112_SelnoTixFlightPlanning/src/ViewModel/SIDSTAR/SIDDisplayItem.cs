/*
 * Row model for one departure procedure in a selection list. Identifier, runway, last fix and
 * rounded length each fall back to empty or zero when DepartureProcedure is null. The NO SID and
 * missed-approach rows derive from it.
 */
using System;
using System.ComponentModel;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.FlightPlanning.ViewModel.SIDSTAR
{
    public class SIDDisplayItem : INotifyPropertyChanged
    {
        public SIDDisplayItem()
        {
            // Each instance gets a fresh Guid at construction, so two rows for the same procedure
            // still have different identities.
            Guid = Guid.NewGuid();
        }

        public ISidStarWrapper DepartureProcedure { get; set; }
        public bool IsAvailable { get; set; }
        public string Remarks { get; set; }

        public virtual string ProcedureIdentifier
        {
            get
            {
                if (DepartureProcedure == null)
                {
                    return string.Empty;
                }
                return DepartureProcedure.Identifier;
            }
        }

        public string Runway
        {
            get
            {
                if (DepartureProcedure == null)
                {
                    return string.Empty;
                }
                return DepartureProcedure.RunwayIdentifier;
            }
        }

        /// <summary>
        /// Uses the last point of the path, and returns empty when there is no procedure or no last
        /// point.
        /// </summary>
        public string LastPoint
        {
            get
            {
                if (DepartureProcedure == null || DepartureProcedure.Path.LastPoint() == null)
                {
                    return string.Empty;
                }
                return DepartureProcedure.Path.LastPoint().Identifier;
            }
        }

        public double Distance
        {
            get
            {
                if (DepartureProcedure == null)
                {
                    return 0;
                }
                // Rounded to whole nautical miles with banker's rounding, so 7.5 becomes 8 and 6.5
                // becomes 6.
                return Math.Round(DepartureProcedure.Distance.In(new NauticalMile()), 0);
            }
        }

        public Guid Guid { get; private set; }

        public event PropertyChangedEventHandler PropertyChanged;
    }
}
