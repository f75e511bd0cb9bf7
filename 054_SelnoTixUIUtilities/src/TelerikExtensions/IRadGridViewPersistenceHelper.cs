namespace SelnoTix.UIUtilities.TelerikExtensions
{
    /// <summary>
    /// Writes and reads a grid's layout (columns and sorting) as XML.
    /// </summary>
    public interface IRadGridViewPersistenceHelper
    {
        bool SaveXML(string xmlPath, RadGridViewSettingsConfigurationObject configuration, int version);

        RadGridViewSettingsConfigurationObject LoadXMLFromContent(string xmlContent);

        RadGridViewSettingsConfigurationObject LoadXMLFromFile(string xmlPath);
    }

    public delegate void RadGridViewSettingsLoaded(RadGridViewSettings sender);
}
