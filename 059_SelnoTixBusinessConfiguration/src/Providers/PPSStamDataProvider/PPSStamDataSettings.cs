/*
 * Collects string values keyed by PPSStamDataFields and turns them into configuration entries. Add
 * throws when the field is already present, and GetValue throws KeyNotFoundException for a field
 * that is absent. GetConfigDictionary names each entry "StamData:" plus the field's enum name, in
 * a dictionary that ignores case.
 */
using System.Collections.Generic;
using SelnoTix.Business.Configuration.Model;

namespace SelnoTix.Business.Configuration.Providers.PPSStamDataProvider
{
    public class PPSStamDataSettings
    {
        public PPSStamDataSettings()
        {
            _values = new Dictionary<PPSStamDataFields, string>();
        }

        private Dictionary<PPSStamDataFields, string> _values { get; set; }

        public int Count
        {
            get { return _values.Count; }
        }

        public void Add(PPSStamDataFields fieldKey, string fieldValue)
        {
            _values.Add(fieldKey, fieldValue);
        }

        public string GetValue(PPSStamDataFields fieldKey)
        {
            return _values[fieldKey];
        }

        public IDictionary<string, string> GetConfigDictionary()
        {
            Dictionary<string, string> configDictionary = new Dictionary<string, string>(System.StringComparer.OrdinalIgnoreCase);

            foreach (PPSStamDataFields field in _values.Keys)
            {
                // For example, FPLVer becomes the key "StamData:FPLVer", which is matched
                // case-insensitively.
                configDictionary.Add("StamData:" + field.ToString(), _values[field]);
            }

            return configDictionary;
        }
    }
}
