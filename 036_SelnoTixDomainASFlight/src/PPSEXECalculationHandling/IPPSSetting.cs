namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    /// <summary>
    /// One PPS setting handed to the FLT input: its name and value (implemented by PPSSetting and PPSPrinterSetting).
    /// </summary>
    public interface IPPSSetting
    {
        string CodeName { get; }
        string Name { get; }
        object Value { get; set; }
    }
}
