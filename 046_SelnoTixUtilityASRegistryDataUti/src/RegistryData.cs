/*
 * Holds one registry value parsed from arguments: key path, value name, converted value, type name
 * and kind.
 */
using Microsoft.Win32;

namespace SelnoTix.Utility.ASRegistryDataUtility
{
    public class RegistryData
    {
        public string KeyName { get; set; }
        public string Name { get; set; }
        public object Value { get; set; }
        public string ValueType { get; set; }
        public RegistryValueKind Kind { get; set; }
    }
}
