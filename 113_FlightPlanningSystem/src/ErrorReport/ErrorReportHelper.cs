/*
 * Gathers recent diagnostic data into a zip archive and hands it to an uploader as an error
 * report, and keeps a small marker file that records the application's shutdown state between
 * runs. SetPPS8ShutdownState writes the marker and LastPPS8ShutdownStateOK reads it back.
 * CreateErrorReportFileAndSendReport drives the report path: GetCommunicationsFolderInfo picks the
 * newest recent communications folder whose flight backup names a known user, CreateQZErrorDump
 * runs a batch file inside it, and CreateAndUploadErrorFile zips that folder with the log
 * directory, uploads it and deletes the temporary copy. Exceptions in the report path and in
 * SetPPS8ShutdownState are logged as critical errors rather than rethrown.
 */
using System;
using System.IO;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using ASConfiguration;
using System.Reflection;
using System.Diagnostics;
using System.Globalization;
using Ionic.Zip;
using Ionic.Zlib;
using FlightPlanningSystem.ViewModel;
using ASInterfaces.UserInterfaces;
using System.Collections.Generic;
using SelnoTix.Utility.MelneVo;
using System.Linq;

namespace FlightPlanningSystem.ErrorReport
{
    /// <summary>
    /// Kind of report being sent; GetErrorText turns it into the upload's error text, and only
    /// UnexpectedModuleClose narrows the folder search to the given user.
    /// </summary>
    public enum ErrorReportType
    {
         None,
        Manual,
        UnexpectedShutdown,
        UnexpectedModuleClose
    }

    public class ErrorReportHelper
    {
        /// <summary>
        /// Marker file name, placed in the user temp directory by GetLastPPS8ShutdownStateFileName.
        /// </summary>
        private const string LAST_PPS8_SHUTDOWN_STATE_FILENAME = "lastPPS8ShutdownState.txt";

        /// <summary>
        /// Subject attached to every upload request built in CreateAndUploadErrorFile.
        /// </summary>
        private const string ERROR_SUBJECT = "Error report from PPS8";

        /// <summary>
        /// The full path is rebuilt on each access from the current user temp directory, so it
        /// follows any change to that setting.
        /// </summary>
        private static string GetLastPPS8ShutdownStateFileName
        {
            get
            {
                return Path.Combine(EApplication.GenericInstance.ApplicationSettings.GetUserTempDir().Path, 
                                    LAST_PPS8_SHUTDOWN_STATE_FILENAME);
            }
        }

        /// <summary>
        /// Replaces the whole marker file with the given text; a write failure is only logged, so
        /// callers get no signal that the stored state is stale.
        /// </summary>
        public static void SetPPS8ShutdownState(string state)
        {
            try
            {
                File.WriteAllText(GetLastPPS8ShutdownStateFileName, state);
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).CriticalError("Error in SetPPS8ShutdownState", e);
            }
        }

