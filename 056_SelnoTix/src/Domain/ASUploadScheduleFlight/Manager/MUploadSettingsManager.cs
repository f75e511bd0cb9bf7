/*
 * Reads the service's folder roots from the registry once, in a lazily created single instance,
 * then loads per-customer upload settings from an XML file found through those folders.
 * GetUploadSettings parses and validates the file and stamps the result with the file's last write
 * time. ReloadSettings uses that stamp to decide whether an already loaded settings object is
 * still current.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using SelnoTix.Domain.ASUploadScheduleFlight.Entity;
using SelnoTix.Domain.ASUploadScheduleFlight.Exceptions;
using Microsoft.Win32;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Manager
{
    public class MUploadSettingsManager
    {
        private static MUploadSettingsManager m_Instance = null;
        private EWorkingFolders m_Folders;

        /// <summary>
        /// The instance is created on first access, so a missing registry key or value first
        /// appears as an UploadException thrown from this getter.
        /// </summary>
        public static MUploadSettingsManager Instance
        {
            get
            {
                if (m_Instance == null) m_Instance = new MUploadSettingsManager();

                return m_Instance;
            }
        }

        public EWorkingFolders Folders
        {
            get { return m_Folders; }
        }

        private MUploadSettingsManager()
        {
            RegistryKey rk = Registry.LocalMachine.OpenSubKey("SOFTWARE\\SELNOTIX\\SERVERSTRINGS");
            if (rk == null)
            {
                throw new UploadException("Not able to read registry settings for service");
            }


            object uploadFtpRoot   = rk.GetValue("UPLOADSCHEDFTPROOT");
            object uploadWorkRoot  = rk.GetValue("UPLOADSCHEDWORKROOT");
            object uploadSettings  = rk.GetValue("UPLOADSCHEDSETTINGSROOT");
            rk.Close();

            // All three registry values are required; each one is stored as its string form.
            if ((uploadFtpRoot != null && uploadWorkRoot != null) && uploadSettings != null)
            {
                m_Folders = new EWorkingFolders
                    {
                        SettingsPath = uploadSettings.ToString(), WorkingPath = uploadWorkRoot.ToString(), UploadPath = uploadFtpRoot.ToString()                        
                    };
            }
            
            else throw new UploadException("Not able to read foldernames for service");
        }

        /// <summary>
        /// Returns the same object when the file's write time still equals SettingsFileTime, and a
        /// freshly parsed object when it differs in either direction. Returns null once the file no
        /// longer exists.
        /// </summary>
        public EUploadSettings ReloadSettings(EUploadSettings settings)
        {
            if (File.Exists(m_Folders.GetSettingsFileName(settings.CustomerId)))
            {
                if (!File.GetLastWriteTime(m_Folders.GetSettingsFileName(settings.CustomerId)).Equals(settings.SettingsFileTime))
                { 
                    return GetUploadSettings(settings.CustomerId);
                }
                return settings;
            }
            else return null;
        }

        public EUploadSettings GetUploadSettings(string customerId)
        {
            string settingsFileName = m_Folders.GetSettingsFileName(customerId);

            if (!File.Exists(settingsFileName))
                return null;

            try
            {
                XmlDocument doc = new XmlDocument();

                doc.Load(m_Folders.GetSettingsFileName(customerId));

                string xmlCustomerIcao = GetXmlValue(doc, "CustomerICAO");

                // The match is case-sensitive. This and the other UploadExceptions thrown inside
                // the try are caught below and re-wrapped, so the final message holds the file
                // name followed by this text.
                if (!xmlCustomerIcao.Equals(customerId))
                    throw new UploadException(string.Format("Customer ICAO code in settings file ({0}) does not match foldername ({1})", xmlCustomerIcao, customerId));

                var inputFilesElement = doc.DocumentElement["InputFileNames"];

                List<string> inputFileNames = new List<string>();

                // Each child must be an InputFile element, and its text is joined onto UploadPath
                // and the customer folder. A missing InputFileNames section surfaces through the
                // outer handler.
                foreach (XmlNode inputFileChild in inputFilesElement.ChildNodes)
                {
                    if (inputFileChild.Name.Equals("InputFile"))
                        inputFileNames.Add(Path.Combine(m_Folders.UploadPath, customerId, inputFileChild.InnerText));
                    else
                    {
                        throw new UploadException(string.Format("Invalid entry '{0}' in InputFileNames section of settingsfile '{1}'", inputFileChild.Name, settingsFileName));
                    }
                }

                int maxDayRollBackups = 0;

                // A missing MaxDayRollBackups leaves 0, because GetXmlValue's UploadException is
                // swallowed here. A present but non-numeric value throws a different exception
                // type, which the outer handler turns into an UploadException.
                try
                {
                    maxDayRollBackups = (int)Convert.ChangeType(GetXmlValue(doc, "MaxDayRollBackups"), typeof (int));
                }
                catch (UploadException)
                {
                }

                // FileParserType must match an EUploadSettings.ParserType name exactly, or
                // Enum.Parse fails and the outer handler reports it.
                EUploadSettings retVal = new EUploadSettings
                {
                    SettingsFileTime = File.GetLastWriteTime(settingsFileName),
                    PPSName = GetXmlValue(doc, "PPSName"),
                    ParserProgramType = (EUploadSettings.ParserType)Enum.Parse(typeof(EUploadSettings.ParserType), GetXmlValue(doc, "FileParserType")),
                    ParserProgram = GetXmlValue(doc, "FileParserExe"),
                    CustomerId= customerId,
                    InputFileNames = inputFileNames,
                    MaxDayRollBackups = maxDayRollBackups,
                    Folders = m_Folders
                };
                return retVal;
            }
            catch (Exception ex)
            {
                throw new UploadException(string.Format("Invalid or missing data in settingsfile '{0}': {1}", settingsFileName, ex.Message));
            }
        }

        /// <summary>
        /// A missing element makes the indexer yield null, so InnerText throws; that is turned into
        /// an UploadException naming the value.
        /// </summary>
        private string GetXmlValue(XmlDocument doc, string valueName)
        {
            try
            {
                return doc.DocumentElement[valueName].InnerText;
            }
            catch (Exception)
            {
                throw new UploadException(string.Format("Value '{0}' not found in settings file", valueName));
            }
        }
    }
}
