namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// Single-engine operations check of a calculated flight (implemented by MSingleEngineOpsCalculator).
    /// </summary>
    public interface ISingleEngineOpsCalculator
    {
        string Calculate();

        string GetCalculationLog();
    }
}
