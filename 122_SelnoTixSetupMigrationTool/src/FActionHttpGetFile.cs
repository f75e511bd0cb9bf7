namespace SelnoTix.Setup.MigrationTool
{
    using System;
    using System.IO;
    using System.Net;
    using System.Xml.Serialization;

    /// <summary>
    /// class representing a http get file
    /// </summary>
    public class FActionHttpGetFile : FAction
    {
        private string m_Address;

        private bool m_ResumeEnabled;

        private int m_Timeout;

        private bool m_UseProxy;

        private string m_ProxyServer;

        private int m_PortNumber;

        private string m_ProxyUser;

        private string m_ProxyPassword;

        private DateTime m_Start;

        /// <summary>
        /// Set only when the existing file already matches the remote length; ToString uses it to
        /// choose the message.
        /// </summary>
        private bool m_AlreadyDownloaded = false;

        /// <summary>
        /// Http gets a file
        /// </summary>
        /// <param name="address">the address to get the file from</param>
        /// <param name="destinationFile">the destination file</param>
        /// <param name="resumeEnabled">determines of resume is enabled</param>
        /// <param name="timeout">timeout in seconds</param>
        /// <param name="useProxy">determines if a proxy should be used</param>
        /// <param name="proxyPort">determines the proxyserver port (not used if the last parameter is false)</param>
        /// <param name="proxyServer">sets the name of the proxy server (not used if the next to last parameter is false)</param>
        /// <param name="proxyUser">sets the user (not used if the last to last parameter is false)</param>
        /// <param name="proxyPassword">sets the password (not used if the last to last to to last is false)</param>
        public FActionHttpGetFile(string address, string destinationFile, bool resumeEnabled, int timeout = 0, bool useProxy = false, int proxyPort = 0, string proxyServer = "", string proxyUser = "", string proxyPassword = "")
            : base("", destinationFile)
        {
            m_Address = address;
            m_ResumeEnabled = resumeEnabled;
            m_Timeout = timeout;
            m_UseProxy = useProxy;
            m_ProxyServer = proxyServer;
            m_PortNumber = proxyPort;
            m_ProxyUser = proxyUser;
            m_ProxyPassword = proxyPassword;
        }

        #region IFAction-Members

        /// <summary>
        /// Stub
        /// </summary>
        public FActionHttpGetFile()
        {
            //stub
        }

        /// <summary>
        /// Gets the backupname
        /// </summary>
        /// <param name="guid">the migration guid</param>
        /// <returns>the backup name</returns>
        public override string GetBackupName(System.Guid guid)
        {
            return "";
        }

        /// <summary>
        /// Executes the action code
        /// </summary>
        /// <param name="parent">the migrationhandler</param>
        protected override void ExecuteActionCode(FMigrationHandler parent)
        {   
            //start time
            m_Start = System.DateTime.Now;

            // A null proxy leaves the request on the system default behaviour.
            WebProxy proxy = null;
            try
            {
                if (m_UseProxy)
                {
                    proxy = new WebProxy(m_ProxyServer, m_PortNumber);
                    proxy.Credentials = new NetworkCredential(m_ProxyUser, m_ProxyPassword);
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Error while creating proxy for HTTP download: {0}", ex.ToString()));
            }

            try
            {
                if (File.Exists(DestinationName))
                {
                    if (m_ResumeEnabled)
                    {
                        // check if resume is possible..
                        //make HTTP HEAD request for filesize
                        var httpRequest = (HttpWebRequest)WebRequest.Create(m_Address);
                        httpRequest.Proxy = proxy;
                        // m_Timeout is in seconds; a value of 0 keeps the default of the request.
                        if (m_Timeout > 0)
                        {
                            httpRequest.Timeout = m_Timeout * 1000;
                        }
                        httpRequest.Method = "HEAD";

                        // The HEAD response is disposed at once so its connection is released.
                        long remoteLength;
                        using (var httpResponse = (HttpWebResponse)httpRequest.GetResponse())
                        {
                            remoteLength = httpResponse.ContentLength;
                        }

                        var fi = new FileInfo(DestinationName);

                        // ContentLength is -1 when the server does not send it, so any existing
                        // file is then larger and gets deleted, and the whole file is downloaded
                        // again.
                        if (fi.Length == remoteLength)
                        {
                            m_AlreadyDownloaded = true;
                            return;
                        }
                        // delete the whole partialy downloaded file
                        else if (fi.Length > remoteLength)
                        {
                            // A local file larger than the remote one cannot be a prefix, so the
                            // download starts over; a smaller file is kept and resumed in
                            // DownloadFile.
                            File.Delete(DestinationName);
                        }
                    }
                    else
                    {
                        // resume is not enabled, delete file, it will throw an error with filestreams when alredy exists
                        File.Delete(DestinationName);
                    }
                }

                // if we don't have to resume, or we had to delete it:
                //    download the file (again).
                DownloadFile(proxy);
            }
            catch (Exception ex)
            {
                // Only ex.Message is kept and the inner exception is dropped, so the stack trace
                // of the cause is lost.
                throw new Exception(string.Format("Error while resuming file download from from {0}: {1}", this.m_Address, ex.Message));
            }
        }

        /// <summary>
        /// Downloads the file
        /// </summary>
        /// <param name="proxy">the proxy to use</param>
        private void DownloadFile(WebProxy proxy)
        {
            int bufferSize = 1024;
            // 1024 * 1000 = 1,024,000 bytes per read buffer.
            bufferSize *= 1000;
            long existLen = 0;

            // existing file
            if (File.Exists(DestinationName))
            {
                FileInfo fileInfo = new FileInfo(DestinationName);
                existLen = fileInfo.Length;
            }

            // stream to save the file
            FileStream saveFileStream;
            // A non-empty file is appended to, so the ranged response must continue exactly at
            // existLen.
            if (existLen > 0)
            {
                saveFileStream = new FileStream(DestinationName, FileMode.Open, FileAccess.Write, FileShare.ReadWrite);
                saveFileStream.Seek(0, SeekOrigin.End);
            }
            else
            {
                saveFileStream = new FileStream(DestinationName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite);
            }

            using (saveFileStream)
            {
                // make http request
                var httpRequest = (HttpWebRequest)WebRequest.Create(m_Address);
                httpRequest.Proxy = proxy;
                if (m_Timeout > 0)
                {
                    httpRequest.Timeout = m_Timeout * 1000;
                }
                // If the server ignores Range and returns the whole file with 200, the partial
                // data is discarded and the file is written from the start.
                httpRequest.AddRange(existLen);

                var httpResponse = (HttpWebResponse)httpRequest.GetResponse();
                if (existLen > 0 && httpResponse.StatusCode != HttpStatusCode.PartialContent)
                {
                    saveFileStream.SetLength(0);
                }

                using (Stream smRespStream = httpResponse.GetResponseStream())
                {
                    int bytesSize = 0;
                    byte[] downBuffer = new byte[bufferSize];

                    while ((bytesSize = smRespStream.Read(downBuffer, 0, downBuffer.Length)) > 0)
                    {
                        saveFileStream.Write(downBuffer, 0, bytesSize);
                    }
                }
            }
        }

        /// <summary>
        /// Makes a rollback to befor the action was completed
        /// </summary>
        public override void RollBack()
        {
            // Rollback deletes the file even when it was already present and was skipped.
            File.Delete(this.DestinationName);
        }

        /// <summary>
        /// Gives information about the action
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            if (m_AlreadyDownloaded)
            {
                return string.Format("File '{0}' already downloaded to '{1}' and download ignored.", this.m_Address, Path.GetDirectoryName(this.DestinationName));
            }
            else
            {
                // This is measured up to the time ToString is called, so it is only accurate when
                // ToString is called straight after Execute.
                double totalSeconds = System.DateTime.Now.Subtract(m_Start).TotalSeconds;
                return string.Format("File '{0}' downloaded to '{1}' in {2} secs.", this.m_Address, Path.GetDirectoryName(this.DestinationName), totalSeconds);
            }
        }

        #endregion
    }
}
