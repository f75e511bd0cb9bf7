/*
 * Saves grid layout to XML and loads it back. SaveXML builds a GridSettings document holding the
 * grid identity, a version number, one ColumnSetting element per column ordered by display index,
 * and one SortSetting element per sort, then writes it to a path. LoadXMLFromContent and
 * LoadXMLFromFile parse a string or a file and both hand the result to ParseXMLContent.
 * ParseXMLContent rebuilds a RadGridViewSettingsConfigurationObject from the same element names.
 * Column values go through XmlConvert in both directions, so numbers and booleans round-trip
 * whatever the current culture is.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public class RadGridViewPersistenceHelper : IRadGridViewPersistenceHelper
    {
        #region Public Methods and Operators

        /// <summary>
        /// Returns true whenever it finishes, and any failure surfaces as an exception.
        /// configuration.settings must be set, because GridIdentity is read from it; the
        /// constructor that takes RadGridViewSettings sets it.
        /// </summary>
        public bool SaveXML(
            string xmlPath,
            RadGridViewSettingsConfigurationObject configuration,
            int version)
        {
            var gridIdentityNode = new XElement("GridIdentity") { Value = configuration.settings.GridIdentity };

            var gridSettingsVersion = new XElement("GridSettingsVersion") { Value = version.ToString()};
            var columnSettings = new XElement("ColumnSettings");

            // Null display indexes sort ahead of all set ones, so the indexes null, 2 and 0 are
            // written in the order null, 0, 2.
            var columns = configuration.ColumnSettings.OrderBy(x => x.DisplayIndex).ToArray();
            foreach (var columnSetting in columns)
            {
                var uniqueName = columnSetting.UniqueName.ToString(CultureInfo.InvariantCulture);
                // Unset values are written as type defaults: a null index or width becomes 0 and a
                // null IsVisible becomes false. After a reload, these can't be told apart from
                // explicit values.
                var displayIndex = XmlConvert.ToString(columnSetting.DisplayIndex.GetValueOrDefault());
                var width = XmlConvert.ToString(columnSetting.Width.GetValueOrDefault());
                var visibility = XmlConvert.ToString(columnSetting.IsVisible.GetValueOrDefault());

                var uniqueNameNode = new XElement("UniqueName") { Value = uniqueName };
                var displayIndexNode = new XElement("ColumnIndex") { Value = displayIndex };
                var widthNode = new XElement("Width") { Value = width };
                var visibilityNode = new XElement("IsVisible") { Value = visibility };

                var columnSettingNode = new XElement("ColumnSetting");
                columnSettingNode.Add(uniqueNameNode);
                columnSettingNode.Add(displayIndexNode);
                columnSettingNode.Add(widthNode);
                columnSettingNode.Add(visibilityNode);

                columnSettings.Add(columnSettingNode);
            }

            var sortSettings = new XElement("SortSettings");
            foreach (var sortSetting in configuration.SortSettings)
            {
                var uniqueNameSortItemNode = new XElement("UniqueName") { Value = sortSetting.UniqueName };
                // SortDirection is stored by its enum name, which the loader compares with the
                // exact text Ascending.
                var sortDirectionSortItemNode = new XElement("SortDirection") { Value = sortSetting.SortDirection.ToString() };
                var indexSortItemNode = new XElement("SortingIndex") { Value = sortSetting.SortingIndex.ToString() };

                var sortSettingNode = new XElement("SortSetting");
                sortSettingNode.Add(uniqueNameSortItemNode);
                sortSettingNode.Add(sortDirectionSortItemNode);
                sortSettingNode.Add(indexSortItemNode);

                sortSettings.Add(sortSettingNode);
            }

            var rootNode = new XElement("GridSettings");
            rootNode.Add(gridIdentityNode);
            rootNode.Add(gridSettingsVersion);
            rootNode.Add(columnSettings);
            rootNode.Add(sortSettings);

            var xDoc = new XDocument();
            xDoc.Add(rootNode);
            // Writes to xmlPath, overwriting any file already there; SaveOptions.None keeps the
            // output indented.
            xDoc.Save(xmlPath, SaveOptions.None);

            return true;
        }

        /// <summary>
        /// Malformed XML makes XDocument.Parse throw before any parsing of settings begins.
        /// </summary>
        public RadGridViewSettingsConfigurationObject LoadXMLFromContent(string xmlContent)
        {
            var gridSettings = XDocument.Parse(xmlContent);
            var settings = ParseXMLContent(gridSettings);
            return settings;
        }

        public RadGridViewSettingsConfigurationObject LoadXMLFromFile(string xmlPath)
        {
            var gridSettings = XDocument.Load(xmlPath);
            var settings = ParseXMLContent(gridSettings);
            return settings;
        }

        /// <summary>
        /// Returns null unless the GridSettings root has both ColumnSettings and SortSettings
        /// children. A missing GridSettingsVersion is accepted and leaves the version null.
        /// GridIdentity is not read back, so the result carries no settings reference.
        /// </summary>
        private RadGridViewSettingsConfigurationObject ParseXMLContent(XDocument xDocument)
        {
            RadGridViewSettingsConfigurationObject settings = new RadGridViewSettingsConfigurationObject();

            var root = xDocument.Element("GridSettings");
            if (root?.Element("ColumnSettings") == null)
            {
                return null;
            }
            if (root?.Element("SortSettings") == null)
            {
                return null;
            }

            var columnSettings = root?.Element("ColumnSettings")?.Elements().ToArray();

            if (columnSettings != null)
            {
                foreach (var columnSetting in columnSettings)
                {
                    // Grab all elements
                    var uniqueName = columnSetting.Element("UniqueName")?.Value;
                    // A missing child element yields null here, and the XmlConvert calls below
                    // then throw. Every saved column therefore needs ColumnIndex, Width and
                    // IsVisible.
                    var displayIndex = columnSetting.Element("ColumnIndex")?.Value;
                    var width = columnSetting.Element("Width")?.Value;
                    var visibility = columnSetting.Element("IsVisible")?.Value;

                    // Convert
                    var displayIndexValue = XmlConvert.ToInt32(displayIndex);
                    // These read the invariant forms that SaveXML wrote, for example a width of
                    // 120.5 and an IsVisible of true, false, 1 or 0.
                    var widthValue = XmlConvert.ToDouble(width);
                    var visibilityValue = XmlConvert.ToBoolean(visibility);


                    var colSetting = new ColumnSetting
                    {
                        UniqueName = uniqueName,
                        DisplayIndex = displayIndexValue,
                        Width = widthValue,
                        IsVisible = visibilityValue
                    };

                    settings.ColumnSettings.Add(colSetting);
                }
            }


            var sortSettings = root?.Element("SortSettings")?.Elements().ToArray();
            if (sortSettings != null)
            {
                foreach (var sortSetting in sortSettings)
                {
                    // Any direction text other than exactly Ascending, a missing element included,
                    // loads as Descending. Convert.ToInt32 turns a missing SortingIndex, which
                    // arrives as null, into 0.
                    var setting = new SortSetting
                    {
                        UniqueName = sortSetting.Element("UniqueName")?.Value,
                        SortDirection = sortSetting.Element("SortDirection")?.Value == "Ascending"
                                        ? ListSortDirection.Ascending
                                        : ListSortDirection.Descending,
                        SortingIndex = Convert.ToInt32(sortSetting.Element("SortingIndex")?.Value)
                    };

                    settings.SortSettings.Add(setting);
                }
            }

            if (root?.Element("GridSettingsVersion") != null)
            {
                // The version is kept as text and is not parsed or compared here.
                settings.GridSettingsVersion = root?.Element("GridSettingsVersion").Value;
            };

            return settings;
        }
        #endregion
    }
}
