/*
 * One check finding: its severity, a numeric code, the message for the user, and whether the
 * caller should offer a repair.
 */
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;

namespace Infrastructure.Interfaces
{
  public class EnvoirementCheckEntry
  {
    public SeverityLevel Severity { get; set; }
    public int ErrorCode { get; set; }
    public string UserMessage { get; set; }
    public bool ShouldRequestRepair { get; set; }
  }
}
