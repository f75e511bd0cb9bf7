namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    /// <summary>
    /// IRaimPredictionSettings
    /// -------------------------
    /// Default settings for RAIM predictions.
    /// </summary>
    public interface IRaimPredictionSettings
    {
        bool TestMode { get; set; }

        string User { get; set; }
        string Password { get; set; }

        /// <summary>
        /// Held as an int, so fractional angles cannot be stored.
        /// </summary>
        int MaskAngle { get; set; }

        double RNPDep { get; set; }
        double RNPDest { get; set; }
        double RNPEnroute { get; set; }
        double RNPAlt { get; set; }

        /// <summary>
        /// Offsets are configured as a count plus a step in minutes; for example, OffsetCount 3
        /// with OffsetMinutes 15 describes three 15-minute steps.
        /// </summary>
        int IntervalMinutes { get; set; }

        int OffsetCount { get; set; }
        int OffsetMinutes { get; set; }

        string ReportTemplateName { get; set; }

        RaimPredictionProvider PredictionProvider { get; set; }
    }

    /// <summary>
    /// RaimPredictionProvider
    /// -------------------------
    /// Used to configure which RAIM-predictions provider we should use.
    /// </summary>
    public enum RaimPredictionProvider
    {
        /// <summary>
        /// None is value 0, so it is also what default(RaimPredictionProvider) returns.
        /// </summary>
        None,
        DWInternational,
        Volpe,
        ASPrediction,
    }
}
