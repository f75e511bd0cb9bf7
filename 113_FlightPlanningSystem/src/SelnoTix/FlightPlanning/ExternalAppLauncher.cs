/*
 * Launches companion programs, manuals and help-center pages for the flight planning application,
 * and checks whether a named process is running. Each program launcher gets a directory from the
 * application settings, checks that the directory and then the executable exist, shows a message
 * box and returns if either is missing, and otherwise passes the full path and its directory to
 * Legacy.Programs. Help pages are built from a base address in the app settings plus a category
 * read from another settings key. Process detection scans every process by name and, when limited
 * to the current user, asks WMI for each match's owner and compares it with this session's domain
 * and user name.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Management;
using System.Windows;

namespace SelnoTix.FlightPlanning
{
    public class ExternalAppLauncher
    {
        private IUser m_user;
        private Dictionary<Guid, EFlightSpecification> m_EROPSSessions = new Dictionary<Guid, EFlightSpecification>();

        public ExternalAppLauncher()
        {
        }

        public ExternalAppLauncher(IUser user)
        {
            m_user = user;
        }

        public void StartDOSFlightLogEditor(IUser user)
        {
            // A null user means "use whoever the application settings hold as current", so callers
            // without a user in hand can pass null.
            if (user == null)
            {
                user = EApplication.GenericInstance.ApplicationSettings.GetCurrentUser();
            }

            SelnoTix.Legacy.Programs.StartFlightLogEditor(user);
        }

        public void StartDOSAircraftEditor(IUser user)
        {
            if (user == null)
            {
                user = EApplication.GenericInstance.ApplicationSettings.GetCurrentUser();
            }

            SelnoTix.Legacy.Programs.StartAircraftEditor(user);
        }

        /// <summary>
        /// Resolves the Manuals data directory, so manualFileName is only a file name relative to
        /// it. The manual directory is also passed as the working directory of the started program.
        /// </summary>
        private void StartManual(string manualFileName)
        {
            var manualDir = new DirectoryInfo(EApplication.GenericInstance.ApplicationSettings.GetProgramDataDir(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Manuals).Path);

            if (!manualDir.Exists)
            {
                MessageBox.Show(string.Format("The PPS Manual could not be opened. Reason: Directory {0} doesn't exist", manualDir.FullName));
                return;
            }

            var fileInfo = new FileInfo(Path.Combine(manualDir.FullName, manualFileName));

            if (!fileInfo.Exists)
            {
                MessageBox.Show(string.Format("The PPS Manual could not be opened. Reason: File {0} not found", fileInfo.FullName));
                return;
            }

            Legacy.Programs.StartProgram(fileInfo.FullName, manualDir.FullName);
        }

        /// <summary>
        /// With a null or empty category the bare base address is opened. Otherwise the category is
        /// appended after a slash, e.g. base "B" and category "Manuals" open "B/Manuals".
        /// </summary>
        private void ShowPPSHelpCenter(string categoryName)
        {
            var baseUrl = ConfigurationManager.AppSettings["PPSHelpCenterBaseAddress"];
            if (string.IsNullOrEmpty(categoryName))
            {
                Legacy.Programs.OpenInDefaultBrowser(baseUrl);
            }
            else
            {
                Legacy.Programs.OpenInDefaultBrowser($"{baseUrl}/{categoryName}");
            }
        }

        public void ShowPPSManuals()
        {
            // Each Show* method differs only in the settings key it reads. A missing key gives
            // null, which falls back to the help-center base page.
            var categoryName = ConfigurationManager.AppSettings["PPS8ManualCategory"];
            ShowPPSHelpCenter(categoryName);
        }

        public void ShowPPSTechFaq()
        {
            var categoryName = ConfigurationManager.AppSettings["PPS8Category"];
            ShowPPSHelpCenter(categoryName);
        }

        public void ShowPPSFlightPlanningFaq()
        {
            var categoryName = ConfigurationManager.AppSettings["FAQCategory"];
            ShowPPSHelpCenter(categoryName);
        }

        public void StartPPS8QuickReference()
        {
            throw new NotImplementedException("Document <PPS8 QuickReference.pdf> unknown!");
        }

        public void ShowCrewBriefingManuals()
        {
            var categoryName = ConfigurationManager.AppSettings["CrewBriefingManualCategory"];
            ShowPPSHelpCenter(categoryName);
        }

        public void ShowVideoTutorials()
        {
            var categoryName = ConfigurationManager.AppSettings["VideoTutorialsCategory"];
            ShowPPSHelpCenter(categoryName);
        }

        public void StartPPSSettingsManager()
        {
            // The executable name is fixed, and the directory comes from the SettingsManager entry
            // of the program-files settings.
            var directory = new DirectoryInfo(EApplication.GenericInstance.ApplicationSettings.GetProgramFilesDir(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSPrograms.SettingsManager).Path);

            if (!directory.Exists)
            {
                MessageBox.Show(string.Format("The PPS Settings Manager could not be opened. Reason: Directory {0} doesn't exist", directory.FullName));
                return;
            }

            var fileInfo = new FileInfo(Path.Combine(directory.FullName, "PPS8SettingsManager.exe"));
            if (!fileInfo.Exists)
            {
                MessageBox.Show(string.Format("The PPS Settings Manager could not be opened. Reason: File {0} not found", fileInfo.FullName));
                return;
            }

            Legacy.Programs.StartProgram(fileInfo.FullName, directory.FullName);
        }

        public void StartPPSWizard(string xmlConfigName)
        {
            // xmlConfigName is forwarded unchanged as the program's argument. The elevated variant
            // below makes the same checks and only swaps the final call for StartElevatedProgram.
            var directory = new DirectoryInfo(EApplication.GenericInstance.ApplicationSettings.GetProgramFilesDir(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSPrograms.Wizards).Path);

            if (!directory.Exists)
            {
                MessageBox.Show(string.Format("The PPS Settings Manager could not be opened. Reason: Directory {0} doesn't exist", directory.FullName));
                return;
            }

            var fileInfo = new FileInfo(Path.Combine(directory.FullName, "PPS8Wizards.exe"));
            if (!fileInfo.Exists)
            {
                MessageBox.Show(string.Format("The PPS Settings Manager could not be opened. Reason: File {0} not found", fileInfo.FullName));
                return;
            }

            Legacy.Programs.StartProgram(fileInfo.FullName, directory.FullName, xmlConfigName);
        }

        public void StartElevatedPPSWizards(string xmlConfigName)
        {
            var directory = new DirectoryInfo(EApplication.GenericInstance.ApplicationSettings.GetProgramFilesDir(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSPrograms.Wizards).Path);

            if (!directory.Exists)
            {
                MessageBox.Show(string.Format("The PPS Settings Manager could not be opened. Reason: Directory {0} doesn't exist", directory.FullName));
                return;
            }

            var fileInfo = new FileInfo(Path.Combine(directory.FullName, "PPS8Wizards.exe"));
            if (!fileInfo.Exists)
            {
                MessageBox.Show(string.Format("The PPS Settings Manager could not be opened. Reason: File {0} not found", fileInfo.FullName));
                return;
            }

            Legacy.Programs.StartElevatedProgram(fileInfo.FullName, directory.FullName, xmlConfigName);
        }

        public void StartPPSTray()
        {
            // The tray executable lives in the PPS8 program-files directory rather than a
            // directory of its own.
            var directory = new DirectoryInfo(EApplication.GenericInstance.ApplicationSettings.GetProgramFilesDir(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSPrograms.PPS8).Path);

            if (!directory.Exists)
            {
                MessageBox.Show(string.Format("The PPS Tray program could not be opened. Reason: Directory {0} doesn't exist", directory.FullName));
                return;
            }

            var fileInfo = new FileInfo(Path.Combine(directory.FullName, "PPS32Tray.exe"));
            if (!fileInfo.Exists)
            {
                MessageBox.Show(string.Format("The PPS Tray program could not be opened. Reason: File {0} not found", fileInfo.FullName));
                return;
            }

            Legacy.Programs.StartProgram(fileInfo.FullName, directory.FullName);
        }

        public bool IsPPSTrayRunning()
        {
            // ProcessName carries no ".exe" extension, so the bare name is passed. Case does not
            // matter because IsProcessRunning compares upper-cased names.
            return IsProcessRunning("PPS32TRAY");
        }

        public bool IsProcessRunning(string processName, bool onlyCurrentUserProcesses = true)
        {
            // Returns on the first process that matches. With onlyCurrentUserProcesses set, a
            // process of the same name owned by someone else is skipped and the scan continues.
            Process[] processes = Process.GetProcesses();
            foreach (var p in processes)
            {
                if (p.ProcessName.ToUpperInvariant() == processName.ToUpperInvariant())
                {
                    if (!onlyCurrentUserProcesses)
                        return true;

                    // Runs one WMI query for each process whose name matches. An owner that cannot
                    // be read comes back as an empty string, so that process never counts as the
                    // current user's.
                    var processUser = GetProcessOwner(p.Id);
                    var currentUser = Environment.UserDomainName + "\\" + Environment.UserName;
                    if (processUser == currentUser)
                        return true;
                }
            }

            return false;
        }

        public string GetProcessOwner(int processId)
        {
            var returnedValue = string.Empty;
            try
            {
                // processId is an int, so the concatenated query holds only digits after
                // "ProcessID = ".
                var query = "Select * From Win32_Process Where ProcessID = " + processId;
                using (var searcher = new ManagementObjectSearcher(query))
                using (var results = searcher.Get())
                foreach (ManagementObject managementObject in results)
                {
                    // Win32_Process.GetOwner writes its out parameters back into this array: index
                    // 0 receives the user name and index 1 the domain.
                    var oArgs = new string[] { string.Empty, string.Empty };
                    var returnValue = Convert.ToInt32(managementObject.InvokeMethod("GetOwner", oArgs));
                    // A return value of 0 means GetOwner succeeded. Any other code leaves the
                    // array unusable, and the loop moves on.
                    if (returnValue == 0)
                    {
                        // Joined as domain, backslash, user, e.g. domain "CORP" and user "pilot"
                        // give "CORP\pilot".
                        return oArgs[1] + "\\" + oArgs[0];
                    }
                }
            }
            catch (Exception) { }
            // Reached when WMI finds no process with that id, when GetOwner fails, or when any
            // exception was swallowed above. In each case the result is an empty string.
            return returnedValue;
        }
    }
}
