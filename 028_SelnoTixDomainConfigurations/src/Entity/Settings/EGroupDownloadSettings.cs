using System.Collections.Generic;
using System.Xml.Serialization;

namespace SelnoTix.Domain.Configurations.Entity.Settings
{
    /// <summary>
    /// GroupDownloadSettings.xml: the download interval, the group download address and, per user
    /// profile ("All" or an account name), the accounts whose flights are downloaded. Serialised in
    /// the layout MGroupDownloadSettingsAdapter reads.
    /// </summary>
    [XmlRoot("GroupDownloadSettings")]
    public class EGroupDownloadSettings
    {
        public int TimerIntervalMinutes { get; set; }

        public int DownloadTimeoutSeconds { get; set; }

        [XmlElement("GroupDownloadURL")]
        public string BaseURL { get; set; }

        [XmlArray("Users"), XmlArrayItem("User")]
        public List<EGroupDownloadUserSettings> Users { get; set; }
    }

    public class EGroupDownloadUserSettings
    {
        [XmlAttribute]
        public string Name { get; set; }

        [XmlArray("Accounts"), XmlArrayItem("Account")]
        public List<EGroupDownloadAccountSettings> Accounts { get; set; }
    }

    public class EGroupDownloadAccountSettings
    {
        [XmlAttribute]
        public string Name { get; set; }

        public bool PerformDownload { get; set; }
    }
}
