using System;
using System.Linq;

namespace SelnoTix.Utility.ASIoUtility
{
    /// <summary>
    /// A registry key path below a hive, e.g. "Software\Vendor\Program". Backslashes part the
    /// key names; a name may hold any other character.
    /// </summary>
    public class ASRegistryKey
    {
        private const int MaxKeyNameLength = 255;
        private readonly string m_Path;

        public ASRegistryKey(string path)
        {
            m_Path = path;
        }

        public string Path
        {
            get { return m_Path; }
        }

        /// <summary>
        /// True when the path is not empty and each key name in it is neither empty nor longer
        /// than the registry allows.
        /// </summary>
        public bool IsWellFormed
        {
            get
            {
                if (string.IsNullOrWhiteSpace(m_Path))
                    return false;
                return m_Path.Split('\\').All(name => name.Length > 0 && name.Length <= MaxKeyNameLength);
            }
        }

        public override string ToString()
        {
            return m_Path;
        }
    }
}
