using System.Collections.Generic;
using System.Xml.Serialization;
using ICSharpCode.SharpZipLib.Core;
using ICSharpCode.SharpZipLib.GZip;
using ICSharpCode.SharpZipLib.Zip;

using Newtonsoft.Json.Linq;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// List of items supported to be migrated
    /// </summary>
    public enum MigrateItem
    {
        /// <summary>
        /// Migrate installation users
        /// </summary>
        Users,
        /// <summary>
        /// Migrate the accounts in the installation
        /// </summary>
        Accounts,
    }
}
