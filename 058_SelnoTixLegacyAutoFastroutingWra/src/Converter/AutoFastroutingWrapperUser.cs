using SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces;

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Converter
{
    /// <seealso cref="SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces.IAutoFastroutingWrapperUser" />
    public class AutoFastroutingWrapperUser : IAutoFastroutingWrapperUser
    {
        /// <summary>
        /// Gets the current account.
        /// </summary>
        /// <value>
        /// The current account.
        /// </value>
        public IAutoFastroutingWrapperAccount CurrentAccount { get; set; }

        /// <summary>
        /// Gets the name of the user.
        /// </summary>
        /// <value>
        /// The name of the user.
        /// </value>
        public string UserName { get; set; }
    }
}
