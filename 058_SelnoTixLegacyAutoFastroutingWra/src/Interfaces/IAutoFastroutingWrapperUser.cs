/*
 * Declares a user shape that pairs a user name with a settable current account.
 */
namespace SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces
{
    public interface IAutoFastroutingWrapperUser
    {
        IAutoFastroutingWrapperAccount CurrentAccount { get; set; }
        string UserName { get; set; }
    }
}
