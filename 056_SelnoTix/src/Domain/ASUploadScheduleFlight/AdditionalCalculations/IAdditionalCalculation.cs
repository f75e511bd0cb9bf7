/*
 * Contract for a calculation step run through Execute, which takes no arguments and returns
 * nothing.
 */
namespace SelnoTix.Domain.ASUploadScheduleFlight.AdditionalCalculations
{
    public interface IAdditionalCalculation
    {
        void Execute();
    }
}
