/*
 * Pairs a name string with an integer ID; unlike most types here, it does not derive from
 * EntityBase.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Account
    {
        public string Name { get; set; }
        public int ID { get; set; }
    }
}
