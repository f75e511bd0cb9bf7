/*
 * Lists frequency bands with several sparsing variants and a digital service; unset fields default
 * to LowFrequency, valued zero.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
	public enum FrequencyUnit
	{
		LowFrequency,
		MediumFrequency,
		HighFrequency,
		VeryHighFrequency100KhzSparsing,
		VeryHighFreuqency50KhzSparsing,
		VeryHighFrequency25KhzSparsing,
		VeryHighFrequencyNonStandardSparsing,
		UltraHighFrequency,
		/// <summary>
		/// Declared after UltraHighFrequency, so its implicit value is 8, apart from the other
		/// sparsing variants.
		/// </summary>
		VeryHighFrequency833Sparsing,
		DigitalService
	}
}
