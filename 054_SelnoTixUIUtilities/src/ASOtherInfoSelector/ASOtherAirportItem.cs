/*
 * Models an "other airport" info item whose value is an airport code plus an optional position,
 * edited in a popup whose visibility is bound to OtherAirportWindowVisibility. Latitude, Longitude
 * and Elevation are exposed as strings for text binding but stored as nullable numbers. Opening
 * the popup copies ItemValue into the working OtherAirportCode. Set writes the parsed position
 * into OtherAirport and commits the code to ItemValue, while Cancel restores the code and
 * coordinates from ItemValue and the stored position. OtherAirport has to be assigned before Set
 * or ClearSelection run, since both call SetPosition on it.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASGeometry.Coordinates;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Input;

namespace SelnoTix.UIUtilities.ASOtherInfoSelector
{
    public class ASOtherAirportItem : ASOtherInfoItem
    {
        /// <summary>
        /// Null means the field is blank or held unparsable text; the string getters turn null into
        /// "".
        /// </summary>
        private double? latitude;
        private double? longitude;
        private int? elevation;
        private string otherAirportCode;
        private EAirport otherAirport;

        public String Latitude
        {
            get
            {
                if (!latitude.HasValue)
                    return "";

                return latitude.ToString();
            }
            // Parsing uses the current culture; "" or "abc" leaves latitude null. The setter
            // raises no PropertyChanged, so callers that change it in code raise it themselves.
            set
            {
                double num;
                if (double.TryParse(value, out num))
                    latitude = num;
                else
                {
                    latitude = null;

                }
            }
        }

        public String Longitude
        {
            get
            {
                if (!longitude.HasValue)
                    return "";

                return longitude.ToString();
            }
            set
            {
                double num;
                if (double.TryParse(value, out num))
                    longitude = num;
                else
                {
                    longitude = null;

                }
            }
        }

        public String Elevation
        {
            get
            {
                if (!elevation.HasValue)
                    return "";

                return elevation.ToString();
            }
            // int.TryParse rejects decimals, so "12.5" stores null, not 12.
            set
            {
                int num;
                if (int.TryParse(value, out num))
                    elevation = num;
                else
                {
                    elevation = null;
                }
            }
        }



        public EAirport OtherAirport
        {
            get
            {
                return otherAirport;
            }

            set
            {
                otherAirport = value;
                RaisePropertyChanged(() => OtherAirport);
            }
        }

        public String OtherAirportCode
        {
            get
            {
                return otherAirportCode;
            }

            set
            {
                otherAirportCode = value;
                RaisePropertyChanged(() => OtherAirportCode);
            }
        }

        private Visibility otherAirportWindowVisibility = Visibility.Hidden;

        public Visibility OtherAirportWindowVisibility
        {
            get { return otherAirportWindowVisibility; }
            // Every set, including hiding, overwrites OtherAirportCode with ItemValue, so the
            // popup always starts from, or falls back to, the committed code.
            set
            {
                otherAirportWindowVisibility = value;
                OtherAirportCode = ItemValue;
                RaisePropertyChanged(() => OtherAirportWindowVisibility);
            }
        }


        public string OtherAirportWindowTitle
        {
            get
            {
                return "Specify " + ItemIndicator + "/ Airport";
            }
        }

        /// <summary>
        /// Each read builds a new RelayCommand.
        /// </summary>
        public ICommand OpenOtherAirportWindowCommand
        {
            get
            {
                return new RelayCommand(() =>
                {
                    OtherAirportWindowVisibility = Visibility.Visible;
                });
            }
        }

        public ICommand CancelOtherAirportWindowCommand
        {
            get
            {
                return new RelayCommand(() =>
                {
                    CancelOtherAirport();
                });
            }
        }

        public ICommand SetOtherAirportCommand
        {
            get
            {
                return new RelayCommand(() =>
                {
                    // Blank or unparsable fields become 0 through GetValueOrDefault, so an empty
                    // latitude stores 0 rather than no position.
                    OtherAirport.SetPosition(new ASSphereCoord3D(latitude.GetValueOrDefault(),
                                                                longitude.GetValueOrDefault(),
                                                                elevation.GetValueOrDefault()));
                    // ItemValue is committed before the popup is hidden, so the hide step copies
                    // the new code back into OtherAirportCode.
                    ItemValue = OtherAirportCode;
                    RaisePropertyChanged(() => OtherAirport);
                    RaisePropertyChanged(() => ItemValue);
                    OtherAirportWindowVisibility = Visibility.Hidden;
                });
            }
        }

        /// <summary>
        /// Coordinates are copied through their string properties, so they round-trip via ToString
        /// and TryParse. The clone shares the same OtherAirport instance.
        /// </summary>
        public override ASOtherInfoItem Clone()
        {
            return new ASOtherAirportItem
            {
                ItemOrder = ItemOrder,
                Length = Length,
                Tooltip = Tooltip,
                ItemIndicator = ItemIndicator,
                IsSelected = IsSelected,
                ItemValue = ItemValue,
                Latitude = Latitude,
                Longitude = Longitude,
                Elevation = Elevation,
                OtherAirportCode = OtherAirportCode,
                OtherAirport = OtherAirport
            };
        }

        public override void ClearSelection()
        {
            IsSelected = false;
            ItemValue = "";
            OtherAirportCode = "";
            Longitude = "";
            Latitude = "";
            Elevation = "";
            // Clears the stored position so a later Cancel blanks the fields instead of restoring
            // old coordinates.
            OtherAirport.SetPosition(null);

            // Notifications are raised here because the coordinate setters raise none.
            RaisePropertyChanged(() => Latitude);
            RaisePropertyChanged(() => Longitude);
            RaisePropertyChanged(() => Elevation);
        }

        private void CancelOtherAirport()
        {
            OtherAirportWindowVisibility = Visibility.Hidden;
            OtherAirportCode = ItemValue;

            // With a stored position, the fields are refilled from it, discarding unsaved edits.
            // With no airport or no position, they are blanked.
            if (otherAirport != null &&
                otherAirport.Position != null)
            {
                Latitude = otherAirport.Position.Latitude.ToString() ?? "";
                Longitude = otherAirport.Position.Longitude.ToString() ?? "";
                Elevation = otherAirport.Position.Elevation.ToString() ?? "";

            }
            else
            {
                Latitude = "";
                Longitude = "";
                Elevation = "";
            }

            RaisePropertyChanged(() => Latitude);
            RaisePropertyChanged(() => Longitude);
            RaisePropertyChanged(() => Elevation);
        }
    }
}
