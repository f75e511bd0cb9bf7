namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    /// <summary>
    /// IEDocumentLayoutSettings
    /// -------------------------
    /// Document Layout settings for flightlogs and other output formats.
    /// </summary>
    public interface IEDocumentLayoutSettings
    {
        /// <summary>
        /// The version is held as a string, so comparisons between versions are textual unless the
        /// caller parses it.
        /// </summary>
        string LoadsheetLayoutVersion { get; set; }
    }
}
