/*
 * Holds message text and a read flag, which stays false until set.
 */
namespace FlightPlanningSystem.ViewModel
{
    public class PPSMessage
    {
        public PPSMessage(string message)
        {
            Message = message;
        }

        public string Message { get; set; }

        public bool IsMessageRead { get; set; }
    }
}