        /// <summary>
        /// Only an existing but empty marker file counts as a bad shutdown; a missing file or any
        /// non-empty content returns true, so a first run with no file reports OK. Read errors are
        /// not caught here and reach the caller.
        /// </summary>
        public static bool LastPPS8ShutdownStateOK
        {
            get
            {
                var lastPPS8ShutdownStateFileName = GetLastPPS8ShutdownStateFileName;

                ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).InfoFormat("LastPPS8ShutdownStateOK - {0}", lastPPS8ShutdownStateFileName);

                if (File.Exists(lastPPS8ShutdownStateFileName))
                {
                    if (string.IsNullOrEmpty(File.ReadAllText(lastPPS8ShutdownStateFileName)))
                    {
                        return false;
                    }
                }

                return true;
            }
        }

        /// <summary>
        /// Entry point for sending a report. A failed QZ dump is logged but the upload still goes
        /// ahead, and CreateAndUploadErrorFile is called even when no communications folder was
        /// found, so the zip may then hold only the log files.
        /// </summary>
        public static void CreateErrorReportFileAndSendReport(IUser user, ErrorReportType reportType)
        {
            try
            {
                // Passing null disables the user filter, so Manual and UnexpectedShutdown reports
                // accept a folder belonging to any resolvable user.
                var communicationsFolderInfo = GetCommunicationsFolderInfo(reportType.Equals(ErrorReportType.UnexpectedModuleClose) ? user : null);

                if (communicationsFolderInfo != null)
                {
                    if (!CreateQZErrorDump(communicationsFolderInfo.Folder))
                    {
                        ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).CriticalError("Error preparing debug data - Could not create QZError dump");
                        // Don't return - we will still try to upload but this might be useless information
                    }
                }

                CreateAndUploadErrorFile(user, communicationsFolderInfo, reportType);
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).CriticalError("CreateErrorReportFileAndSendReport - Exception", e);
            }
        }

        /// <summary>
        /// Returns null when the temp communications folder is missing or has no subfolders, or
        /// when none of the examined subfolders can be tied to a matching user.
        /// </summary>
        private static CommunicationsFolderInfo GetCommunicationsFolderInfo(IUser user)
        {
            var ppsCommunicationsDirectory = new DirectoryInfo(EApplication.GenericInstance.ApplicationSettings.TempPPSCommunicationsFolder.Path);

            if (!ppsCommunicationsDirectory.Exists)
            {
                ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).CriticalError("Gathering and compressing data for debug purposes - Temp PPS Communications folder not found.");
                return null;
            }

            if (!ppsCommunicationsDirectory.GetDirectories().Any())
            {
                ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).CriticalError("Gathering and compressing data for debug purposes - Temp PPS Communications folder does not contain any sub-directories.");
                return null;
            }

            var communicationsFolderInfoList = new List<CommunicationsFolderInfo>();

            // Only the ten most recently created subfolders are examined, so an older folder
            // belonging to the user is never picked even if the newer ten all belong to others.
            foreach (var directory in ppsCommunicationsDirectory.GetDirectories().OrderByDescending(d => d.CreationTime).Take(10))
            {
                // Now look for the user file of this communications folder.
                // 1) find the GUID named folder and the sub folders
                // 2) get the flight path from the PPS Input backups folder
                // 3) get the user from the flight file (user is written in the flight file so we can simple check for that)
                var comFolderInfo = new CommunicationsFolderInfo() {
                                                                    User = GetUserFromGuidCommunicationsFolder(directory),
                                                                    Folder = directory};

                // Folders whose flight file cannot be found or whose account matches no installed
                // user are dropped, even when no user filter is applied.
                if (comFolderInfo.User != null)
                {
                    // Only collect error report data from curren user - requested by designers
                    if (user == null || (user != null && comFolderInfo.User.UserNameString.Equals(user.UserNameString)))
                    {
                        communicationsFolderInfoList.Add(comFolderInfo);
                    }
                }
            }

            return SelectCommFolder(communicationsFolderInfoList);
        }

        /// <summary>
        /// Returns the entry with the newest folder creation time, or null for a null or empty
        /// list; for example, folders created at 10:00 and 10:05 yield the 10:05 one.
        /// </summary>
        private static CommunicationsFolderInfo SelectCommFolder(IEnumerable<CommunicationsFolderInfo> communicationsFolderInfoList)
        {
            if (communicationsFolderInfoList == null || !communicationsFolderInfoList.Any())
            {
                return null;
            }

            var orderedCommFldList = communicationsFolderInfoList.OrderByDescending(fi => fi.Folder.CreationTime);

            return orderedCommFldList.First();
        }

        /// <summary>
        /// Walks guid folder, then "Input Data", then "PPS Input backups", and reads the first
        /// *.flt file found there; a missing level at any step yields null instead of an exception.
        /// </summary>
        private static IUser GetUserFromGuidCommunicationsFolder(DirectoryInfo guidDirectory)
        {
            if (guidDirectory == null)
            {
                return null;
            }

            // Get FLT File from PPS Input backups
            var inputDataSubDir = guidDirectory.GetDirectories("Input Data").FirstOrDefault();
            if (inputDataSubDir == null)
            {
                return null;
            }

            var backupFlightPathSubDir = inputDataSubDir.GetDirectories("PPS Input backups").FirstOrDefault();
            if (backupFlightPathSubDir == null)
            {
                return null;
            }

            var fltfile = backupFlightPathSubDir.GetFiles("*.flt").FirstOrDefault();
            if (fltfile == null)
            {
                return null;
            }

            return GetUserFromFLTFile(fltfile);
        }

        /// <summary>
        /// Takes the account name from the first line beginning with "CBUSER;" (prefix matched
        /// case-insensitively), for example "CBUSER;pilot1" gives "pilot1", then looks for a user
        /// with that account name.
        /// </summary>
        private static IUser GetUserFromFLTFile(FileInfo fltFile)
        {
            if (fltFile == null)
            {
                return null;
            }

            var fileText = File.ReadAllText(fltFile.FullName);
            var accountName = string.Empty;

            var reader = new StringReader(fileText);
            string line = reader.ReadLine();
            
            while (line != null)
            {
                if (line.StartsWith("CBUSER;", true, CultureInfo.InvariantCulture))
                {
                    accountName = line.Replace("CBUSER;", "");
                    break;
                }

                line = reader.ReadLine();
            }
            
            // CurrentUser first to speed up the search
            if (EApplication.GenericInstance.ApplicationSettings.CurrentUser.CurrentAccount.Name == accountName)
            {
                return EApplication.GenericInstance.ApplicationSettings.CurrentUser;
            }

            // The user was not the CurrentUser, search the other installed users
            return EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().FirstOrDefault(u => u.CurrentAccount.Name == accountName);
        }

        /// <summary>
        /// Produces a fresh QzOPENCopy folder in the PPSTempData subfolder by running
        /// qzOPENCopy.bat, and returns false when the subfolder or batch file is missing or no copy
        /// folder exists afterwards.
        /// </summary>
        private static bool CreateQZErrorDump(DirectoryInfo communicationsGuidFolder)
        {
            var ppsTempSubDir = communicationsGuidFolder.GetDirectories("PPSTempData").FirstOrDefault();

            if (ppsTempSubDir == null)
            {
                ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).CriticalError("An error occurred during qz dump generation - ppsTempSubDir is null");
                return false;
            }

            var qOpenCopyFolder = "QzOPENCopy";
            // Old copy folders are removed first so that the existence check after the batch run
            // proves the batch created a new one in this call.
            if (ppsTempSubDir.GetDirectories(qOpenCopyFolder).Any())
            {
                // Delete the QzOpenCopy folder
                var pathList = new List<string>();
                
                // Paths are gathered before deletion so no directory is removed while the
                // GetDirectories result is being iterated.
                foreach(var di in ppsTempSubDir.GetDirectories(qOpenCopyFolder))
                {
                    pathList.Add(di.FullName);
                }
                
                foreach (var path in pathList)
                {
                    System.IO.Directory.Delete(path, true);
                }
            }

            var qzCopyFile = ppsTempSubDir.GetFiles("qzOPENCopy.bat").FirstOrDefault();
            if (qzCopyFile == null)
            {
                ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).CriticalError("An error occurred during qz dump generation - qzCopyFile is null");
                return false;
            }

            // Shell execution lets the .bat file run through the system shell rather than being
            // started as an executable image.
            var process = new Process { StartInfo = { FileName = qzCopyFile.FullName, UseShellExecute = true } };
            process.Start();
            // Waits at most ten seconds; a batch still running after that is left running, and the
            // following check may then find no copy folder.
            process.WaitForExit(10000);

            // Check that it exist
            if (!ppsTempSubDir.GetDirectories(qOpenCopyFolder).Any())
            {
                ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).CriticalError("An error occurred during qz dump generation - QzOPENCopy directory not found in PPSTemp sub dir");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Builds the zip in a new temp subfolder named by a fresh GUID, adds the communications
        /// folder under the GUID name and the log directory under "Log files", then uploads it for
        /// the given user.
        /// </summary>
        private static void CreateAndUploadErrorFile(IUser user, CommunicationsFolderInfo communicationsFolderInfo, ErrorReportType reportType)
        {
            FileInfo errorZipFile = null;

            try
            {
                var folderGuid = Guid.NewGuid().ToString();
                // Resulting path has the form userTemp/guid/guid.zip, so deleting the zip's
                // directory afterwards removes only this report's files.
                var errorFilePath = Path.Combine(new ASDirectory(EApplication.GenericInstance.ApplicationSettings.GetUserTempDir(), 
                                                                               folderGuid, 
                                                                               true).Path, folderGuid + ".zip");

                using (ZipFile errorZipFileOut = new ZipFile())
                {
                    errorZipFileOut.CompressionLevel = CompressionLevel.Default;
                    
                    // Add the communications folder if it exists - it should containt all the debug data pps has recently produced and log data.
                    if (communicationsFolderInfo != null && communicationsFolderInfo.Folder != null && 
                        communicationsFolderInfo.Folder.Exists )
                    {
                        // The archive keeps whatever the folder holds at this point, including the
                        // QzOPENCopy folder made by CreateQZErrorDump when that step succeeded.
                        errorZipFileOut.AddDirectory(communicationsFolderInfo.Folder.FullName, folderGuid);
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(typeof (ErrorReportHelper)).CriticalError(
                            @"An error occurred during generation or upload of error report - guid communication folder is null or does not exist");
                    }

                    // Add the log directory if it exist
                    if (Directory.Exists(LogFileHelper.GetLogFilePath()))
                    {
                        errorZipFileOut.AddDirectory(LogFileHelper.GetLogFilePath(), "Log files");
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).CriticalError(@"An error occurred during generation or upload of error report - Log files does not exist");
                    }


                    errorZipFileOut.Save(errorFilePath);

                    // errorZipFile is assigned only after Save returns, and the finally block
                    // relies on it being set to find the folder to remove.
                    errorZipFile = new FileInfo(errorFilePath);
                }

                if (errorZipFile == null || !errorZipFile.Exists)
                {
                    ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).CriticalError(@"An error occurred during generation or upload of error report - errorZipFile is null");
                    return;
                }

                // A null user stops the upload after the zip has been built; the finally block
                // still removes the zip folder.
                if (user == null)
                {
                    ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).CriticalError(@"An error occurred during generation or upload of error report - user is null");
                    
                    return;
                }

                ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).InfoFormat("CreateAndUploadErrorFile - {0}", errorZipFile.FullName);

                // ProductVersion comes from MelneVoLocator.Helper and ErrorText from the report
                // type, while ProductName is the executing assembly's name.
                var errorFileRequest = new ErrorFileUploadRequest
                {
                    User = user,
                    FileName = errorZipFile.FullName,
                    ProductName = ApplicationTitleString,
                    MachineName = Environment.MachineName,
                    ProductVersion = MelneVoLocator.Helper.Version,
                    ErrorSubject = ERROR_SUBJECT,
                    ErrorText = GetErrorText(reportType)
                };

                ErrorFileUploader.Instance().UploadErrorFile(errorFileRequest);
            }
            catch (Exception e) 
            {
                // Any failure while zipping or uploading ends here and is only logged.
                ASLogManager.Instance.GetLogger(typeof(ErrorReportHelper)).CriticalError("Error during gathering and upload of error data. {0}", e);
            }
            finally
            {
                // Cleanup
                if (errorZipFile != null)
                {
                    // Runs on success, early return or exception alike, and deletes the whole GUID
                    // folder including the zip.
                    if (Directory.Exists(errorZipFile.DirectoryName))
                    {
                        Directory.Delete(errorZipFile.DirectoryName, true);
                    }
                }
            }
        }

        /// <summary>
        /// Name of the assembly containing this code, sent as the product name of the report.
        /// </summary>
        private static string ApplicationTitleString
        {
            get
            {
                return Assembly.GetExecutingAssembly().GetName().Name;
            }
        }

        /// <summary>
        /// Maps each report type to a fixed description; None, or any value outside the three
        /// listed cases, keeps "???".
        /// </summary>
        private static string GetErrorText(ErrorReportType reportType)
        {
           var errorText = "???";

            switch (reportType)
            {
                case ErrorReportType.Manual:                
                    errorText = "Error report uploaded manual from a PPS8 client";
                    break;
                case ErrorReportType.UnexpectedShutdown:                
                    errorText = "Unexpected shutdown - Error report uploaded from a PPS8 client";
                    break;
                case ErrorReportType.UnexpectedModuleClose:               
                    errorText = "Unexpected closing of module - Error report uploaded from a PPS8 client";
                    break;
            }
            return errorText;
        }


    }
}
