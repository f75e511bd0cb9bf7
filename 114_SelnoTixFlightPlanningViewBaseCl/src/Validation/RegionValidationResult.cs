/*
 * Like ControlValidationResult, but with an extra IsWarning flag. The interface members forward to
 * the base class.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanningViewBaseClasses.Validation
{
	public class RegionValidationResult : ValidationResult, IValidationResult
	{
		/// <summary>
		/// The two-argument form sets IsWarning to false, so a result is a warning only through the
		/// three-argument constructor or a later set.
		/// </summary>
		public RegionValidationResult(bool isValid, object errorContent) : base(isValid, errorContent)
		{
			IsWarning = false;
		}

		public RegionValidationResult(bool isValid, object errorContent, bool isWarning) : base(isValid, errorContent)
		{
			IsWarning = isWarning;
		}

		public bool IsWarning { get; set; }

		object IValidationResult.ErrorContent => ErrorContent;
		bool IValidationResult.IsValid => IsValid;
	}
}
