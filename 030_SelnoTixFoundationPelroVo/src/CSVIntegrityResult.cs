/*
 * Pairs a severity level with a message about one CSV integrity finding.
 */
using SelnoTix.Foundation.PelroVo.Enums;
namespace SelnoTix.Foundation.PelroVo
{
    public struct CSVIntegrityResult
    {
        public CSVIntegrityEnum Severity;
        public string Message;
    }
}
