/*
 * Accepts calculation log text either as format strings with arguments or as whole lines.
 */
namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Interfaces
{
    public interface ICalculationLogAppender
    {
        void AppendFormat(string format, params object[] args);
        void AppendLine(string value);
    }
}
