/*
 * One validation outcome: a validity flag and untyped error content.
 */
using System;

namespace SelnoTix.FlightPlanningViewBaseClasses.Interface
{
    public interface IValidationResult
    {
        Object ErrorContent { get; }


        bool IsValid { get; }
    }
}
