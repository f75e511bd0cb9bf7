using System;
using SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces;

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Converter
{
    /// <seealso cref="SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces.IAutoFastroutingWrapperPoint" />
    public class AutoFastroutingPoint : IAutoFastroutingWrapperPoint
    {
        /// <summary>
        /// Gets or sets the point identifier.
        /// </summary>
        /// <value>
        /// The point identifier.
        /// </value>
        public int PointId { get; set; }
    }
}
