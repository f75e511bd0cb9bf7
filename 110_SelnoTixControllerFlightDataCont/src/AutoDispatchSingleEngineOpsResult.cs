/*
 * Holds a single-engine operations outcome for auto-dispatch: a state that starts as NotUsed, plus
 * an error message and a PDF path that both start null.
 */
namespace SelnoTix.Controller.FlightDataController
{
    public class AutoDispatchSingleEngineOpsResult
    {
        public AutoDispatchSingleEngineOpsResult()
        {
            State = AutoDispatchSingleEngineOpsState.NotUsed;
            ErrorMessage = null;
            PdfPath = null;
        }

        public AutoDispatchSingleEngineOpsState State { get; set; }

        public string ErrorMessage { get; set; }

        public string PdfPath { get; set; }
    }
}
