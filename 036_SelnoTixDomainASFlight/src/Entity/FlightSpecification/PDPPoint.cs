namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    using SelnoTix.NavigationDatabase.Interfaces;
    using SelnoTix.Utility.ASGeometry.Coordinates;

    /// <summary>
    ///     Point used in the PDP setup.
    /// </summary>
    public class PDPPoint
    {
        /// <summary>
        ///     Gets the navigation point.
        ///     <see cref="IPoint" />
        /// </summary>
        public IPoint Point { get; set; }

        /// <summary>
        ///     Gets position of <see cref="Point" /> in <see cref="ISphericalCoordinate" />.
        /// </summary>
        public ISphericalCoordinate Position
        {
            // Builds a new coordinate object on every read, so two reads never return the same
            // reference.
            get
            {
                // Returns null when either the point or its position is missing, so callers must
                // handle a null position.
                if (this.Point?.Position == null)
                    return null;

                // Latitude and longitude are cast to double for the spherical coordinate type.
                return new ASSphereCoord2D((double)this.Point.Position.Latitude, (double)this.Point.Position.Longitude);
            }
        }

        /// <summary>
        ///     Gets og sets the index of the <see cref="Point" /> from the start of a route.
        /// </summary>
        /// <para>Warning: The value will change if the route changes.</para>
        public int RoutePointIndex { get; set; }

        /// <summary>
        ///     Gets the identifier of <see cref="Point" />.
        /// </summary>
        public string Identifier => this.Point?.Identifier;

        /// <summary>
        ///     Gets or sets a value representing the recommended flightlevel through the <see cref="PDPPoint" />.
        /// </summary>
        public int Flightlevel { get; set; }
    }
}
