/*
 * Reports whether an elevated registry write succeeded, with an error message.
 */
namespace SelnoTix.Utility.ASRegistryDataUtility
{
    public class RegistryDataResult
    {
        public bool Status { get; set; }
        public string Message { get; set; }
    }
}
