// WriteRegistryData.exe: the suite's helper that RegistryUtility.WriteRegistryDataAsAdministrator
// starts (elevated, from the current directory). It writes each (key, name, value, type) group of its
// arguments, parsed as ASRegistryDataUtility parses them, so that its read-back check finds the values.
using Microsoft.Win32;
using SelnoTix.Utility.ASRegistryDataUtility;

namespace WriteRegistryData
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            foreach (RegistryData registryData in RegistryUtility.BuildRegistryDataList(args))
                Registry.SetValue(registryData.KeyName, registryData.Name, registryData.Value, registryData.Kind);
        }
    }
}
