namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

    /// <summary>
    ///     Contains a pass through key and value.
    /// </summary>
    public class EPassThroughData : IEPassThroughData
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="EPassThroughData" /> class.
        /// </summary>
        /// <param name="iKeyName">The key name of the pass through value.</param>
        /// <param name="iValue">The pass through value.</param>
        public EPassThroughData(string iKeyName, string iValue)
        {
            // Key and value are stored as given. Null or empty strings are accepted.
            this.KeyName = iKeyName;
            this.Value = iValue;
        }

        /// <summary>
        ///     Gets or sets the key name of the pass through value.
        /// </summary>
        public string KeyName { get; set; }

        /// <summary>
        ///     Gets or sets the pass through value.
        /// </summary>
        public string Value { get; set; }
    }
}
