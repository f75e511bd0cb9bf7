/*
 * Turns an XML file into flat configuration keys: each Setting element becomes the entry
 * "Division:Key", holding its Value attribute, where Division is the Name of its nearest
 * SettingsDivision ancestor. Reloading and file access come from
 * PeriodicFileConfigurationProvider, whose ReadData hook this class overrides.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SelnoTix.Business.Configuration.Providers;

namespace SelnoTix.Business.Configuration.Providers.CorporateDataProvider
{
    public class CorporateDataXmlProvider : PeriodicFileConfigurationProvider
    {
        public CorporateDataXmlProvider(string filePath, System.TimeSpan reloadInterval) : base(filePath, reloadInterval)
        {
        }

        protected override void ReadData(Stream stream) =>
            Data = XDocument.Load(stream)
                                  .Descendants("Setting")
                                  .Select(s =>
                                  {
                                      // Ancestors lists the nearest ancestor first, so nested
                                      // divisions use the innermost name; a Setting with no
                                      // SettingsDivision ancestor makes First() throw.
                                      var divisionName = s.Ancestors("SettingsDivision").First().Attribute("Name").Value;
                                      var key = s.Attribute("Key")?.Value;
                                      var value = s.Attribute("Value")?.Value;

                                      var keyValueName = $"{divisionName}:{key}";           

                                      return (keyValueName , value);
                                  })
                                  .ToDictionary(a => a.Item1, a => a.Item2, StringComparer.OrdinalIgnoreCase);

    }
}
