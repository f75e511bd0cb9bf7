using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Reflection;
using System.Xml.Linq;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using Microsoft.Win32;

namespace SelnoTix.Domain.Configurations.Map
{
    /// <summary>
    ///     For information about how web tileserver url's work, look here: https://msdn.microsoft.com/en-us/library/ff701716.aspx
    /// </summary>
     public class MapDataHelper
    {
        /// <summary>
        /// The FIR url is always looked up. The _withFIR types also set DefaultShowFIRMap, while
        /// the plain types leave it at its default. Each lookup reads the config file again, so one
        /// call reads it twice.
        /// </summary>
        public IMapUrlSettings GetMapUrlSettings(MiniMapTypeSettings mapType)
        {
            var mapUrlSettings = new MapUrlSettings
            {
                FIRMapUrl = GetMapServiceURL("MiniMapTypeSettings_Fir")
            };
            switch (mapType)
            {
                case MiniMapTypeSettings.DefaultFIR:
                    mapUrlSettings.DefaultShowFIRMap = true;
                    mapUrlSettings.MapUIrl = GetMapServiceURL("MiniMapTypeSettings_Default");
                    break;
                case MiniMapTypeSettings.OutdoorsFir:
                    mapUrlSettings.DefaultShowFIRMap = true;
                    mapUrlSettings.MapUIrl = GetMapServiceURL("MiniMapTypeSettings_Outdoors");
                    break;
                case MiniMapTypeSettings.SatelliteFir:
                    mapUrlSettings.DefaultShowFIRMap = true;
                    mapUrlSettings.MapUIrl = GetMapServiceURL("MiniMapTypeSettings_Satellite");
                    break;
                case MiniMapTypeSettings.StreetsFir:
                    mapUrlSettings.DefaultShowFIRMap = true;
                    mapUrlSettings.MapUIrl = GetMapServiceURL("MiniMapTypeSettings_Streets");
                    break;
                case MiniMapTypeSettings.TerritoriesFIR:
                    mapUrlSettings.DefaultShowFIRMap = true;
                    mapUrlSettings.MapUIrl = GetMapServiceURL("MiniMapTypeSettings_Territories");
                    break;
                case MiniMapTypeSettings.Default:
                    mapUrlSettings.MapUIrl = GetMapServiceURL("MiniMapTypeSettings_Default");
                    break;
                case MiniMapTypeSettings.Outdoors:
                    mapUrlSettings.MapUIrl = GetMapServiceURL("MiniMapTypeSettings_Outdoors");
                    break;
                case MiniMapTypeSettings.Satellite:
                    mapUrlSettings.MapUIrl = GetMapServiceURL("MiniMapTypeSettings_Satellite");
                    break;
                case MiniMapTypeSettings.Streets:
                    mapUrlSettings.MapUIrl = GetMapServiceURL("MiniMapTypeSettings_Streets");
                    break;
                case MiniMapTypeSettings.Territories:
                    mapUrlSettings.MapUIrl = GetMapServiceURL("MiniMapTypeSettings_Territories");
                    break;
                // Enum values not listed here fall back to a fixed tile url. The caller fills its
                // {0}, {1} and {2} placeholders.
                default:
                    mapUrlSettings.MapUIrl = "http://api.tiles.mapbox.com/v2/selnotix.pps8-simple/{0}/{1}/{2}.png";
                    break;
            }

            return mapUrlSettings;
        }

        /// <summary>
        /// Returns null rather than throwing when the install location, the config file, the
        /// MapSources section or the named setting cannot be found. Each of these cases logs a
        /// warning first.
        /// </summary>
        private string GetMapServiceURL(string settingName)
        {
            // find the app.config or flightplanning.config file
            string configEXE = string.Empty;
            // The file name follows the .NET convention "<entry assembly name>.exe.config". For
            // example, an entry assembly named Client gives "\Client.exe.config".
            string configEXEName = Assembly.GetEntryAssembly().GetName().Name;
            configEXEName = "\\" + configEXEName + ".exe.config";

            RegistryKey localMachineRegistry = Registry.LocalMachine;
            // 32-bit installers on 64-bit Windows register their uninstall entries under
            // WOW6432Node, so this key is read from there.
            var fullRegistryPath = "\\SOFTWARE\\WOW6432Node\\Microsoft\\Windows\\CurrentVersion\\Uninstall\\PPS8 Flight Planning System Client";
            var valueName = "InstallLocation";
            var path = Registry.GetValue(localMachineRegistry.Name + fullRegistryPath, valueName, "")?.ToString() + "\\Flightplanning" + configEXEName;
            if (File.Exists(path))
            {
                ASLogManager.Instance.GetLogger(typeof(MapDataHelper)).Debug("PPS-3005 using installPath: " + path);
                configEXE = path;
            }
            else
            {
                ASLogManager.Instance.GetLogger(typeof(MapDataHelper)).Warning("GetMapSetting could not find " + path + " via registry");
            }

            if (string.IsNullOrWhiteSpace(configEXE))
            {
                ASLogManager.Instance.GetLogger(typeof(MapDataHelper)).Warning(configEXEName + " not found");
                return null;
            }

            // Only a missing section is turned into null. A missing or malformed file makes
            // XDocument.Load throw to the caller.
            var appSettings = XDocument.Load(configEXE).Root.Element("applicationSettings")?.Element("FlightPlanningSystem.Properties.MapSources")?.Elements();
            if (appSettings == null)
            {
                ASLogManager.Instance.GetLogger(typeof(MapDataHelper)).Warning("FlightPlanningSystem.Properties.MapSources not found in " + configEXEName);
                return null;
            }

            // The first setting whose name attribute matches wins. If that setting has no value
            // element, the method returns null.
            foreach (XElement setting in appSettings)
            {
                if (setting.Attribute("name")?.Value == settingName)
                {
                    return setting.Element("value")?.Value;
                }
            }

            ASLogManager.Instance.GetLogger(typeof(MapDataHelper)).Warning("Map type: " + settingName + " did not yield any results");
            return null;
        }
    }
}
