/*
 * Outcome of an export run, with an error message on failure.
 */
namespace SelnoTix.RouteEditor.ViewModel
{
    internal class ExportRoutesResult
    {
        public bool IsSuccess { get; set; }

        public string ErrorMessage { get; set; }
    }
}
