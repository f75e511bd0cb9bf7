namespace SelnoTix.Utility.AtcRouteResolver.Models
{
    /// <summary>
    /// Represents the elements used in an ATC route.
    /// </summary>
    internal class AtcElement
    {
        /// <summary>
        /// Gets or sets the atc element(s) as in route.
        /// </summary>
        public string Ident { get; set; }

        /// <summary>
        /// Gets or sets original atc element(s) as in route.
        /// </summary>
        public string Source { get; set; }

        /// <summary>
        /// Gets or sets the element type (Point, DCT, etc.).
        /// </summary>
        public AtcElementType Type { get; set; }

        /// <summary>
        /// Gets or sets the previous element.
        /// </summary>
        public AtcElement Previous { get; set; }

        /// <summary>
        /// Gets or sets the next element.
        /// </summary>
        public AtcElement Next { get; set; }
    }
}
