/*
 * Stores layouts as XML files named '<name>.Layout' in one folder and merges them with default
 * layouts embedded in the assembly as '.LayoutResource' manifest resources. Init must set the
 * folder before any member that builds a path. Every save goes through SaveLayoutDataToFile, which
 * wraps the layout XML in a Layout element with name, activation time and the running application
 * version, writes it, and parses the written text back into a Layout. Public members catch
 * exceptions and hand back the message as feedback with a null or false result. The read-only flag
 * is never written to a file; it is set again on each load.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SelnoTix.Domain.Configurations;
using SelnoTix.FlightPlanning.Layout.Resources;
using SelnoTix.Utility.MelneVo;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.FlightPlanning.Layout.DataModel
{
    class DataProvider : IDataProvider
    {
        private readonly IFileIO _fileIO;
        private string _layoutFolder;
        /// <summary>
        /// File extension and search-pattern suffix; a layout named X lives at
        /// &lt;folder&gt;/X.Layout.
        /// </summary>
        private readonly string _layoutPostFix = "Layout";

        public DataProvider(IFileIO fileIO)
        {
            _fileIO = fileIO;
        }

        public void Init(string layoutFolder)
        {
            _layoutFolder = layoutFolder;
        }

        /// <summary>
        /// Builds the list in two passes: files on disk first, then embedded defaults, which either
        /// refresh their existing file or are written out for the first time. Returns null only if
        /// something outside the per-file loop throws, such as enumerating the folder or reading
        /// the embedded resources.
        /// </summary>
        public IList<ILayout> GetLayouts(out List<string> feedback)
        {
            feedback = new List<string>();
            try
            {
                var filePaths = _fileIO.GetFilesInFolder(_layoutFolder, "*." + _layoutPostFix);

                var layouts = new List<ILayout>();
                foreach (var filePath in filePaths)
                {
                    // A file that cannot be parsed, for example one missing its Name element, is
                    // deleted, and its path is reported in feedback and logged as a warning, so it
                    // does not come back on the next load.
                    try
                    {
                        var layout = LoadLayoutFile(filePath);
                        // LoadLayoutFile returns null for an empty file, which is skipped without
                        // being deleted.
                        if (layout != null)
                        {
                            layouts.Add(layout);
                        }
                    }
                    catch (Exception e)
                    {
                        _fileIO.DeleteFile(filePath);
                        var message = string.Format(TextResourceStatic.LayoutCannotBeRead, filePath);
                        feedback.Add(message);
                        ASLogManager.Instance.GetLogger(typeof(DataProvider)).Warning(message, e);
                    }
                }

                var defaultLayoutResources = GetDefaultLayoutResources();

                foreach (var resource in defaultLayoutResources)
                {
                    // Matching is by exact, case-sensitive name; a default found on disk replaces
                    // the disk entry and is marked read-only.
                    var existingLayout = layouts.FirstOrDefault(x => x.Name == resource.Name);
                    if (existingLayout != null)
                    {
                        var errorMessage = string.Empty;
                        // The file is rewritten with the embedded content only when the embedded
                        // version is newer than the version stored in the file; a read error here
                        // leaves the file as it is and only adds feedback.
                        var shouldUpdateFile = ShouldUpdateLayoutFile(resource, out errorMessage);
                        if (!string.IsNullOrWhiteSpace(errorMessage))
                        {
                            feedback.Add(errorMessage);
                        }
                        if (shouldUpdateFile)
                        {
                            UpdateLayoutFile(resource, out errorMessage);
                            if (!string.IsNullOrWhiteSpace(errorMessage))
                            {
                                feedback.Add(errorMessage);
                            }
                        }

                        // Runs after the content update so the reload picks up any new content;
                        // saving again with the same activation time also restamps the file with
                        // the running version. If this fails, the layout read from disk earlier is
                        // used instead.
                        var layout = UpdateLayoutActivationTime(resource.Name, existingLayout.LatestActivation, out errorMessage) ?? existingLayout;
                        layout.IsReadOnly = true;
                        if (!string.IsNullOrWhiteSpace(errorMessage))
                        {
                            feedback.Add(errorMessage);
                        }

                        layouts.Remove(existingLayout);
                        layouts.Add(layout);
                    }
                    else
                    {
                        var feedbackMessageIfAny = string.Empty;
                        // First appearance of this default: its file is written with the
                        // activation time from the embedded XML (DateTime.MinValue if it has none)
                        // and the result is read-only. A failed write leaves the default out of
                        // the list.
                        var layout = SaveLayoutContent(resource.Name, resource.Content, resource.LatestActivation, true, out feedbackMessageIfAny);
                        if (!string.IsNullOrWhiteSpace(feedbackMessageIfAny))
                        {
                            feedback.Add(feedbackMessageIfAny);
                        }

                        if (layout != null)
                        {
                            layouts.Add(layout);
                        }
                    }
                }

                return layouts;
            }
            catch (Exception e)
            {
                feedback.Add(e.Message);
                return null;
            }
        }

        /// <summary>
        /// Overwrites any existing file of that name without looking at its read-only state;
        /// LayoutHandler.SaveCapturedLayout does that check before calling.
        /// </summary>
        public ILayout SaveLayoutContent(string layoutName, string xmlContent, DateTime activationTime, bool isReadOnly, out string feedback)
        {
            feedback = string.Empty;
            try
            {
                var filePath = CreateFilePath(layoutName);

                return SaveLayoutDataToFile(filePath, layoutName, xmlContent, activationTime, isReadOnly);
            }
            catch (Exception e)
            {
                feedback = e.Message;
                return null;
            }
        }

        /// <summary>
        /// Keeps the stored file's name and activation time but takes the resource's content. The
        /// path comes from the resource name, and the read-only value passed on is the one
        /// LoadLayoutFile sets, which is false.
        /// </summary>
        public ILayout UpdateLayoutFile(ILayout resource, out string feedback)
        {
            feedback = string.Empty;
            try
            {
                var filePath = CreateFilePath(resource.Name);

                var existingLayout = LoadLayoutFile(filePath);

                var latestActivation = existingLayout.LatestActivation;

                return SaveLayoutDataToFile(existingLayout.FilePath, existingLayout.Name,
                    resource.Content, latestActivation, existingLayout.IsReadOnly);

            }
            catch (Exception e)
            {
                feedback = e.Message;
                return null;
            }
        }

        /// <summary>
        /// Reads the stored layout, swaps in the given time and writes it back with its content
        /// unchanged. A missing, empty or unreadable file ends in the catch with null and the
        /// message as feedback.
        /// </summary>
        public ILayout UpdateLayoutActivationTime(string layoutName, DateTime activationTime, out string feedback)
        {
            feedback = string.Empty;
            try
            {
                var filePath = CreateFilePath(layoutName);

                var layout = LoadLayoutFile(filePath);

                layout.LatestActivation = activationTime;

                return SaveLayoutDataToFile(layout.FilePath, layout.Name,
                    layout.Content, layout.LatestActivation, layout.IsReadOnly);
            }
            catch (Exception e)
            {
                feedback = e.Message;
                return null;
            }
        }

        /// <summary>
        /// True only when the resource's version sorts after the stored one; equal versions,
        /// including both empty, give false. Any read or parse error gives false with the message
        /// in feedback.
        /// </summary>
        public bool ShouldUpdateLayoutFile(ILayout resource, out string feedback)
        {
            feedback = string.Empty;
            try
            {
                var filePath = CreateFilePath(resource.Name);

                var existingLayout = LoadLayoutFile(filePath);
                var existingVersion = existingLayout.Version;
                var newVersion = resource.Version;
                return CompareVersions(existingVersion, newVersion) > 0;
            }
            catch (Exception e)
            {
                feedback = e.Message;
                return false;
            }
        }

        /// <summary>
        /// Positive when the new version is greater, zero when equal, negative when older.
        /// Identical strings return before parsing, so two equal or missing versions never reach
        /// the parser.
        /// </summary>
        private int CompareVersions(string oldVersionString, string newVersionString)
        {
            if (oldVersionString == null && newVersionString == null)
            {
                return 0;
            }
            if (oldVersionString == newVersionString)
            {
                return 0;
            }

            var oldVersion = ApplicationVersionHelper.ParseVersion(oldVersionString);
            var newVersion = ApplicationVersionHelper.ParseVersion(newVersionString);
            return newVersion.CompareTo(oldVersion);
        }

        public bool DeleteLayout(string layoutName, out string feedback)
        {
            feedback = string.Empty;
            try
            {
                var filePath = CreateFilePath(layoutName);

                return _fileIO.DeleteFile(filePath);

            }
            catch (Exception e)
            {
                feedback = e.Message;
                return false;
            }
        }

        /// <summary>
        /// Path.Combine with folder 'Layouts' and name 'Ops' gives 'Layouts\Ops.Layout' on Windows.
        /// </summary>
        private string CreateFilePath(string name)
        {
            return Path.Combine(_layoutFolder, name + "." + _layoutPostFix);
        }

        /// <summary>
        /// XElement.Parse throws on content that is not well-formed XML, and each public caller
        /// catches that. The returned layout is parsed from the exact text that was written, so its
        /// values match what a later load will read.
        /// </summary>
        private ILayout SaveLayoutDataToFile(string filePath, string layoutName, 
            string layoutContent, DateTime latestActivation, bool isReadonly)
        {
            var nameElement = new XElement("Name", layoutName);
            var latestActivationElement = new XElement("LatestActivation", latestActivation);
            var layoutElement = XElement.Parse(layoutContent);
            var contentElement = new XElement("Content", layoutElement);
            // The running application's version is stored with every save; ShouldUpdateLayoutFile
            // later compares it with an embedded resource's version.
            var PPS8Version = MelneVoLocator.Helper.Version;
            var pps8VersionElement = new XElement("PPS8Version", PPS8Version);

            var layout = new XElement("Layout", new object[] { nameElement, latestActivationElement, contentElement, pps8VersionElement });

            var doc = new XDocument();
            doc.Add(layout);
            var xml = doc.ToString();
            // A false result from the file layer yields null rather than an exception.
            if (!_fileIO.SaveXMLToFile(filePath, xml))
            {
                return null;
            }

            return ParseToLayout(xml, filePath, isReadonly);
        }

        /// <summary>
        /// The layout's content is the first descendant of Content, i.e. the root element of the
        /// wrapped layout XML, serialized back to text. A missing name throws
        /// ArgumentNullException, and an empty Content element makes First throw
        /// InvalidOperationException; callers catch both.
        /// </summary>
        private ILayout ParseToLayout(string xmlContent, string filePath, bool isReadOnly)
        {
            var document = XDocument.Parse(xmlContent);
            var layoutData = document.Element("Layout");
            var nameData = layoutData?.Element("Name")?.Value;

            if (string.IsNullOrWhiteSpace(nameData))
            {
                throw new ArgumentNullException(string.Format(TextResourceStatic.LayoutNameFailure, filePath));
            }

            var contentData = layoutData?.Element("Content")?.Descendants()?.First()?.ToString();

            if (string.IsNullOrWhiteSpace(contentData))
            {
                throw new ArgumentNullException(string.Format(TextResourceStatic.LayoutXtraSerializerFailure, filePath));
            }
            // No activation element gives DateTime.MinValue, and no version element gives an empty
            // version string.
            var latestActivationTimeData = DateTime.MinValue;
            var latestActivationData = layoutData?.Element("LatestActivation")?.Value;
            if (!string.IsNullOrWhiteSpace(latestActivationData))
            {
                latestActivationTimeData = DateTime.Parse(latestActivationData);
            }

            string versionData = string.Empty;
            var versionTmp = layoutData?.Element("PPS8Version")?.Value;
            if (!string.IsNullOrWhiteSpace(versionTmp))
            {
                versionData = versionTmp;
            }

            return new Layout
            {
                Name = nameData,
                Content = contentData,
                LatestActivation = latestActivationTimeData,
                FilePath = filePath,
                IsReadOnly = isReadOnly,
                Version = versionData
            };
        }

        /// <summary>
        /// The layout name comes from the Name element inside the resource, while the file path
        /// comes from the resource name with '.LayoutResource' removed; 'A.B.Ops.LayoutResource'
        /// maps to '&lt;folder&gt;/A.B.Ops.Layout'.
        /// </summary>
        private ILayout LoadLayoutResource(string resourceName)
        {
            var xmlContent = string.Empty;

            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            using (Stream stream = assembly.GetManifestResourceStream(resourceName))

            using (StreamReader reader = new StreamReader(stream))
            {
                xmlContent = reader.ReadToEnd();
            }

            var cleanedUpName = resourceName.Replace(".LayoutResource", string.Empty);

            var filePath = CreateFilePath(cleanedUpName);
            return ParseToLayout(xmlContent, filePath, true);
        }
        
        /// <summary>
        /// Files read here are always marked not read-only; GetLayouts sets the flag for defaults
        /// afterwards.
        /// </summary>
        private ILayout LoadLayoutFile(string filePath)
        {
            var xmlContent = _fileIO.LoadXMLFromFile(filePath);

            if (string.IsNullOrWhiteSpace(xmlContent))
            {
                return null;
            }

            return ParseToLayout(xmlContent, filePath, false);
        }

        /// <summary>
        /// Takes every manifest resource of this assembly whose name ends in '.LayoutResource'; any
        /// one that fails to load throws out of this method.
        /// </summary>
        internal List<ILayout> GetDefaultLayoutResources()
        {
            string[] resourceNames = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceNames()
                                   .Where(x => x.EndsWith(".LayoutResource")).ToArray();

            var layouts = new List<ILayout>();
   
            foreach (var resourceName in resourceNames)
            {
                var layout = LoadLayoutResource(resourceName);
                layouts.Add(layout);
            }

            return layouts;
        }
    }
}
