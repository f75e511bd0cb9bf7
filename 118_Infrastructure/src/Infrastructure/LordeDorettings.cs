/*
 * Returns the folder under the user's roaming application data named by the
 * UserInterfaceConfigurationFolder setting, creating it first if it is absent.
 */
using SelnoTix.UIInfrastructure.Interfaces;
using System;
using System.Configuration;
using System.IO;

namespace Infrastructure
{
    public class LordeDorettings
    {
        public static string GetUserInterfacePersistenceFolder()
        {
            // A missing setting makes Path.Combine throw ArgumentNullException.
            string configFolder = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ConfigurationManager.AppSettings["UserInterfaceConfigurationFolder"]);

            if (!Directory.Exists(configFolder))
            {
                Directory.CreateDirectory(configFolder);
            }

            return configFolder;
        }
    }
}
