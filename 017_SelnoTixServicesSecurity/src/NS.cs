/*
 * Holds the namespace string that the security data contracts and message headers share.
 */
namespace SelnoTix.Services.Security
{
    public static class NS
    {
        public const string BASE_NS = "http://www.contracts.example/";
        public const string SECURITY = BASE_NS + "security";
    }
}
