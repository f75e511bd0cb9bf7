/*
 * Saves and restores a Telerik grid's column layout and sort order as an XML file, named after
 * GridIdentity, in the user interface persistence folder. Construction hooks the grid's Loaded
 * event, tab-closing messages and application exit. The first Loaded applies the saved file,
 * unless the bundled default XML carries a higher settings version; in that case the file is
 * deleted and the default is applied instead. Closing the owning tab or the application writes the
 * current layout back, stamped with the version last loaded, and Dispose removes all three hooks.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Xml;
using GalaSoft.MvvmLight.Messaging;
using Infrastructure;
using Infrastructure.Messages;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Data;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public class RadGridViewSettings : IDisposable
    {
        /// <summary>
        /// Lets only the first grid Loaded restore state; WPF can raise Loaded again each time the
        /// grid is re-shown.
        /// </summary>
        private bool _settingsLoaded = false;
        private readonly RadGridView _grid;
        private readonly UserControl _userControl;
        /// <summary>
        /// Holds XML content, not a path, since it is passed to LoadXMLFromContent. It supplies the
        /// default layout and the version that decides whether a saved file is outdated.
        /// </summary>
        private readonly string _defaultStateXML;
        /// <summary>
        /// Version written into the next saved file. LoadLatestState or ResetToDefaultState sets
        /// it, and it stays 0 until one of them applies settings.
        /// </summary>
        private int _currentSettingsVersion;

        public event RadGridViewSettingsLoaded GridViewSettingsLoaded;


        /// <summary>
        /// Notifies subscribers that settings have been applied; does nothing when there are none.
        /// </summary>
        public void RaiseGridViewSettingsLoaded()
        {
            if(GridViewSettingsLoaded is null)
                return;

            GridViewSettingsLoaded(this);

        }

        /// <summary>
        /// Restores state once, then raises GridViewSettingsLoaded, even when no saved file existed
        /// and nothing was applied.
        /// </summary>
        private void Loaded(object sender, EventArgs e)
        {
            if(_settingsLoaded) 
                return;

            LoadLatestState();

            _settingsLoaded = true;
            RaiseGridViewSettingsLoaded();

        }

        /// <summary>
        /// Overwrite the visibility of a column
        /// </summary>
        /// <param name="uniqueName">The UniqueName of the GridViewColumn</param>
        /// <param name="isVisible">Visibility</param>
        /// <returns></returns>
        public bool OverwriteColumnVisibility(string uniqueName, bool isVisible)
        {
            Telerik.Windows.Controls.GridViewColumn columnToOverwrite = null;
            // Takes the first column whose UniqueName matches; when none does, the method returns
            // false and changes nothing.
            foreach(Telerik.Windows.Controls.GridViewColumn column in _grid.Columns)
            {
                if(column.UniqueName == uniqueName)
                {
                    columnToOverwrite = column;
                    break;
                }
            }

            if(columnToOverwrite == null)
                return false;

            columnToOverwrite.IsVisible = isVisible;
            return true;

        }

        /// <summary>
        /// Names the persistence file (identity plus ".xml") used for save, load and reset, so two
        /// grids with the same identity share one file.
        /// </summary>
        public string GridIdentity { get; private set; }

        /// <summary>
        /// Added a defaultStateResourceXml path
        /// </summary>
        /// <param name="userControl"></param>
        /// <param name="grid"></param>
        /// <param name="defaultStateResourceXml"></param>
        public RadGridViewSettings(UserControl userControl, RadGridView grid, string defaultStateResourceXml, string gridIdentityOverride)
        {
            _userControl = userControl;
            _defaultStateXML = defaultStateResourceXml;
            _grid = grid;
            // A non-blank override wins; otherwise the grid's XAML Name is used.
            GridIdentity = !string.IsNullOrWhiteSpace(gridIdentityOverride) ? gridIdentityOverride : grid.Name;
            // Dispose is the only place these handlers are detached again.
            AttachEventHandlers();
        }

        private void DetachEventHandlers()
        {
            // Unregister(this) drops every messenger registration held for this instance, not only
            // the TabClosingMessage one.
            Messenger.Default.Unregister(this);
            _grid.Loaded -= Loaded;
            Application.Current.Exit -= HandleApplicationClosing;
        }

        private void AttachEventHandlers()
        {
            Messenger.Default.Register<TabClosingMessage>(this, HandleTabClosingMessage);
            _grid.Loaded += Loaded;
            Application.Current.Exit += HandleApplicationClosing;
        }

        /// <summary>
        /// Saves when the closing tab contains the grid or, failing that, the owning user control;
        /// both branches write the same file.
        /// </summary>
        private void HandleTabClosingMessage(TabClosingMessage m)
        {
            var fileName = GridIdentity + ".xml";

            if(m.IsTabRelevantForElement(_grid))
                SaveStateToFile(fileName);
            else if(_userControl != null && m.IsTabRelevantForElement(_userControl))
                SaveStateToFile(fileName);
        }

        /// <summary>
        /// Every instance still attached saves on exit, whether or not its tab was already closed
        /// and saved.
        /// </summary>
        private void HandleApplicationClosing(object sender, EventArgs e)
        {
            var fileName = GridIdentity + ".xml";
            SaveStateToFile(fileName);
        }

        /// <summary>
        /// Deletes any saved file first, so the next LoadLatestState finds nothing. It then parses
        /// the default XML, adopts its version and applies it. LoadStateFromXmlContent throws
        /// XmlException when the default cannot be parsed.
        /// </summary>
        public void ResetToDefaultState()
        {
            var identifiableFileName = GridIdentity + ".xml";
            var filePath = Path.Combine(LordeDorettings.GetUserInterfacePersistenceFolder(), identifiableFileName);

            if(File.Exists(filePath))
                File.Delete(filePath);

            var loadedSettingsFromEmbeddedRessource = LoadStateFromXmlContent(_defaultStateXML);
            _currentSettingsVersion = GetSettingsVersion(loadedSettingsFromEmbeddedRessource);

            ApplyApplicationSettings(_grid, loadedSettingsFromEmbeddedRessource);


        }

        /// <summary>
        /// Does nothing when no saved file exists, which leaves the grid's XAML layout. Example: a
        /// file at version 2 with a default at version 3 resets to the default, while a file at
        /// version 3 with a default at 3 is applied.
        /// </summary>
        public void LoadLatestState()
        {
            var identifiableFileName = GridIdentity + ".xml";
            var filePath = Path.Combine(LordeDorettings.GetUserInterfacePersistenceFolder(), identifiableFileName);
            if(File.Exists(filePath))
            {
                try
                {
                    var loadedSettings = LoadStateFromFile(filePath);
                    //check whether new defaults is available
                    var loadedSettingsVersion = GetSettingsVersion(loadedSettings);
                    if(GetDefaultGridSettingsVersion() > loadedSettingsVersion)
                    {
                        this.ResetToDefaultState();
                        return;
                    }

                    _currentSettingsVersion = loadedSettingsVersion;
                    ApplyApplicationSettings(_grid, loadedSettings);
                }
                catch (Exception e)
                {
                    ASLogManager.Instance.GetLogger(typeof(RadGridViewSettings)).CriticalError("LoadLatestState failed for " + GridIdentity, e);
                    ResetToDefaultState();
                }
            }
        }
        /// <summary>
        /// GetDefaultGridSettingsVersion
        /// </summary>
        /// <returns>Default settings version</returns>
        private int GetDefaultGridSettingsVersion()
        {
            // Parses the default XML afresh on each call; a null result yields version 0 through
            // GetSettingsVersion.
            var loadedSettingsFromEmbeddedRessource = RadGridViewPersistenceHelperLocator.RadGridViewPersistenceHelper.LoadXMLFromContent(_defaultStateXML);

            var currentDefaultSettingsVersion = GetSettingsVersion(loadedSettingsFromEmbeddedRessource);

            return currentDefaultSettingsVersion;
        }

        /// <summary>
        /// GetSettingsVersion
        /// </summary>
        /// <param name="settings"></param>
        /// <returns></returns>
        private int GetSettingsVersion(RadGridViewSettingsConfigurationObject settings)
        {
            // Null settings, an empty version or text that does not parse all yield 0, so such
            // files count as the oldest version. Example: "4" gives 4, and "v4" gives 0.
            if(settings == null)
                return 0;

            if(string.IsNullOrEmpty(settings.GridSettingsVersion))
                return 0;

            int settingsVersion = 0;
            int.TryParse(settings.GridSettingsVersion, out settingsVersion);

            return settingsVersion;
        }

        internal RadGridViewSettingsConfigurationObject LoadStateFromFile(string filePath)
        {
            // Turns a null result from the persistence helper into an XmlException, which
            // LoadLatestState catches.
            var loadedSettings = RadGridViewPersistenceHelperLocator.RadGridViewPersistenceHelper.LoadXMLFromFile(filePath);

            if(loadedSettings == null)
            {
                throw new XmlException("PPS-3594 Could not Load XML file: " + filePath);
            }

            return loadedSettings;
        }

        internal RadGridViewSettingsConfigurationObject LoadStateFromXmlContent(string xmlContent)
        {
            var loadedSettings = RadGridViewPersistenceHelperLocator.RadGridViewPersistenceHelper.LoadXMLFromContent(xmlContent);

            if(loadedSettings == null)
            {
                throw new XmlException("PPS-3594 Could not Load XML embedded resource: " + GridIdentity);
            }

            return loadedSettings;
        }

        /// <summary>
        /// Applies saved column and sort settings to the grid and always returns true. Columns
        /// named in the file but missing from the grid are skipped, and grid columns absent from
        /// the file keep their current settings.
        /// </summary>
        private static bool ApplyApplicationSettings(RadGridView grid, RadGridViewSettingsConfigurationObject loadedSettings)
        {
            //Column Settings
            if(loadedSettings.ColumnSettings.Count > 0)
            {
                foreach(var columnSetting in loadedSettings.ColumnSettings)
                {
                    Telerik.Windows.Controls.GridViewColumn columnToChange = null;
                    foreach(var column in grid.Columns)
                    {
                        if(column.UniqueName == columnSetting.UniqueName)
                        {
                            columnToChange = column;
                            break;
                        }
                    }

                    if(columnToChange == null)
                        continue;

                    // Each property is applied only when it was stored, so a missing value leaves
                    // that aspect of the column unchanged.
                    if(columnSetting.DisplayIndex != null)
                        columnToChange.DisplayIndex = columnSetting.DisplayIndex.Value;
                    // Saved widths are ActualWidth values and are restored as fixed pixel widths.
                    if(columnSetting.Width != null)
                        columnToChange.Width = new GridViewLength(columnSetting.Width.Value);
                    if(columnSetting.IsVisible != null)
                        columnToChange.IsVisible = columnSetting.IsVisible.Value;
                }
            }

            //Sort Settings
            if(loadedSettings.SortSettings.Count > 0)
            {
                // Existing sorting is cleared only when the file holds sort settings; a file
                // without any leaves the grid's current sort in place.
                grid.SortDescriptors.Clear();
                // Adding descriptors in ascending SortingIndex rebuilds the sort priority.
                // Example: entries with indexes 1 and 0 are added as 0 then 1. Entries naming a
                // missing column are dropped.
                foreach (var sortSetting in loadedSettings.SortSettings.OrderBy(x => x.SortingIndex).ToArray())
                {
                    foreach (var column in grid.Columns)
                    {
                        if (column.UniqueName == sortSetting.UniqueName)
                        {
                            var sortingDescriptor = new ColumnSortDescriptor { Column = column, SortDirection = sortSetting.SortDirection };
                            grid.SortDescriptors.Add(sortingDescriptor);
                            break;
                        }
                    }
                }
            }


            return true;
        }

        /// <summary>
        /// Captures every column and each column-based sort descriptor, then writes them with the
        /// current settings version; other descriptor types are not saved. Failures are logged as a
        /// warning and never thrown to the caller.
        /// </summary>
        public void SaveStateToFile(string fileName)
        {
            ASLogManager.Instance.GetLogger(typeof(RadGridViewSettings)).Info("Saving state for " + GridIdentity);
            var settingsFilepath = Path.Combine(LordeDorettings.GetUserInterfacePersistenceFolder(), fileName);

            try
            {
                var radGridPersistenceObject = new RadGridViewSettingsConfigurationObject(this);

                //Save Column Settings
                if(_grid?.Columns != null)
                {
                    foreach(var column in _grid.Columns)
                    {
                        // ActualWidth is the rendered size, so star or auto widths are saved as
                        // plain pixel numbers.
                        ColumnSetting columnSetting = new ColumnSetting
                        {
                            UniqueName = column.UniqueName,
                            Width = column.ActualWidth,
                            DisplayIndex = column.DisplayIndex,
                            IsVisible = column.IsVisible
                        };
                        radGridPersistenceObject.ColumnSettings.Add(columnSetting);
                    }
                }

                // Save Sort Settings
                if(_grid?.SortDescriptors != null)
                {
                    // Iterates a snapshot copy of the descriptor collection.
                    foreach (var sortSetting in _grid.SortDescriptors.ToArray())
                    {
                        if (sortSetting is ColumnSortDescriptor)
                        {
                            ColumnSortDescriptor descriptor = (ColumnSortDescriptor)sortSetting;

                            // SortingIndex is read from the column so that a restore can rebuild
                            // the priority order.
                            var setting = new SortSetting
                            {
                                UniqueName = descriptor.Column.UniqueName,
                                SortDirection = descriptor.SortDirection,
                                SortingIndex = descriptor.Column.SortingIndex
                            };

                            radGridPersistenceObject.SortSettings.Add(setting);
                        }
                    }
                }

                // Stamps the file with the version last loaded or reset to, which LoadLatestState
                // later compares against the default version.
                RadGridViewPersistenceHelperLocator.RadGridViewPersistenceHelper.SaveXML(settingsFilepath, radGridPersistenceObject, _currentSettingsVersion);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(RadGridViewSettings)).Warning("PPS-3594 We could not properly save the settings so we have deleted the xml-file to reset to default", ex);

            }
        }

        /// <summary>
        /// After this the instance no longer saves on tab close or application exit.
        /// </summary>
        public void Dispose()
        {
            DetachEventHandlers();
        }
    }
}
