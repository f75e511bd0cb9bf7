/*
 * Holds one install log record as a data contract; all nine properties are marked DataMember, so
 * DataContractSerializer writes each of them, and the class implements the install log item
 * interface.
 */
using System.Runtime.Serialization;

using SelnoTix.Interfaces;

namespace SelnoTix.Domain.InstallLogItems.Entity 
{
    [DataContract]
    public class EInstallLogItem
        : IEInstallLogItem
    {
        [DataMember]
        public string PPSVersion { get; set; }

        [DataMember]
        public string WorkstationName { get; set; }

        [DataMember]
        public string InstallType { get; set; }

        [DataMember]
        public string WindowsLoginName { get; set; }

        /// <summary>
        /// An array, so one record can carry several codes; nothing here sets it, so it may be null
        /// or empty.
        /// </summary>
        [DataMember]
        public string[] ICAOCodes { get; set; }

        [DataMember]
        public string ActivityType { get; set; }

        [DataMember]
        public string OS { get; set; }

        [DataMember]
        public string OSVersion { get; set; }

        [DataMember]
        public string OSServicePack { get; set; }
    }
}
