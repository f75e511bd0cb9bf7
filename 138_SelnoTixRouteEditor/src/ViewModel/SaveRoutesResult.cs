/*
 * Holds the outcome of saving routes: a success flag, a message and an error text.
 */
namespace SelnoTix.RouteEditor.ViewModel
{
    public class SaveRoutesResult
    {
        public bool IsSuccess { get; set; }

        public string Message { get; set; }

        public string Error { get; set; }
    }
}
