/*
 * Keeps a process-wide registry of perspectives grouped by lower-cased application name, plus
 * per-user perspective states stored as files in the user's data folder under
 * PerspectiveStates\<application>\<name>_state.xml. Saving writes only the file. Reads go through
 * ReadPerspectiveStates, which rescans that folder and rebuilds the in-memory states from the
 * files it finds, using each file's write time as LastModified. A version file in
 * PerspectiveStates holds one line per application. When that file is missing, or its line for an
 * application differs from the configured version, the application's state folder is deleted
 * before loading. Perspectives must be registered before their states can be found, since files
 * are matched only against registered names.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.UIInfrastructure.Perspectives;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Windows;

namespace SelnoTix.UIInfrastructure.Perspectives
{
    public class ASPerspectiveManager
    {
        /// <summary>
        /// Prefix of both the configuration keys and the version-file lines; a full line reads
        /// prefix, application name, a space, then the version.
        /// </summary>
        private const string PERSPECTIVE_STATE_VERSION = "PerspectiveStateVersion_";
        private const string PERSPECTIVE_STATE_FILE_NAME_TEMPLATE = "{0}_state.xml";
        private const string PERSPECTIVE_STATE_FOLDER_NAME = "PerspectiveStates";
        /// <summary>
        /// Version file kept directly in PerspectiveStates and shared by all applications of the
        /// user.
        /// </summary>
        private const string PERSPECTIVE_VERSION_FILE_NAME = "pps8.ver";
        ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(ASPerspectiveManager));

        /// <summary>
        /// Single shared instance, built eagerly on first use of the class.
        /// </summary>
        private static ASPerspectiveManager m_instance = new ASPerspectiveManager();

        /// <summary>
        /// User, then perspective, then state; ReadPerspectiveStates rebuilds this from disk.
        /// </summary>
        private Dictionary<IUser, Dictionary<ASPerspective, ASPerspectiveState>> m_perspectiveStates;
        /// <summary>
        /// Lower-cased application name mapped to its perspectives in registration order; that
        /// order settles ties in GetPreferedPerspective and picks its final fallback.
        /// </summary>
        private Dictionary<string, List<ASPerspective>> m_perspectives;

        protected ASPerspectiveManager()
        {
            m_perspectives = new Dictionary<string, List<ASPerspective>>();
            m_perspectiveStates = new Dictionary<IUser, Dictionary<ASPerspective, ASPerspectiveState>>();
        }

        public static ASPerspectiveManager Instance
        {
            get
            {
                return m_instance;
            }
        }

        /// <summary>
        /// Throws KeyNotFoundException unless some perspective was registered for applicationName.
        /// Among the loaded states of this application's perspectives, the one with the latest file
        /// write time wins; returns null when none of them has a state file.
        /// </summary>
        public ASPerspective GetLastUsedPerspective(string applicationName, IUser user)
        {
            ReadPerspectiveStates(applicationName, user);
            var perspecives = m_perspectives[applicationName.ToLower()];
            List<ASPerspectiveState> overalStates = new List<ASPerspectiveState>();

            foreach (ASPerspective p in perspecives)
            {
                if (m_perspectiveStates[user].ContainsKey(p))
                {
                    overalStates.Add(m_perspectiveStates[user][p]);
                }
            }

            if (overalStates.Count > 0)
            {
                // OrderBy is stable, so after Reverse the later-registered perspective wins a tie
                // in LastModified.
                var lastUsedState = overalStates.OrderBy(p => p.LastModified).Reverse().First();
                return lastUsedState.Parrent;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// The application lookup ignores case, but the perspective name must match exactly.
        /// </summary>
        public ASPerspective GetPerspective(string ApplicationName, string PerspectiveName)
        {
            return GetPerspectives(ApplicationName.ToLower()).Where(p => p.Name == PerspectiveName).FirstOrDefault(); ;
        }

        /// <summary>
        /// Only ASScreenSizeDepedentPerspective entries take part in sizing; plain perspectives are
        /// reached only through the final fallback, which returns the first registered perspective.
        /// </summary>
        public ASPerspective GetPreferedPerspective(string ApplicationModuleName, double screenWidth, double screenHeight)
        {
            var tempPerspectives = GetPerspectives(ApplicationModuleName);

            var acceptableSizedPerspectives = new List<ASScreenSizeDepedentPerspective>();
            var acceptableApsect = new List<ASScreenSizeDepedentPerspective>();
            // A height of zero makes the aspect infinite or NaN, so no perspective passes the 0.2
            // test and the choice falls to the nearest design size.
            double screenAspect = screenWidth / screenHeight;

            foreach (var p in tempPerspectives)
            {
                if (p is ASScreenSizeDepedentPerspective)
                {
                    ASScreenSizeDepedentPerspective sizeDepperspective = (ASScreenSizeDepedentPerspective)p;

                    // An exact design size returns at once, taking the first such perspective in
                    // registration order.
                    if (sizeDepperspective.DesignWidth == screenWidth && sizeDepperspective.DesignHeight == screenHeight)
                    {
                        return p;
                    }

                    if (Math.Abs(sizeDepperspective.AspectRatio - screenAspect) < 0.2)
                    {
                        acceptableSizedPerspectives.Add(sizeDepperspective);
                    }
                    acceptableApsect.Add(sizeDepperspective);
                }
            }

            // Nearest means the smallest summed width and height difference. Example on a
            // 1920x1080 screen: 1600x900 scores 320+180=500 and 1280x1024 scores 640+56=696, so
            // 1600x900 wins if both passed the aspect test.
            var acc = acceptableSizedPerspectives.OrderBy(c => Math.Abs(screenWidth - c.DesignWidth) + Math.Abs(screenHeight - c.DesignHeight)).FirstOrDefault();

            if (acc != null)
            {
                return acc;
            }

            // Without any aspect match, the nearest size-dependent perspective of any aspect is
            // taken.
            ASScreenSizeDepedentPerspective retVal = acceptableApsect.OrderBy(c => Math.Abs(screenWidth - c.DesignWidth) + Math.Abs(screenHeight - c.DesignHeight)).FirstOrDefault();

            if (retVal != null)
            {
                return retVal;
            }

            if (tempPerspectives.Count() > 0)
            {
                return tempPerspectives.First();
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Returns the registry's own list when found, not a copy; an unknown name gets a new empty
        /// list.
        /// </summary>
        public IEnumerable<ASPerspective> GetPerspectives(string ApplicationModuleName)
        {
            if (m_perspectives.ContainsKey(ApplicationModuleName.ToLower()))
            {
                return m_perspectives[ApplicationModuleName.ToLower()];
            }
            return new List<ASPerspective>();
        }

        /// <summary>
        /// Names must be unique within one application and are compared case-sensitively, so a
        /// repeated name throws Exception. Application names that differ only in case share one
        /// list.
        /// </summary>
        public void RegisterPerspective(ASPerspective perspective)
        {
            if (perspective == null)
                throw new ArgumentNullException("perspective");

            string appName = perspective.ApplicationModuleName.ToLower();

            if (string.IsNullOrEmpty(appName))
                throw new ArgumentException("Perspective must have valid application/module name!");

            if (!m_perspectives.ContainsKey(appName))
                m_perspectives.Add(appName, new List<ASPerspective>());

            if (m_perspectives[appName].Where(p => p.Name.Equals(perspective.Name)).Count() > 0)
                throw new Exception("Perspective with same name already registered");

            m_perspectives[appName].Add(perspective);
        }

        private bool ShouldSavePerspectiveState()
        {
            // A missing or empty value, or "true" in any case, enables saving; any other value,
            // such as "false" or "yes", disables it.
            string s = ConfigurationManager.AppSettings["SavePerspectiveState"];

            if (string.IsNullOrEmpty(s) || s.Equals("true", StringComparison.CurrentCultureIgnoreCase))
                return true;
            else
                return false;
        }

        /// <summary>
        /// Every call rescans the state folder first, so a file written since the last call is
        /// found. Returns null when saving is disabled or no file exists for this perspective.
        /// </summary>
        public ASPerspectiveState GetPerspectiveState(IUser user, ASPerspective perspective)
        {
            if (ShouldSavePerspectiveState())
            {
                ReadPerspectiveStates(perspective.ApplicationModuleName, user);
                if (m_perspectiveStates.ContainsKey(user) && m_perspectiveStates[user].ContainsKey(perspective))
                {
                    return m_perspectiveStates[user][perspective];
                }
            }
            return null;
        }

        /// <summary>
        /// Acts only on states already loaded. The file is removed before the entry, so a failing
        /// delete leaves the entry in place; FileInfo.Delete raises no error when the file is
        /// already gone.
        /// </summary>
        public void RemoveUserState(IUser user, ASPerspective perspective)
        {
            if (m_perspectiveStates.ContainsKey(user) && m_perspectiveStates[user].ContainsKey(perspective))
            {
                ASPerspectiveContent content = m_perspectiveStates[user][perspective].Content;
                deleteUserPerspectiveContent(content);
                m_perspectiveStates[user].Remove(perspective);
            }
        }

        /// <summary>
        /// Only IOException is caught here, which includes DirectoryNotFoundException when the
        /// user's folder is absent.
        /// </summary>
        public void RemoveAllUserState(IUser user)
        {
            if (m_perspectiveStates.ContainsKey(user))
            {
                m_perspectiveStates[user].Clear();
            }

            try
            {
                DeleteAllPerspectiveData(user);
            }
            catch (System.IO.IOException ex)
            {
                s_Log.Warning("Error while trying to delete user state", ex);
            }
        }

        /// <summary>
        /// Writes the content to &lt;user
        /// data&gt;\PerspectiveStates\&lt;ApplicationModuleName&gt;\&lt;Name&gt;_state.xml and
        /// drops the in-memory entry, so the next read reloads it from that file with the file's
        /// write time. For example, application Map with perspective Default gives
        /// Map\Default_state.xml. The version file is not touched here.
        /// </summary>
        public void SavePerspectiveState(ASPerspective parrent, string content, IUser user)
        {
            if (m_perspectiveStates.ContainsKey(user))
            {
                if (m_perspectiveStates[user].ContainsKey(parrent))
                {
                    m_perspectiveStates[user].Remove(parrent);
                }
            }
            else
            {
                m_perspectiveStates.Add(user, new Dictionary<ASPerspective, ASPerspectiveState>());
            }

            ASPerspectiveState state = new ASPerspectiveState();
            state.User = user;
            state.Parrent = parrent;

            // Files are named after the perspective.
            string externalLocation = (string)ASConfiguration.EApplication.UserInstance(user).UserSettings.GetUserDataDir(PPSDataType.Default).Path + @"\" + PERSPECTIVE_STATE_FOLDER_NAME + @"\" + parrent.ApplicationModuleName + @"\";
            string externalFile = string.Format(PERSPECTIVE_STATE_FILE_NAME_TEMPLATE, parrent.Name);

            createFolderIfNotExists(externalLocation);
            WriteExternalPerspectiveFile(externalLocation + externalFile, content);
        }

        /// <summary>
        /// Builds the expected version line, keeping the name's case, so Map and map match
        /// different lines of the version file. Example: the setting PerspectiveStateVersion_Map =
        /// 2 gives "PerspectiveStateVersion_Map 2"; without the setting the line is
        /// "PerspectiveStateVersion_Map 1.0".
        /// </summary>
        private string GetCurrentVersion(string applicationName)
        {
            string currentStateVersion = ConfigurationManager.AppSettings[string.Format(PERSPECTIVE_STATE_VERSION + applicationName)];
            return string.Format("{0}{1} {2}", PERSPECTIVE_STATE_VERSION, applicationName, !string.IsNullOrEmpty(currentStateVersion) ? currentStateVersion : "1.0");
        }

        /// <summary>
        /// Returns the whole matching line or null. The line must start with this module's key
        /// followed by a space.
        /// </summary>
        private string ReadStateVersion(string applicationName, string stateVersionFile)
        {
            string stateVersion = null;
            string[] settings = File.ReadAllLines(stateVersionFile);
            if (settings.Count() > 0)
            {
                foreach (string setting in settings)
                {
                    // The trailing space keeps key Map from matching a line for MapView.
                    if (!string.IsNullOrEmpty(setting) && setting.StartsWith(PERSPECTIVE_STATE_VERSION + applicationName + " "))
                    {
                        stateVersion = setting;
                        break;
                    }
                }
            }
            return stateVersion;
        }

        /// <summary>
        /// Rewrites the version file with this application's current line first, followed by the
        /// other non-empty lines that contain an underscore. This application's old line and any
        /// line without an underscore are dropped.
        /// </summary>
        private void WriteCurrentVersion(string applicationName, IUser user)
        {
            var currentStateVersions = new List<string>();
            currentStateVersions.Add(GetCurrentVersion(applicationName));
            DirectoryInfo externalFolder = GetPerspectiveDirectory(user);

            if (!externalFolder.Exists)
            {
                externalFolder.Create();
            }

            FileInfo externalFile = externalFolder.GetFiles().SingleOrDefault(f => f.Name == PERSPECTIVE_VERSION_FILE_NAME);
            if (externalFile != null && externalFile.Exists)
            {
                string[] settings = File.ReadAllLines(externalFile.FullName);
                if (settings.Count() > 0)
                {
                    foreach (string setting in settings)
                    {
                        if (!string.IsNullOrEmpty(setting) && setting.Contains("_") && !setting.StartsWith(PERSPECTIVE_STATE_VERSION + applicationName + " "))
                        {
                            currentStateVersions.Add(setting);
                        }
                    }
                }
            }
            File.WriteAllLines(Path.Combine(externalFolder.FullName, PERSPECTIVE_VERSION_FILE_NAME), currentStateVersions.ToArray());
        }

        private void ReadPerspectiveStates(string applicationName, IUser user)
        {
            // The user entry is created before any disk access, so callers can index it even when
            // IO fails later.
            if (!m_perspectiveStates.ContainsKey(user))
            {
                m_perspectiveStates.Add(user, new Dictionary<ASPerspective, ASPerspectiveState>());
            }

            try
            {
                DirectoryInfo externalFolder = GetPerspectiveDirectory(user);

                if (!externalFolder.Exists)
                {
                    externalFolder.Create();
                }

                FileInfo externalFile = externalFolder.GetFiles().SingleOrDefault(f => f.Name == PERSPECTIVE_VERSION_FILE_NAME);
                Boolean deleteCurrentStateVersion = false;
                if (externalFile != null && externalFile.Exists)
                {
                    string stateVersion = ReadStateVersion(applicationName, externalFile.FullName);
                    if (string.IsNullOrEmpty(stateVersion))
                    {
                        WriteCurrentVersion(applicationName, user);
                        stateVersion = ReadStateVersion(applicationName, externalFile.FullName);
                    }

                    // An existing file lacking this application's line gets the current line added
                    // above, so the reread matches and nothing is deleted.
                    if (GetCurrentVersion(applicationName) == stateVersion)
                    {
                        deleteCurrentStateVersion = true;
                    }
                }

                // Reached when the version file is absent or its line differs from the configured
                // one. The application's state folder is removed, its loaded states are dropped,
                // and the current version is recorded.
                if (!deleteCurrentStateVersion)
                {
                    try
                    {
                        // A missing folder throws DirectoryNotFoundException, which is an
                        // IOException, so it is only logged.
                        DeletePerspectiveData(user, applicationName);
                    }
                    catch (System.IO.IOException ex)
                    {
                        s_Log.Warning("IOException during delete of perspective version file", ex);
                    }
                    if (m_perspectives.ContainsKey(applicationName.ToLower()))
                    {
                        foreach (ASPerspective p in m_perspectives[applicationName.ToLower()])
                            m_perspectiveStates[user].Remove(p);
                    }
                    WriteCurrentVersion(applicationName, user);
                }

                // Loads the folder of every registered application, not only applicationName's.
                // Folders of unregistered applications, and files not named after a registered
                // perspective, are skipped.
                foreach (DirectoryInfo appFolder in externalFolder.GetDirectories())
                {

                    string folderName = appFolder.Name;

                    if (m_perspectives.ContainsKey(folderName.ToLower()))
                    {
                        try
                        {
                            FileInfo[] perspectiveFiles = appFolder.GetFiles();

                            foreach (ASPerspective perspective in m_perspectives[folderName.ToLower()])
                            {
                                // Takes the file whose name is exactly the perspective's state
                                // file name.
                                FileInfo matchingFile = perspectiveFiles.Where(f => f.Name == string.Format(PERSPECTIVE_STATE_FILE_NAME_TEMPLATE, perspective.Name)).FirstOrDefault();

                                if (matchingFile != null)
                                {
                                    ASPerspectiveState state = new ASPerspectiveState()
                                    {
                                        Content = new ASExternalFilePerspectiveContent() { FilePath = matchingFile.FullName },
                                        Parrent = perspective,
                                        User = user,
                                        LastModified = matchingFile.LastWriteTime
                                    };

                                    if (m_perspectiveStates[user].ContainsKey(perspective))
                                    {
                                        m_perspectiveStates[user].Remove(perspective);
                                    }

                                    m_perspectiveStates[user].Add(perspective, state);
                                }
                            }
                        }
                        catch (System.IO.IOException ex)
                        {
                            s_Log.Warning("IOException during read of perspective state", ex);
                        }
                    }
                }
            }
            catch (System.IO.IOException ex)
            {
                // An IO failure outside the inner catches stops loading but keeps the states
                // already added, then logs and shows a message box.
                s_Log.Warning("Failed to restore view", ex);
                System.Windows.MessageBox.Show("Failed to restore view due to IO error");
            }
        }

        /// <summary>
        /// Deletes one application's state folder and everything below it.
        /// </summary>
        private void DeletePerspectiveData(IUser user, string applicatioName)
        {
            DirectoryInfo perspectiveFolder = GetPerspectiveDirectory(user, applicatioName);
            perspectiveFolder.Delete(true);
        }

        /// <summary>
        /// Deletes the user's whole PerspectiveStates folder recursively, version file included.
        /// </summary>
        private void DeleteAllPerspectiveData(IUser user, string applicatioName = null)
        {
            DirectoryInfo perspectiveFolder = GetPerspectiveDirectory(user);
            perspectiveFolder.Delete(true);
        }

        /// <summary>
        /// Builds &lt;user data dir&gt;\PerspectiveStates\, adding &lt;applicatioName&gt;\ when one
        /// is given; the folder may not exist yet.
        /// </summary>
        private static DirectoryInfo GetPerspectiveDirectory(IUser user, string applicatioName = null)
        {
            string externalPerspectiveFolder = (string)EApplication.UserInstance(user).UserSettings.GetUserDataDir(PPSDataType.Default).Path + @"\" + PERSPECTIVE_STATE_FOLDER_NAME + @"\";

            if (!string.IsNullOrEmpty(applicatioName))
            {
                externalPerspectiveFolder = externalPerspectiveFolder + applicatioName + @"\";
            }

            return new DirectoryInfo(externalPerspectiveFolder);
        }

        /// <summary>
        /// Only file-backed content has anything to delete; other content types are left as they
        /// are.
        /// </summary>
        private void deleteUserPerspectiveContent(ASPerspectiveContent content)
        {
            if (content is ASExternalFilePerspectiveContent)
            {
                FileInfo file = new FileInfo((content as ASExternalFilePerspectiveContent).FilePath);
                file.Delete();
            }
        }

        /// <summary>
        /// Create also builds any missing parent folders.
        /// </summary>
        private void createFolderIfNotExists(string path)
        {
            DirectoryInfo df = new DirectoryInfo(path);
            if (!df.Exists)
            {
                df.Create();
            }
        }

        /// <summary>
        /// Deletes any existing file, then writes the content using StreamWriter's default UTF-8
        /// encoding without a byte order mark.
        /// </summary>
        private void WriteExternalPerspectiveFile(string path, string content)
        {
            FileInfo fi = new FileInfo(path);
            if (fi.Exists)
            {
                fi.Delete();
            }

            using (StreamWriter outputFile = new StreamWriter(new FileStream(path, FileMode.Create, FileAccess.Write)))
            {
                outputFile.Write(content);
            }
        }
    }
}
