/*
 * Deletes each user's expired temporary directories and files on a one-minute timer. The timer's
 * Elapsed handler starts a BackgroundWorker unless a pass is still running, so passes never
 * overlap. The worker first removes expired GUID-named directories under the communications
 * folder, then gathers old .FLT files, temporary and flight-plan PDFs and performance-report .TXT
 * files into one list and deletes them together. A file or directory is expired when its UTC
 * creation time plus its minutes to live is before the current UTC time. CreateInstance keeps one
 * cleaner per user name, and Dispose releases the timer and the worker.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Legacy;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.WelnoRex;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Timers;

namespace FlightPlanningSystem
{
    public class TempFileCleaner :IDisposable
    {
        #region Fields
        /// <summary>
        /// Timer period in milliseconds, so 60000 ms gives one scan per minute.
        /// </summary>
        private const int CHECK_INTERVAL = 60000;//1Minute

        /// <summary>
        /// Keyed by UserNameString and created lazily by the first CreateInstance call.
        /// </summary>
        private static Dictionary<string, TempFileCleaner> listOfInstance;

        private BackgroundWorker m_FileCleanerBackgroundWorker;
        private Timer m_FileCleanerTimer;
        private IUserSettings m_UserSettings;
        private IUser m_User;
        private int MINUTES_TO_LIVE = 400;//NOTE: BS-245 - Increases the life of Client file directories to 400 minutes (6.67 hours)
        private int MINUTES_TO_LIVE_PERFORMANCE_REPORT = 4320;// Keep for 3 days (72 hours X 60 min = 4320 minutes)
        #endregion

        internal TempFileCleaner(IUser user)
        {

           
            m_User = user;
            // Settings are captured once here and later supply the per-user PDF folder on every
            // pass.
            m_UserSettings = EApplication.UserInstance(m_User).UserSettings;
            m_FileCleanerBackgroundWorker = new BackgroundWorker();
            m_FileCleanerBackgroundWorker.DoWork += new DoWorkEventHandler(m_FileCleanerBackgroundWorker_DoWork);


            m_FileCleanerTimer = new Timer();
            m_FileCleanerTimer.Interval = CHECK_INTERVAL;
            m_FileCleanerTimer.Elapsed += new ElapsedEventHandler(m_FileCleanerTimer_Elapsed);
            // Enabling starts the timer, so the first cleanup runs about one minute after
            // construction, not at once.
            m_FileCleanerTimer.Enabled = true;
        }


        /// <summary>
        /// A second call with the same user name returns the first cleaner, even for a different
        /// IUser object, so each name gets a single timer; a null user throws when UserNameString
        /// is read.
        /// </summary>
        public static TempFileCleaner CreateInstance(IUser user)
        {
        #pragma warning disable CA1062 // Validate arguments of public methods
            if (listOfInstance == null)
        #pragma warning restore CA1062 // Validate arguments of public methods
            {
                listOfInstance = new Dictionary<string, TempFileCleaner>();
            }
 
            string key = user.UserNameString;
            if (!listOfInstance.ContainsKey(key))
            {
                TempFileCleaner temp = new TempFileCleaner(user);
                listOfInstance.Add(key,temp);
            }

            return listOfInstance[key];
        }


        private void m_FileCleanerTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            // Elapsed is raised on a pool thread; RunWorkerAsync throws InvalidOperationException
            // while the worker is busy, so a tick during a long pass is simply skipped.
            if (m_FileCleanerBackgroundWorker.IsBusy)
            {
                return;
            }    

            m_FileCleanerBackgroundWorker.RunWorkerAsync();
        }


        private SelnoTix.Utility.ASIoUtility.ASDirectory GetPPSCommunicationDir()
        {
            return EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder;
        }

        private SelnoTix.Utility.ASIoUtility.ASDirectory GetUserTempPDFsDir()
        {
            return EApplication.GenericInstance.ApplicationSettings.UserTempPDFsDir;
        }

        private void m_FileCleanerBackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // Any exception from a settings or path lookup ends this pass without deleting the
            // collected files; the next tick starts over.
            try
            {
                //Delete communication folders
                ASDirectory dir = GetPPSCommunicationDir();
                // Expired directories are deleted before the file scans, so files inside them are
                // not listed again.
                List<string> directories = getDirectoriesToDelete(dir.Path, true, MINUTES_TO_LIVE);
                deleteDirectories(directories);

                //Delete FlightPlan files created
                List<FileInfo> listOfFileInfo = getFilesToDelete(dir.Path, "FLT", true, MINUTES_TO_LIVE);

                ASDirectory userTempPDFsDir = GetUserTempPDFsDir();

                List<FileInfo> listOfPDFFilesInfo = getFilesToDelete(userTempPDFsDir.Path, "PDF", true, MINUTES_TO_LIVE);
                listOfFileInfo.AddRange(listOfPDFFilesInfo);

                //get the destination folder to save pdf for all flightplans
                ASDirectory PDFFilesDir = m_UserSettings.GetPDFFilesDir();
                List<FileInfo> listOfAllFPLPDFFilesInfo = getFilesToDelete(PDFFilesDir.Path, "PDF", true, MINUTES_TO_LIVE);
                listOfFileInfo.AddRange(listOfAllFPLPDFFilesInfo);

                //get the txt files of the performance reports
                string performanceReportPath = PerformanceReportLogger.GetPerformanceReportDir;
                // Non-recursive with its own 4320-minute limit, so only report files directly in
                // that folder are removed.
                List<FileInfo> listOfOldTxtFPLFilesInfo = getFilesToDelete(performanceReportPath, "TXT", false, MINUTES_TO_LIVE_PERFORMANCE_REPORT);
                listOfFileInfo.AddRange(listOfOldTxtFPLFilesInfo);
                // All files are collected first and deleted in one go; a failing delete skips only
                // that file for this pass.
                deleteFiles(listOfFileInfo);           
            } catch{} 
        }

        /// <summary>
        /// Returns full paths of expired directories whose names look like GUIDs. A directory whose
        /// name parses as a GUID, or does so after its last 21 characters are dropped, is never
        /// descended into: it is listed if old enough, otherwise left alone. Other directories are
        /// searched when recursive is true. Example: a 36-character GUID plus a 21-character suffix
        /// gives a 57-character name, and Substring(0, 36) recovers the GUID.
        /// </summary>
        private List<string> getDirectoriesToDelete(string baseDirPath, bool recursive, int minutesToLive)
        {
            List<string> resultList = new List<string>();

            // An access or path error ends the scan of this level and returns what was already
            // collected.
            try
            {
                DirectoryInfo di = new DirectoryInfo(baseDirPath);
                if (di.Exists)
                {
                    foreach (DirectoryInfo innerDi in di.GetDirectories())
                    {                       
                        Guid tempGuid;
                        string baseGuidName = "";
                        // Names of 21 characters or fewer leave baseGuidName empty, which never
                        // parses as a GUID.
                        if (innerDi.Name.Length > 21)
                        {
                            baseGuidName = innerDi.Name.Substring(0, (innerDi.Name.Length - 21));
                        }

                        if (Guid.TryParse(innerDi.Name, out tempGuid))
                        {
                            if (dateTooOld(innerDi.CreationTimeUtc, minutesToLive))
                            {
                                resultList.Add(innerDi.FullName);
                            }
                        }
                        else if (Guid.TryParse(baseGuidName, out tempGuid))
                        {
                            if (dateTooOld(innerDi.CreationTimeUtc, minutesToLive))
                            {
                                resultList.Add(innerDi.FullName);
                            }
                        }
                        else
                        {
                            if (recursive)
                            {
                                resultList.AddRange(getDirectoriesToDelete(innerDi.FullName, true, minutesToLive));
                            }
                        }
                    }
                }
            }
            catch {}

            return resultList;
        }

        /// <summary>
        /// Each delete has its own try, so one locked directory does not stop the rest; Delete with
        /// true removes all contents.
        /// </summary>
        private void deleteDirectories(List<string> directoriesToDelete)
        {
            try
            {
                foreach (string path in directoriesToDelete)
                {
                    if (Directory.Exists(path))
                    {
                        try { Directory.Delete(path, true); } catch {}
                    }
                }
            } catch{}
        }

        /// <summary>
        /// Returns files under baseDirPath with the given extension that are older than
        /// minutesToLive. The extension is trimmed, given a leading dot and compared in upper case,
        /// so "FLT" becomes ".FLT" and matches "plan.flt". A null or empty fileType returns an
        /// empty list.
        /// </summary>
        private List<FileInfo> getFilesToDelete(string baseDirPath, string fileType,
            bool recursive, int minutesToLive)
        {
            List<FileInfo> resultList = new List<FileInfo>();

            if (!string.IsNullOrEmpty(fileType))
            {
                string realFileType = fileType.Trim();
                if (!realFileType.StartsWith("."))
                {
                    realFileType = "." + realFileType;
                }


                try
                {
                    DirectoryInfo di = new DirectoryInfo(baseDirPath);
                    if (di.Exists)
                    {
                        foreach (FileInfo fi in di.GetFiles())
                        {
                            // Extension covers only the last dot, so "plan.flt.bak" yields ".bak"
                            // and is skipped.
                            if (fi.Extension.ToUpper() == realFileType.ToUpper())
                            {
                                if (dateTooOld(fi.CreationTimeUtc, minutesToLive))
                                {
                                    resultList.Add(fi);
                                }
                            }
                        }

                        if (recursive)
                        {
                            foreach (DirectoryInfo innerDi in di.GetDirectories())
                            {
                                // Passes the already dotted type, so the dot is not added twice;
                                // an error inside a subfolder is caught in that call and its
                                // siblings are still scanned.
                                resultList.AddRange(getFilesToDelete(innerDi.FullName, realFileType, true, minutesToLive));
                            }
                        }
                    }
                }
                catch {}
            }

            return resultList;
        }

        private void deleteFiles(List<FileInfo> filesToDelete)
        {

           
            try
            {
                foreach (FileInfo fi in filesToDelete)
                {
                    if (fi.Exists)
                    {
                        // A file that cannot be deleted, such as a read-only one, is skipped and
                        // considered again on the next pass.
                        try { fi.Delete(); } catch {}
                    }
                }
            }catch{}
        }

        /// <summary>
        /// Strictly later than the limit counts as too old. Example: created at 10:00 UTC with 400
        /// minutes gives 16:40, so the entry is expired from just after 16:40; at exactly 16:40 it
        /// is kept.
        /// </summary>
        private bool dateTooOld(DateTime dateTime, int minutesToLive)
        {
            bool aTooOld = false;
            if (dateTime.AddMinutes(minutesToLive) < DateTime.UtcNow)
            {
                aTooOld = true;
            }

            return aTooOld;
        }

        /// <summary>
        /// Disposing the worker does not wait for a pass it has already started.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_FileCleanerBackgroundWorker?.Dispose();
                m_FileCleanerTimer?.Dispose();
            }
        }
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
