/*
 * A customs phone number, stored as text with a free comment.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class CustomsPhone : EntityBase
    {
        public string Number { get; set; }

        public string Comment { get; set; }
    }
}
