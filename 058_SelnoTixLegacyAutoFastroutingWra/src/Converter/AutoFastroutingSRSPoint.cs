using System;
using SelnoTix.Geography.Calculations;
using SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces;

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Converter
{
    /// <seealso cref="SelnoTix.Legacy.AutoFastroutingWrapper.Converter.AutoFastroutingPoint" />
    /// <seealso cref="SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces.IAutoFastroutingWrapperSRSPoint" />
    public class AutoFastroutingSRSPoint
        : AutoFastroutingPoint, IAutoFastroutingWrapperSRSPoint
    {
        /// <summary>
        /// Gets or sets the fir.
        /// </summary>
        /// <value>
        /// The fir.
        /// </value>
        public string FIR { get; set; }

        /// <summary>
        /// Gets or sets the position.
        /// </summary>
        /// <value>
        /// The position.
        /// </value>
        public Position Position { get; set; }

        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>
        /// The identifier.
        /// </value>
        public string Identifier { get; set; }
    }
}
