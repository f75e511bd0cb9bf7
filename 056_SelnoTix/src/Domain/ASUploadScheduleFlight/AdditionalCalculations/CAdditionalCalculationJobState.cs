/*
 * Progress payload for job reports: the flight's MagicString and a status message.
 */
namespace SelnoTix.Domain.ASUploadScheduleFlight.AdditionalCalculations
{
	public class CAdditionalCalculationJobState
	{
		public string MagicString { get; set; }

		public string Message { get; set; }
	}
}
