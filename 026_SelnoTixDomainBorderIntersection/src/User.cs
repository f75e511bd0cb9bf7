/*
 * Holds the two PPS identity strings copied into each border intersection request.
 */
namespace SelnoTix.Domain.BorderIntersection
{
    public class User
    {
        public string PPSName { get; set; }
        
        public string PPSUserName { get; set; }
    }
}
