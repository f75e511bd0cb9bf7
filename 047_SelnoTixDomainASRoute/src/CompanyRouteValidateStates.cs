namespace SelnoTix.Domain.ASRoute
{
    /// <summary>
    /// A company route's validation state before and after validating it against a nav cycle.
    /// </summary>
    public enum CompanyRouteValidateStates
    {
        None,
        NewToValid,
        NewToError,
        ValidToValid,
        ValidToError,
        ErrorToValid,
        ErrorToError
    }
}
