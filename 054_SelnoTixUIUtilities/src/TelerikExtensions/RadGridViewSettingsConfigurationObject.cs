/*
 * A string-keyed dictionary that stores the column and sort settings as list entries under fixed
 * keys. Typed accessors create each list the first time it is read. The object also holds an
 * internal reference to the RadGridViewSettings it was built for, and SaveXML reads the grid
 * identity from that reference.
 */
using System.Collections.Generic;
namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public class RadGridViewSettingsConfigurationObject : Dictionary<string, object>
    {
        /// <summary>
        /// This is null when the object is built with the parameterless constructor, as
        /// ParseXMLContent does.
        /// </summary>
        internal RadGridViewSettings settings;
        #region Constructors

        public RadGridViewSettingsConfigurationObject()
        { }

        public RadGridViewSettingsConfigurationObject(RadGridViewSettings settings) : this()
        {
            this.settings = settings;
            List<System.Type> listDeserializer = new List<System.Type>();
            listDeserializer.Add(typeof(List<ColumnSetting>));
            listDeserializer.Add(typeof(List<SortSetting>));
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// An ordinary property rather than a dictionary entry, so it is stored apart from the two
        /// lists.
        /// </summary>
        public string GridSettingsVersion { get; set; }
        /// <summary>
        /// The list is created under the ColumnSettings key on first read, so changes to the
        /// returned list persist in the dictionary. If any other type is stored under that key, the
        /// cast throws.
        /// </summary>
        public List<ColumnSetting> ColumnSettings
        {
            get
            {
                if (!this.ContainsKey("ColumnSettings"))
                {
                    this["ColumnSettings"] = new List<ColumnSetting>();
                }

                return (List<ColumnSetting>)this["ColumnSettings"];
            }
        }

        public List<SortSetting> SortSettings
        {
            get
            {
                if (!this.ContainsKey("SortSettings"))
                {
                    this["SortSettings"] = new List<SortSetting>();
                }

                return (List<SortSetting>)this["SortSettings"];
            }
        }
        #endregion Public Properties
    }
}
