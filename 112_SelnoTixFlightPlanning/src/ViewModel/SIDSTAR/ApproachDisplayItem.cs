/*
 * Row model for one approach procedure in a selection list. It exposes the identifier, runway,
 * first fix and rounded length, with those four guarded against a null Approach.
 * NoApproachDisplayItem subclasses it for the empty choice.
 */
using System;
using System.ComponentModel;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.FlightPlanning.ViewModel.SIDSTAR
{
    public class ApproachDisplayItem : INotifyPropertyChanged
    {
        public ISidStarWrapper Approach { get; set; }
        public bool IsAvailable { get; set; }
        public string Remarks { get; set; }

        public virtual string ProcedureIdentifier
        {
            get
            {
                if (Approach == null)
                {
                    return string.Empty;
                }
                return Approach.Identifier;
            }
        }

        public string Runway
        {
            get
            {
                if (Approach == null)
                {
                    return string.Empty;
                }
                return Approach.RunwayIdentifier;
            }
        }

        public string FirstPoint
        {
            get
            {
                // Returns an empty string when there is no approach or its path has no first
                // point.
                if (Approach == null || Approach.Path.FirstPoint() == null)
                {
                    return string.Empty;
                }
                return Approach.Path.FirstPoint().Identifier;
            }
        }

        public double Distance
        {

            get
            {
                if (Approach == null)
                {
                    return 0;
                }
                // Rounded to whole nautical miles with the default banker's rounding, so 12.5
                // becomes 12 and 13.5 becomes 14.
                return Math.Round(Approach.Distance.In(new NauticalMile()), 0);
            }
        }

        /// <summary>
        /// Read straight from Approach. NoApproachDisplayItem overrides it to return category A
        /// without needing an approach.
        /// </summary>
        public virtual ApproachCategory ApproachCategory => Approach.ApproachCategory;

        public event PropertyChangedEventHandler PropertyChanged;
    }
}
