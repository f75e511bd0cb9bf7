/*
 * Downloads a file from a URL to a local path, retrying on failure, and checks downloaded zip
 * archives before accepting them. The constructor reads the address, destination, resume flag,
 * timeout, retry count and proxy settings once. ExecuteAction builds a new FActionHttpGetFile for
 * each attempt and runs it through executeAction. For a .zip destination, it tests the archive
 * with SharpZipLib before counting the attempt as a success. After the last failed attempt it
 * throws.
 */
using System;
using System.IO;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// Provides methods for performing a http get file action.
    /// The methods downloads a file from the specified URL to a local folder.
    /// </summary>
    public class FXmlActionHttpGetFile : FXmlAction
    {
        private string m_Address = null;
        private string m_Destination = null;
        private bool m_ResumeEnabled = false;
        /// <summary>
        /// Passed unchanged to FActionHttpGetFile on every attempt.
        /// </summary>
        private int m_TimeOut = 0;
        /// <summary>
        /// Number of extra attempts after the first, so the total number of attempts is this plus
        /// one.
        /// </summary>
        private int m_RetryCount = 0;
        private bool m_UseProxy = false;
        private string m_ProxyServer = null;
        private int m_ProxyPort = 0;
        private string m_ProxyUser = null;
        private string m_ProxyPassword = null;

        /// <summary>
        /// Initializes a new instance of the FXmlActionHttpGetFile class.
        /// </summary>
        /// <param name="parent">Parent handler.</param>
        /// <param name="loader">Parent loader.</param>
        /// <param name="actionParms">Action parameters.</param>
        /// <param name="defaultValues">Default values for parameters.</param>
        /// <param name="isDefaultAction">Defines if this FXmlAction is a default action.</param>
        public FXmlActionHttpGetFile(FMigrationHandler parent, FMigrationLoader loader, System.Xml.XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
            : base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            m_Address = GetParameterString("Address", true);
            m_ResumeEnabled = GetParameterBool("ResumeEnabled", false, false);
            m_Destination = GetParameterString("ToFilename", true);
            m_TimeOut = GetParameterInt("Timeout", false);
            m_RetryCount = GetParameterInt("RetryCount", false);
            m_UseProxy = GetParameterBool("ProxyEnabled", false, false);
            // Server and port are required only when ProxyEnabled is true; user and password
            // default to empty strings.
            m_ProxyServer = GetParameterString("ProxyServer", m_UseProxy);
            m_ProxyPort = GetParameterInt("ProxyPort", m_UseProxy);
            m_ProxyUser = GetParameterString("ProxyUser", false, "");
            m_ProxyPassword = GetParameterString("ProxyPassword", false, "");
        }

        /// <summary>
        /// Downloads the specified file from the URL specified to a local folder.
        /// </summary>
        protected override void ExecuteAction()
        {
            bool success;
            // With RetryCount 2 this runs attempts 1, 2 and 3. success is reset at the start of
            // each attempt, so an earlier failure does not carry over.
            for (int attempt = 1; attempt <= m_RetryCount + 1; attempt++)
            {
                success = true;
                try
                {
                    FActionHttpGetFile action = new FActionHttpGetFile(m_Address, m_Destination, m_ResumeEnabled, m_TimeOut, m_UseProxy, m_ProxyPort, m_ProxyServer, m_ProxyUser, m_ProxyPassword);
                    executeAction(action);


                    // The extension check ignores case, so .ZIP files are tested too. Any other
                    // file counts as a success once the download itself did not throw.
                    if (Path.GetExtension(m_Destination).ToLower().Equals(".zip")) // did we download a zip file?
                    {
                        try
                        {
                            using (ICSharpCode.SharpZipLib.Zip.ZipFile zip = new ICSharpCode.SharpZipLib.Zip.ZipFile(m_Destination))
                            {
                                // Passing true makes SharpZipLib read and check the entry data,
                                // not just the archive's directory.
                                if (zip.TestArchive(true))
                                {
                                    MigrationHandler.Log.AddCompleted($"Zip file '{m_Destination}' CRC check succeeded.");
                                }
                                else
                                {
                                    MigrationHandler.Log.AddError($"Zip file '{m_Destination}' CRC check failed.");
                                    // The file is deleted only when another attempt follows; after
                                    // the final attempt a failed archive stays on disk.
                                    if (attempt <= m_RetryCount)
                                        File.Delete(m_Destination);
                                    success = false;
                                }
                            }
                        }
                        catch (Exception error)
                        {
                            // An archive that cannot even be opened is handled like a failed
                            // check.
                            MigrationHandler.Log.AddError($"Zip file '{m_Destination}' CRC check failed: {error.Message}");
                            if (attempt <= m_RetryCount)
                                File.Delete(m_Destination);
                            success = false;
                        }
                    }
                }
                catch (Exception error)
                {
                    // Download errors are logged with the attempt number and the loop moves on;
                    // they do not stop the retries.
                    MigrationHandler.Log.AddError($"{error.Message}. Attempt number {attempt}.");
                    success = false;
                }
                if (success)
                    return;
            }
            // Reached only when no attempt succeeded; the count in the message is the total number
            // of attempts.
            throw new Exception($"File download {m_Address} did not succeed after {m_RetryCount + 1} attempt(s).");
        }

        /// <summary>
        /// Returns a string identifying the FXmlAction instance.
        /// </summary>
        public override string Type
        {
            get { return this.GetType().ToString(); }
        }
    }
}
