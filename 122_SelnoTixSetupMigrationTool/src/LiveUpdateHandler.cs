/*
 * Downloads update packages for the configured item kinds from a live-update server into a local
 * folder. The constructor reads the server address and item list from the application settings,
 * and the download folder, proxy, server addresses and version from registry values. RunLiveUpdate
 * then prepares the folders and calls DownloadSilent once per item. DownloadSilent fetches a JSON
 * map of file names to SHA1 hashes, downloads each file whose local hash differs, checks the new
 * hash and unzips it; for NAV it also removes local files and folders no longer listed. Progress
 * and most download errors go to a lazily created log.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using Microsoft.Win32;
using System.Net;
using System.Security.Cryptography;
using Newtonsoft.Json;
using System.IO.Compression;
using System.Linq;

namespace SelnoTix.Setup.MigrationTool
{
    public class LiveUpdateHandler
    {
        /// <summary>
        /// The names are used verbatim in URLs and folder names, so paths contain them in this
        /// casing, e.g. "...\LiveUpdate\NAV".
        /// </summary>
        private enum LiveUpdateItemType
        {
            MET,
            MET2,
            NAV,
            WX,
            OFC
        }
        /// <summary>
        /// Filled from registry values only when USEPROXY is "YES"; otherwise only UseProxy is set.
        /// </summary>
        class ProxyInfo
        {
            public bool UseProxy { get; set; }
            public string ProxyAddress { get; set; }
            public string ProxyUser { get; set; }
            public string ProxyPassword { get; set; }
        }

        private string liveUpdateMainServer;
        private string liveUpdateNavServer;
        private string navItemListSource;
        private string downloadRootFolder;
        private string liveUpdateFolder;
        private string liveUpdateInternalServer;
        private string liveupdateVersion;
        /// <summary>
        /// Item names from the UpdateItems setting, trimmed; RunLiveUpdate matches them
        /// case-insensitively.
        /// </summary>
        private string[] updateItems;
        private ProxyInfo proxyInfo;
        private FMigrationLog errorLog;

        public LiveUpdateHandler()
        {
            this.liveUpdateMainServer = ConfigurationManager.AppSettings["LiveUpdateMainServer"];
            // A value such as "NAV, WX" becomes "NAV" and "WX".
            this.updateItems = ConfigurationManager.AppSettings["UpdateItems"].Split(',').Select(item => item.Trim()).ToArray();
            // Both keys are read from HKEY_LOCAL_MACHINE; the GetValue defaults below cover values
            // that are absent.
            RegistryKey liveUpdateKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\SELNOTIX\PPS8\CurrentVersion\Common\Configuration\Liveupdate");
            RegistryKey installKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\SELNOTIX\PPS8\CurrentVersion\Common\Configuration\Install");
            this.downloadRootFolder = liveUpdateKey.GetValue("DownloadRootFolder", String.Empty).ToString();
            GetProxyInformation(liveUpdateKey);
            GetServerInformation(liveUpdateKey);
            GetAppVersion(installKey);
        }

        /// <summary>
        /// A non-empty tempPath replaces the registry download folder; the parameterless
        /// constructor runs first.
        /// </summary>
        public LiveUpdateHandler(string tempPath) : this()
        {
            if (tempPath != String.Empty)
                this.downloadRootFolder = tempPath;
        }
        private void GetAppVersion(RegistryKey installKey)
        {
            // The version keeps underscores for the metadata API and is turned into dots for file
            // URLs, e.g. "2_0_0" gives "2.0.0".
            this.liveupdateVersion = installKey.GetValue("LiveUpdateVersion", "2_0_0").ToString();
        }
        private void GetProxyInformation(RegistryKey liveUpdateKey)
        {
            if (this.proxyInfo == null)
                this.proxyInfo = new ProxyInfo();
            // Only the exact uppercase "YES" enables the proxy.
            this.proxyInfo.UseProxy = liveUpdateKey.GetValue("USEPROXY", "NO").ToString() == "YES";
            if (this.proxyInfo.UseProxy)
            {
                this.proxyInfo.ProxyAddress = liveUpdateKey.GetValue("PROXYADDRESS", String.Empty).ToString();
                this.proxyInfo.ProxyUser = liveUpdateKey.GetValue("PROXYUSER", String.Empty).ToString();
                string pass = liveUpdateKey.GetValue("PROXYPASSWORD", String.Empty).ToString();
                string port = liveUpdateKey.GetValue("PROXYPORT").ToString();
                // The port is appended to give "address:port", which SetProxySettings later parses
                // as a Uri.
                this.proxyInfo.ProxyAddress += String.Format(":{0}", port);
                // The stored password's first character is dropped before Base64 decoding, and the
                // bytes are read as UTF-8.
                byte[] decByte = Convert.FromBase64String(pass.Substring(1));
                this.proxyInfo.ProxyPassword = System.Text.Encoding.UTF8.GetString(decByte);
            }
        } 
        private void GetServerInformation(RegistryKey liveUpdateKey)
        {
            this.liveUpdateInternalServer = liveUpdateKey.GetValue("ServerAddress", String.Empty).ToString();
            this.navItemListSource = liveUpdateKey.GetValue("NavItemListSource", String.Empty).ToString();
            this.liveUpdateNavServer = liveUpdateKey.GetValue("ServerAddressNAV", String.Empty).ToString();            
        }

        internal void RunLiveUpdate()
        {
            this.Log.AddInfo("************** MigrationTool LiveUpdate v. 1.1.0 * ****************");
            // An empty download folder means the system temp path.
            if (downloadRootFolder == String.Empty)
                this.downloadRootFolder = Path.GetTempPath();
            if (this.downloadRootFolder.ToUpper().Contains("%TEMP%"))
            {
                string temp = Path.GetTempPath();
                if (temp.EndsWith(@"\"))
                    temp = temp.Substring(0, temp.Length - 1);
                // Which spelling is replaced depends on whether lowercase "%temp" appears. The
                // temp path loses its trailing backslash first, so "%TEMP%\Data" with temp
                // "C:\Temp\" becomes "C:\Temp\Data".
                this.downloadRootFolder = this.downloadRootFolder.Contains("%temp") ? this.downloadRootFolder.Replace("%temp%", temp) : this.downloadRootFolder.Replace("%TEMP%", temp);
                this.Log.AddInfo("DownloadRootFolder: " + this.downloadRootFolder);
            }
            // All items go under "<root>\LiveUpdate\<item>", created if missing.
            this.liveUpdateFolder = string.Format(@"{0}\LiveUpdate", this.downloadRootFolder);
            if (Directory.Exists(this.liveUpdateFolder) != true)
                Directory.CreateDirectory(this.liveUpdateFolder);
            this.Log.AddInfo("LiveUpdateFolder: " + this.liveUpdateFolder);

            foreach (string item in this.updateItems)
            {
                if (Directory.Exists(string.Format(@"{0}\{1}", this.liveUpdateFolder, item)) == false)
                    Directory.CreateDirectory(string.Format(@"{0}\{1}", this.liveUpdateFolder, item));

                this.Log.AddInfo(String.Format("{0} folder: {1}", item, string.Format(@"{0}\{1}", this.liveUpdateFolder, item)));
                // Unknown item names still get a folder and a log line, but no download.
                switch (item.ToLower())
                {
                    case "ofc":
                        DownloadSilent(LiveUpdateItemType.OFC);
                        break;
                    case "wx":
                        DownloadSilent(LiveUpdateItemType.WX);
                        break;
                    case "met":
                        DownloadSilent(LiveUpdateItemType.MET);
                        break;
                    case "met2":
                        DownloadSilent(LiveUpdateItemType.MET2);
                        break;
                    case "nav":
                        DownloadSilent(LiveUpdateItemType.NAV);
                        break;
                }
            } 
        }
        private void DownloadSilent(LiveUpdateItemType itemType)
        {          
            // The main server address is prefixed directly, so it needs its trailing "/"; for NAV
            // and version "2_0_0", files come from "LiveUpdateFiles/2.0.0/NAV/" below it.
            string sourceServer = this.liveUpdateMainServer + "LiveUpdateFiles/" + $"{this.liveupdateVersion.Replace("_",".")}" + "/" + itemType.ToString() + "/";
            this.Log.AddInfo(String.Format("DownloadSilent from {0} To: {1}", sourceServer,this.liveUpdateFolder + "\\" + itemType.ToString()));
            try
            {
                Dictionary<string, string> responseData = null;
                try
                {
                    // The metadata request uses the raw underscore version, and the body is parsed
                    // as a JSON object of file name to SHA1 hash.
                    string apiURL = this.liveUpdateMainServer + "api/values/" + itemType.ToString() + "/" + this.liveupdateVersion;
                    var request = WebRequest.Create(apiURL);
                    using (var stream = request.GetResponse().GetResponseStream())
                    {
                        using (var reader = new StreamReader(stream))
                        {
                            responseData = JsonConvert.DeserializeObject<Dictionary<string, string>>(reader.ReadToEnd());
                        }
                    }
                }
                catch(Exception ex)
                {
                    // Without metadata nothing is done for this item.
                    this.Log.AddError(String.Format("Unable to download metadata from server: {0}", ex.Message));
                    return;
                }
                if (responseData != null)
                {
                    foreach (var responsekey in responseData.Keys)
                    {
                        string itemFolder = this.liveUpdateFolder + "\\" + itemType.ToString();
                        string destinationPath = itemFolder + "\\" + responsekey;
                        // Server names that resolve outside the item folder, e.g. "..\x.zip", are
                        // skipped.
                        if (!IsInsideFolder(itemFolder, destinationPath))
                        {
                            this.Log.AddError(String.Format("The file name {0} from the server is not valid.", responsekey));
                            continue;
                        }
                        String localHashValue = string.Empty;
                        try
                        {
                            // A missing local file yields an empty hash, so it counts as changed.
                            localHashValue = this.GetLocalSHA1HashValue(destinationPath);
                        }
                        catch (Exception ex)
                        {
                            this.Log.AddError(String.Format("Unable to get SHA1 hash value from {0}: {1}", destinationPath, ex.Message));
                        }
                        string hashValue = string.Empty;
                        hashValue = responseData[responsekey];                        
                        this.Log.AddInfo(String.Format("Server file {0} SHA1 hash key: {1}", responsekey, hashValue));
                        this.Log.AddInfo(String.Format("Local file {0} SHA1 hash key: {1}", responsekey, localHashValue));
                        // The comparison is ordinal; local hashes are uppercase hex without
                        // dashes, so only a server hash in that form matches an unchanged file.
                        if (hashValue != localHashValue)
                        {
                            try
                            {                                
                                string serverPath = sourceServer + responsekey;
                                using (var client = new WebClient())
                                {
                                    if (this.proxyInfo.UseProxy == true)
                                    {
                                        this.SetProxySettings(client);
                                    }
                                    // The file is written before its hash is checked; a mismatch
                                    // logs it as corrupt and skips unzipping, leaving the written
                                    // file in place.
                                    var data = client.DownloadData(serverPath);
                                    File.WriteAllBytes(destinationPath, data);
                                    localHashValue = this.GetLocalSHA1HashValue(destinationPath);
                                    if (localHashValue != hashValue)
                                    {
                                        this.Log.AddError(String.Format("The downloaded file {0} is corrupt.", responsekey));
                                        continue;
                                    }
                                }
                                this.Log.AddInfo(String.Format("File {0} downloaded", responsekey));
                            }
                            catch (Exception ex)
                            {
                                this.Log.AddError(String.Format("Failed to download the file {0}: {1}", sourceServer, ex.Message));
                                // A download failure ends processing for the whole item, skipping
                                // the remaining files and the NAV cleanup.
                                return;
                            }
                            try
                            {
                                // ExtractToDirectory fails on existing files, so the previous
                                // extraction folder is removed first.
                                if (Directory.Exists(this.liveUpdateFolder + "\\" + itemType.ToString() + "\\" + itemType.ToString()))
                                    Directory.Delete(this.liveUpdateFolder + "\\" + itemType.ToString() + "\\" + itemType.ToString(),true);
                                if (itemType == LiveUpdateItemType.NAV)
                                {
                                    // Each NAV zip gets its own folder named after the file
                                    // without its extension, uppercased; "Region1.zip" extracts
                                    // into "NAV\REGION1".
                                    string extractFolder = itemFolder + "\\" + responsekey.Substring(0, responsekey.LastIndexOf(".")).ToUpper();
                                    if (!IsInsideFolder(itemFolder, extractFolder))
                                        throw new IOException(String.Format("The folder {0} is not inside {1}.", extractFolder, itemFolder));
                                    if (Directory.Exists(extractFolder))
                                        Directory.Delete(extractFolder, true);
                                    ZipFile.ExtractToDirectory(destinationPath, extractFolder);
                                }
                                else
                                    ZipFile.ExtractToDirectory(destinationPath, this.liveUpdateFolder + "\\" + itemType.ToString() + "\\" + itemType.ToString());
                                this.Log.AddInfo(String.Format("Updated successfully"));
                            }
                            catch(Exception ex)
                            {
                                this.Log.AddError(String.Format("Unable to unzip file {0}: {1}", destinationPath, ex.Message));
                                // An unzip failure moves on to the next file.
                                continue;
                            }
                        }
                        else
                            this.Log.AddInfo(String.Format("Update not required for {0}", itemType.ToString()));
                    }
                    // Cleanup applies only to NAV, and only when the server listed at least one
                    // file.
                    if (itemType.Equals(LiveUpdateItemType.NAV) && responseData.Keys.Count > 0)
                    {
                        this.Log.AddInfo(String.Format("Cleanup old data for {0}", itemType.ToString()));
                        CleanupDownloadedData(itemType, responseData);
                    }
                } 
                else this.Log.AddError(String.Format("The metadata from server doens't contain metadata for {0} files", itemType));    
            }
            catch(WebException ex)
            {
                 // Only a not-found response is logged here.
                 if (((HttpWebResponse)ex.Response).StatusCode == HttpStatusCode.NotFound)
                {
                    this.Log.AddError(String.Format("This file {0} was not found on the server: {1}", itemType, this.liveUpdateMainServer));
                }     
            }
            catch (Exception ex)
            {
                this.Log.AddError("Unable to download " + itemType.ToString() + " files: " + ex.Message);                
            }
        }

        private void CleanupDownloadedData(LiveUpdateItemType itemType, Dictionary<string,string> responseData)
        {
            // Keeps only what the metadata names: for each ".zip" key both the file and a folder
            // named without ".ZIP", for other keys just the file. Keys "a.zip" and "b.txt" keep
            // folder "A" and files "A.ZIP" and "B.TXT", and everything else directly in the NAV
            // folder is deleted.
            string destFolder = this.liveUpdateFolder + "\\" + itemType.ToString();
            if (Directory.Exists(destFolder))
            {
                List<string> zipfiles = new List<string>();
                List<string> downloadedFiles = new List<string>();
                foreach(string fileName in responseData.Keys)
                {
                    string upperFilename = fileName.ToUpper();
                    if (upperFilename.EndsWith(".ZIP"))
                    {
                        zipfiles.Add(destFolder + "\\" + upperFilename.Replace(".ZIP",""));
                        downloadedFiles.Add(destFolder + "\\" + upperFilename);
                    }
                    else
                        downloadedFiles.Add(destFolder + "\\" + upperFilename);
                }
                List<string> directoriesToDelete = new List<string>();
                string[] directories = Directory.GetDirectories(destFolder);
                if (directories.Count() > 0)
                {
                    foreach(string directory in directories)
                    {
                        // Compared ignoring case because the kept names were uppercased.
                        if (!zipfiles.Contains(directory, StringComparer.CurrentCultureIgnoreCase))
                            directoriesToDelete.Add(directory);
                    }
                    this.DeleteDirectories(directoriesToDelete);
                }                
                List<string> filesToDelete = new List<string>();
                string[] files = Directory.GetFiles(destFolder);
                if (files.Count() > 0)
                {
                    foreach (string file in files)
                    {
                        if (!downloadedFiles.Contains(file,StringComparer.CurrentCultureIgnoreCase))
                            filesToDelete.Add(file);
                    } 
                    this.DeleteFiles(filesToDelete);
                } 
            }
        }
        /// <summary>
        /// Errors are swallowed, and the first failure stops the remaining deletions.
        /// </summary>
        private void DeleteDirectories(List<string> directoriesToDelete)
        {
            try
            {
                foreach (string directory in directoriesToDelete)
                {
                    if (Directory.Exists(directory))
                    {
                        Directory.Delete(directory, true);
                    }                        
                }
            }
            catch
            {}
        }

        /// <summary>
        /// Errors are swallowed, and the first failure stops the remaining deletions.
        /// </summary>
        private void DeleteFiles(List<string> filesToDelete)
        {
            try
            {
                foreach (string directory in filesToDelete)
                {
                    if (File.Exists(directory))
                    {
                        File.Delete(directory);
                    }
                }
            }
            catch
            { }
        }

        private static bool IsInsideFolder(string folder, string path)
        {
            // A trailing separator is appended so that "C:\A\NAV" does not count as lying inside
            // "C:\A\NA".
            string root = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            // GetFullPath resolves ".." segments before the prefix test, and the test ignores
            // case.
            return Path.GetFullPath(path).StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        private String GetLocalSHA1HashValue(string path)
        {
            var hashValue = string.Empty;
            // Returns an empty string for a missing file; otherwise the 40 hex digits of the SHA1
            // digest in uppercase, without dashes.
            if (File.Exists(path))
            {
                using (var sha1 = SHA1.Create())
                {
                    using (var stream = File.OpenRead(path))
                    {
                        hashValue = BitConverter.ToString(sha1.ComputeHash(stream)).Replace("-", "");
                    }
                }
            }
            return hashValue;
        }

        private void SetProxySettings(WebClient client)
        {
            // Uses the stored proxy user and password instead of the current Windows credentials.
            WebProxy proxy = new WebProxy
            {
                Address = new Uri(this.proxyInfo.ProxyAddress),
                Credentials = new NetworkCredential(this.proxyInfo.ProxyUser, this.proxyInfo.ProxyPassword),
                UseDefaultCredentials = false
            };
            client.Proxy = proxy;
        }

        public FMigrationLog Log
        {
            get 
            {
                // The log is built once and cached, so every caller shares one instance.
                if (this.errorLog == null)
                {
                    // The log always goes to "%TEMP%\SelnoTix\PPS8\MigrationTool\LiveUpdate.log" and
                    // is created on first use.
                    string path = Path.GetTempPath() + "SelnoTix" + "\\" + "PPS8" + "\\" + "MigrationTool" + "\\" + "LiveUpdate.log";
                    bool debugLog = true;
                    debugLog = true;
                    this.errorLog = new FMigrationLog(path, debugLog);
                }
                return this.errorLog; 
            }
            
        }
    }
}
