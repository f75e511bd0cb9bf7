/*
 * Severity levels: no errors, errors repairable automatically, or errors needing manual repair.
 */
namespace SelnoTix.Foundation.PelroVo.Enums
{
    public enum CSVIntegrityEnum
    {
        NoErrors,
        ErrorsAutoRepairable,
        ErrorsManualRepairable
    }
}
