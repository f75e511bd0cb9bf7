using SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces;

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Converter
{
    /// <seealso cref="SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces.IAutoFastroutingWrapperProcedureIdentifier" />
    public class AutoFastroutingProcedureIdentifier : IAutoFastroutingWrapperProcedureIdentifier 
    {
        /// <summary>
        /// Gets or sets the airport identifier.
        /// </summary>
        /// <value>
        /// The airport identifier.
        /// </value>
        public string AirportIdentifier { get; set; }

        /// <summary>
        /// Gets or sets the procedure identifier.
        /// </summary>
        /// <value>
        /// The procedure identifier.
        /// </value>
        public string ProcedureIdentifier { get; set; }

        /// <summary>
        /// Gets or sets the enroute point identifier.
        /// </summary>
        /// <value>
        /// The enroute point identifier.
        /// </value>
        public string EnroutePointIdentifier { get; set; }
    }
}
