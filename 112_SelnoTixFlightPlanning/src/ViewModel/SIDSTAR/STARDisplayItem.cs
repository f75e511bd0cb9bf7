/*
 * Row model for one arrival procedure whose displayed distance depends on the approach chosen with
 * it. Setting Approach notifies bindings so Distance is recomputed. Each Distance read rewrites
 * DistanceCalculationRemarks to say whether the STAR-only, connected or non-connected method was
 * used, so the remark matches the last distance read.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.FlightPlanning.ViewModel.SIDSTAR
{
    public class STARDisplayItem : INotifyPropertyChanged
    {
        private ISidStarWrapper m_Approach;

        public STARDisplayItem()
        {
            Guid = Guid.NewGuid();
        }

        public ISidStarWrapper STAR { get; set; }
        public bool IsAvailable { get; set; }
        public string Remarks { get; set; }

        public virtual string ProcedureIdentifier
        {
            get
            {
                if (STAR == null)
                {
                    return string.Empty;
                }
                return STAR.Identifier;
            }
        }

        public string Runway
        {
            get
            {
                if (STAR == null)
                {
                    return string.Empty;
                }
                return STAR.RunwayIdentifier;
            }
        }

        public string FirstPoint
        {
            get
            {
                if (STAR == null || STAR.Path.FirstPoint() == null)
                {
                    return string.Empty;
                }
                return STAR.Path.FirstPoint().Identifier;
            }
        }

        /// <summary>
        /// Chooses the method in order. No STAR gives 0, and no approach gives the STAR length
        /// alone. A connected pair sums the STAR up to its last point and the full approach;
        /// otherwise the wrapper's non-connected calculation is used.
        /// </summary>
        public double Distance
        {
            get
            {
                if (STAR == null)
                {
                    DistanceCalculationRemarks = $"Distance is set to 0";
                    return 0;
                }

                if (Approach == null)
                {
                    DistanceCalculationRemarks = "Distance is calculated using only the STAR path and DCT to the airport";
                    return Math.Round(STAR.Distance.In(new NauticalMile()), 0);
                }
                if (STAR.IsStarConnectedToApproach(Approach))
                {
                    var connection = STAR.Path.LastPoint();
                    var starDistanceToConnection = STAR.DistanceToApproachFix(connection).In(new NauticalMile());
                    var approachDistance = Approach.Distance.In(new NauticalMile());
                    var totalDistance = starDistanceToConnection + approachDistance;

                    // The remark shows each part to one decimal, rounding halves away from zero,
                    // while the result is rounded once to whole miles. Example: 23.44 and 11.2
                    // appear as 23.4 and 11.2, and the return is 35 from 34.64.
                    DistanceCalculationRemarks = $"Approach and STAR are connected - distance is calculated using the STAR path to the approach fix ({connection.Identifier}) - {Math.Round(starDistanceToConnection, 1, MidpointRounding.AwayFromZero)} + the full distance of the approach ({Approach.Identifier}) - {Math.Round(approachDistance, 1, MidpointRounding.AwayFromZero)}";
                    return Math.Round(totalDistance, 0);
                }
                return CalculateNonConnectedStarApproachDistance(Approach);
            }
        }

        /// <summary>
        /// These null checks repeat those in Distance, so when called from there only the
        /// non-connected remark and result are reached.
        /// </summary>
        private double CalculateNonConnectedStarApproachDistance(ISidStarWrapper approach)
        {
            if (STAR == null)
            {
                DistanceCalculationRemarks = $"Distance is set to 0";
                return 0;
            }

            if (approach == null)
            {
                DistanceCalculationRemarks = "Distance is calculated using only the STAR path and DCT to the airport";
                return STAR.Distance.In(new NauticalMile());
            }

            DistanceCalculationRemarks = "Approach and STAR are NOT connected - distance is calculated using the STAR path to the last point + the distance from the last point to the start of the approach + the full distance of the approach (" + approach.Identifier + ")";

            return Math.Round(STAR.CalculateNonConnectedStarApproachDistance(approach).In(new NauticalMile()), 0);
        }

        /// <summary>
        /// Setting it raises a general change and then a Distance change, so bound views read
        /// Distance, and with it the remark, again.
        /// </summary>
        public ISidStarWrapper Approach
        {
            get
            {
                return m_Approach;
            }
            set
            {
                m_Approach = value;
                RaisePropertyChanged();
                RaisePropertyChanged(nameof(Distance));
            }
        }

        public Guid Guid { get; private set; }

        public string ApproachSelectionRemarks { get; set; }

        /// <summary>
        /// Written by the Distance getter and its helper; null until Distance is first read unless
        /// set from outside.
        /// </summary>
        public string DistanceCalculationRemarks { get; set; }

        /// <summary>
        /// The parameter has no caller-name attribute, so a call without an argument sends null,
        /// which WPF bindings take as every property having changed.
        /// </summary>
        private void RaisePropertyChanged( string propertyName = null )
        {
            var propertyChanged = PropertyChanged;
            if (propertyChanged != null)
            {
                var args = new PropertyChangedEventArgs(propertyName);
                propertyChanged(this, args);
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
    }
}
