using System;
using System.Globalization;
using Microsoft.Win32;

namespace SelnoTix.Foundation.ConfigurationsFoundation
{
    /// <summary>
    /// A named value. ValueKind is the registry type it is stored with; without one it follows the
    /// registry's own rule: int is a DWORD, string[] a multi-string, byte[] binary, anything else a
    /// string.
    /// </summary>
    public class FSettingsLeaf : FSettingsItem
    {
        public FSettingsLeaf(string name, object value, FSettingsTree parent)
            : this(name, value, KindOf(value), parent)
        {
        }

        public FSettingsLeaf(string name, object value, RegistryValueKind valueKind, FSettingsTree parent)
            : base(name, parent, null)
        {
            Value = value;
            ValueKind = valueKind;
        }

        public object Value { get; set; }

        public RegistryValueKind ValueKind { get; set; }

        public override ItemType Type
        {
            get { return ItemType.Leaf; }
        }

        public string GetStringValue()
        {
            return Value == null ? null : Convert.ToString(Value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Sets the value and writes it through the leaf's store.
        /// </summary>
        public void UpdateValue(string value)
        {
            Source.UpdateValue(this, value);
        }

        internal static RegistryValueKind KindOf(object value)
        {
            if (value is int) return RegistryValueKind.DWord;
            if (value is string[]) return RegistryValueKind.MultiString;
            if (value is byte[]) return RegistryValueKind.Binary;
            return RegistryValueKind.String;
        }
    }
}
