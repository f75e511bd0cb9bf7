/*
 * Gives derived view models the parent NavDatabasesViewModel and its associated user, and computes
 * a map rectangle that frames a set of elements placed on a map layer. GetBestView reads each
 * element's MapLayer location and grows a north-west and a south-east corner from them. It falls
 * back to a box of a given size when those corners enclose no area.
 */
using SelnoTix.UIInfrastructure.ViewModels;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using Telerik.Windows.Controls.Map;

namespace NavDatabaseViewer
{
    public class NavDataViewModelBase : ASViewModelBase
    {
        #region Public Properties
        /// <summary>
        /// Set only by the constructor; User reads through it, so User throws when no parent was
        /// given.
        /// </summary>
        protected NavDatabasesViewModel Parent { get; set; }
        #endregion

        #region Constructors
        public NavDataViewModelBase(NavDatabasesViewModel parent)
        {
            Parent = parent;
        }
        #endregion

        #region User
        public IUser User
        {
            get { return Parent.AssociatedUser; }
        }
        #endregion

        protected LocationRect GetBestView(Size defaultSize, IEnumerable<FrameworkElement> itemCollection)
        {
            LocationRect boundingRect = new LocationRect();
            Location nwCorner = Location.Empty;
            Location seCorner = Location.Empty;

            foreach (var itemElements in itemCollection)
            {
                // An element with no location yields an empty Location, which the else-if branches
                // below skip.
                var currentLocation = MapLayer.GetLocation(itemElements);
                if (nwCorner.IsEmpty)
                {
                    // While a corner is still empty it takes the current location as is, so the
                    // first element that has a location seeds both corners.
                    nwCorner = currentLocation;
                }
                else if (!currentLocation.IsEmpty)
                {
                    // Keeps the largest latitude and smallest longitude seen. seCorner keeps the opposite.
                    nwCorner.Latitude = Math.Max(nwCorner.Latitude, currentLocation.Latitude);
                    nwCorner.Longitude = Math.Min(nwCorner.Longitude, currentLocation.Longitude);
                }

                if (seCorner.IsEmpty)
                {
                    seCorner = currentLocation;
                }
                else if (!currentLocation.IsEmpty)
                {
                    seCorner.Latitude = Math.Min(seCorner.Latitude, currentLocation.Latitude);
                    seCorner.Longitude = Math.Max(seCorner.Longitude, currentLocation.Longitude);
                }
            }

            if (!nwCorner.IsEmpty && !seCorner.IsEmpty)
            {
                boundingRect = new LocationRect(nwCorner, seCorner);
                // When the corners give a rectangle that reports itself empty, a box of
                // defaultSize, taken as degrees, is centred on its north-west corner. For example,
                // a corner at 50, 8 with width 4 and height 2 gives 51, 6 to 49, 10.
                if (boundingRect.IsEmpty)
                {
                    boundingRect = new LocationRect(
                        new Location(boundingRect.North + defaultSize.Height / 2, boundingRect.West - defaultSize.Width / 2),
                        new Location(boundingRect.North - defaultSize.Height / 2, boundingRect.West + defaultSize.Width / 2)
                    );
                }
            }

            // If no element had a location, the default LocationRect built at the start is
            // returned.
            return boundingRect;
        }
    }
}
