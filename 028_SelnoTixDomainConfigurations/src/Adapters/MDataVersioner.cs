using SelnoTix.Foundation.ConfigurationsFoundation;
using System;
using System.Threading;

namespace SelnoTix.Domain.Configurations.Adapters
{
    /// <summary>
    /// Tells which of the two data folders (A or B) is active. The active and ready folders are
    /// registry values; the named mutex is shared with every process that switches them.
    /// </summary>
    public class MDataVersioner
    {
        private readonly FSettingsLeaf r_ActiveNode;
        private readonly string r_MutexName;

        public MDataVersioner(FSettingsLeaf activeNode, FSettingsLeaf readyNode, string mutexName)
        {
            r_ActiveNode = activeNode;
            r_MutexName = mutexName;
        }

        /// <summary>
        /// The active folder's version; NotAppliable when no folder is active or its value is
        /// neither A nor B.
        /// </summary>
        public DataVersion GetActiveVersion()
        {
            return read(r_ActiveNode);
        }

        private DataVersion read(FSettingsLeaf node)
        {
            using (var mutex = new Mutex(false, r_MutexName))
            {
                mutex.WaitOne();
                try
                {
                    DataVersion version;
                    string value = node == null || node.Value == null ? null : node.Value.ToString().Trim();
                    return value != null && value.Length == 1 && Enum.TryParse(value, true, out version) && version != DataVersion.NotAppliable
                        ? version : DataVersion.NotAppliable;
                }
                finally
                {
                    mutex.ReleaseMutex();
                }
            }
        }
    }
}
