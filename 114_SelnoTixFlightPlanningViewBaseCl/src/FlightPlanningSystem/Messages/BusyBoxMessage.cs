/*
 * Plain data carrier for IMessage, holding a title, text, arbitrary data, its sender and a flag
 * for whether the busy box shows.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Interface;

namespace FlightPlanningSystem.Messages
{
    public class BusyBoxMessage : IMessage
    {
        public object Data { get; set; }
        public string Message { get; set; }
        public string Title { get; set; }
        
        public bool ShouldShow { get; set; }
        public object Sender { get; set; }

        public BusyBoxMessage()
        {
        
        }
    }
}
