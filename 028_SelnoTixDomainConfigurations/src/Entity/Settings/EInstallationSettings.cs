/*
 * Three plain settings holders, one each for live update with its proxy, the SQL Server, and RAIM
 * prediction. Each implements its settings interface through public get/set properties. Nothing
 * here validates or defaults a value, so every property holds exactly what the caller last set.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using System;
using System.Text;

namespace SelnoTix.Domain.Configurations.Entity.Settings
{
    /// <summary>
    /// Live update (download) settings with its proxy; the registry keeps the proxy password as
    /// the Base64 of its UTF-8 bytes.
    /// </summary>
    public class ELiveUpdateProxySettings : ILiveUpdateProxySettings
    {
        /// <summary>
        /// Every proxy field is kept as text, including UseProxy and ProxyPort, and no parsing into
        /// a flag or a number is done here.
        /// </summary>
        public string UseProxy { get; set; }
        public string ProxyPort { get; set; }
        public string ProxyAddress { get; set; }
        public string ProxyUser { get; set; }
        public string ProxyPassword { get; set; }

        /// <summary>
        /// This is computed on each read and has no setter, so it always follows the current
        /// ProxyPassword. A null password counts as empty and gives "". For example, "ab" gives the
        /// UTF-8 bytes 0x61 0x62, which encode to "YWI=".
        /// </summary>
        public string ProxyEncodedPassword
        {
            get { return Convert.ToBase64String(Encoding.UTF8.GetBytes(ProxyPassword ?? "")); }
        }

        public string DownloadRootFolder { get; set; }
        public string ServerAddressNAV { get; set; }
        public string ServerAddressMET { get; set; }
        public string ServerAddressWX { get; set; }
        public string NavItemListSource { get; set; }
    }

    /// <summary>
    /// The SQL Server the installation uses.
    /// </summary>
    public class ESqlServerSettings : ISqlServerSettings
    {
        public string Role { get; set; }
        public string Servername { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
        /// <summary>
        /// ConnectionString is stored as set and is not built from Servername, Username and
        /// Password, so changing those leaves it as it was.
        /// </summary>
        public string ConnectionString { get; set; }
    }

    /// <summary>
    /// RAIM prediction settings of the company.
    /// </summary>
    public class ERaimPredictionSettings : IRaimPredictionSettings
    {
        public bool TestMode { get; set; }
        public string User { get; set; }
        public string Password { get; set; }
        /// <summary>
        /// MaskAngle, IntervalMinutes and the offset count and minutes are plain ints with no range
        /// checks here.
        /// </summary>
        public int MaskAngle { get; set; }
        public double RNPDep { get; set; }
        public double RNPDest { get; set; }
        public double RNPEnroute { get; set; }
        public double RNPAlt { get; set; }
        public int IntervalMinutes { get; set; }
        public int OffsetCount { get; set; }
        public int OffsetMinutes { get; set; }
        public string ReportTemplateName { get; set; }
        public RaimPredictionProvider PredictionProvider { get; set; }
    }
}
