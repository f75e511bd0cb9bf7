/*
 * A contract for a view model inside a step guide: it is told the selected step, can refuse a
 * move, and reports validation.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;

namespace SelnoTix.FlightPlanningViewBaseClasses.Interface
{
    public interface IGuideEnabledViewModel
    {
        void SelectedGuideItemChanged(GuideItemTypes selectedGuideType);
        bool CanAcceptGuideChange(GuideItemChange guideChange);
        ValidationState GetValidationState();
    }
}
