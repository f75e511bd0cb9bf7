/*
 * A broker message carrying an untyped payload and its sender.
 */
namespace SelnoTix.FlightPlanningViewBaseClasses.Interface
{
    public interface IMessage
    {
        object Data { get; set; }
        object Sender { get; set; }
    }
}
