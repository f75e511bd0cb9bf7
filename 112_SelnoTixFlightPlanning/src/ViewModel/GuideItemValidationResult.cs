/*
 * Carries the validation outcome for one guide item, identified by its index, and whether an error
 * should be raised for it.
 */
namespace SelnoTix.FlightPlanning.ViewModel
{
    public class GuideItemValidationResult
    {
        public GuideItemValidationResult(int guideItemIndex)
        {
            GuideItemIndex = guideItemIndex;
        }
        public int GuideItemIndex { get; set; } 
        public bool IsGuideItemValid { get; set; }
        public bool ShouldRaiseError { get; set; }
    }
}
