using SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces;

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Converter
{
    /// <seealso cref="SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces.IAutoFastroutingWrapperAccount" />
    public class AutoFastroutingWrapperAccount : IAutoFastroutingWrapperAccount
    {
        /// <summary>
        /// Gets or sets the icao identifier.
        /// </summary>
        /// <value>
        /// The icao identifier.
        /// </value>
        public string IcaoIdentifier { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name { get; set; }
    }
}
