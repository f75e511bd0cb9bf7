using SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces;

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Converter
{
    /// <summary>
    /// Start item for an autoroute.
    /// </summary>
    /// <seealso cref="SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces.IAutorouteWrapperStartItem" />
    public class AutoFastroutingWrapperStartItem : IAutorouteWrapperStartItem
    {
        /// <summary>
        /// Gets or sets the point identifier.
        /// </summary>
        /// <value>
        /// The point identifier.
        /// </value>
        public int PointId { get; set; }

        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>
        /// The identifier.
        /// </value>
        public string Identifier { get; set; }

        /// <summary>
        /// Gets or sets the fir.
        /// </summary>
        /// <value>
        /// The fir.
        /// </value>
        public string FIR { get; set; }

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
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the type.
        /// </summary>
        /// <value>
        /// The type.
        /// </value>
        public AutorouteWrapperStartItemType Type { get; set; }
    }
}
