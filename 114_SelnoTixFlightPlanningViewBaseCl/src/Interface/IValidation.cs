/*
 * Runs validation returning a boolean and exposes a settable result collection.
 */
using System.Collections.Generic;

namespace SelnoTix.FlightPlanningViewBaseClasses.Interface
{
    public interface IValidation
    {
        ICollection<IValidationResult> ValidationResults { get; set; }

        bool ValidateData();
    }
}
