using System;
using SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces;

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Converter
{
    /// <seealso cref="SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces.IAutoFastroutingWrapperUserWaypoint" />
    public class AutoFastroutingUserWaypoint : IAutoFastroutingWrapperUserWaypoint
    {
        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>
        /// The identifier.
        /// </value>
        public string Identifier { get; set; }

        /// <summary>
        /// Gets or sets the latitude.
        /// </summary>
        /// <value>
        /// The latitude.
        /// </value>
        public double Latitude { get; set; }

        /// <summary>
        /// Gets or sets the longitude.
        /// </summary>
        /// <value>
        /// The longitude.
        /// </value>
        public double Longitude { get; set; }

        /// <summary>
        /// Gets or sets the icao.
        /// </summary>
        /// <value>
        /// The icao.
        /// </value>
        public string ICAO { get; set; }

        /// <summary>
        /// Gets or sets the fir.
        /// </summary>
        /// <value>
        /// The fir.
        /// </value>
        public string FIR { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the magnetic variation.
        /// </summary>
        /// <value>
        /// The magnetic variation.
        /// </value>
        public string MagneticVariation { get; set; }

        /// <summary>
        /// Gets or sets the frequency.
        /// </summary>
        /// <value>
        /// The frequency.
        /// </value>
        public string Frequency { get; set; }
    }
}
