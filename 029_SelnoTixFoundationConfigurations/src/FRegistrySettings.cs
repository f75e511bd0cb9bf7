using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Microsoft.Win32;
using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;

namespace SelnoTix.Foundation.ConfigurationsFoundation
{
    /// <summary>
    /// A store whose whole content is one tree. Through this base GetAllSettings gives the tree as
    /// an FSettingsItem; the registry store gives the same tree typed as FSettingsTree.
    /// </summary>
    public abstract class FTreeSettings : FSettings
    {
        public sealed override FSettingsItem GetAllSettings()
        {
            return ReadTree();
        }

        protected abstract FSettingsTree ReadTree();
    }

    /// <summary>
    /// Settings kept under one registry key (path below a hive). A missing key is created when
    /// forceMissingPath is set, otherwise opening it throws SolroTecException. The key is read
    /// through Root, opened writeable or not; writes open the key they change for writing. Every
    /// registry failure comes out as SolroTecException.
    /// </summary>
    public class FRegistrySettings : FTreeSettings
    {
        private const string RegFileHeader = "Windows Registry Editor Version 5.00";
        private readonly RegistryKey m_BaseKey;
        private readonly string m_Path;

        protected FRegistrySettings(RegistryKey baseKey, string path, bool forceMissingPath = false, bool writeable = false)
        {
            m_BaseKey = baseKey;
            m_Path = path;
            Root = Run("open", () => baseKey.OpenSubKey(path, writeable) ?? (forceMissingPath ? baseKey.CreateSubKey(path) : null));
            if (Root == null)
                throw new SolroTecException(string.Format("Registry key '{0}' not found.", KeyName));
        }

        protected RegistryKey Root { get; }

        private string KeyName
        {
            get { return m_BaseKey.Name + "\\" + m_Path; }
        }

        /// <summary>
        /// Reads the key with all its values and subkeys. The top of the tree is named after the
        /// whole key (hive included); each value becomes a leaf carrying its registry type.
        /// </summary>
        public new FSettingsTree GetAllSettings()
        {
            return ReadTree();
        }

        protected override FSettingsTree ReadTree()
        {
            return Run("read", () =>
            {
                var tree = new FSettingsTree(Root.Name, null, this);
                ReadKey(Root, tree);
                return tree;
            });
        }

        private static void ReadKey(RegistryKey key, FSettingsTree tree)
        {
            foreach (string name in key.GetValueNames())
                tree.AddItem(new FSettingsLeaf(name, key.GetValue(name), key.GetValueKind(name), tree));
            foreach (string name in key.GetSubKeyNames())
                using (RegistryKey subKey = key.OpenSubKey(name))
                {
                    var subTree = new FSettingsTree(name, tree);
                    ReadKey(subKey, subTree);
                    tree.AddItem(subTree);
                }
        }

        /// <summary>
        /// A leaf's value is set to the text (in the leaf's registry type) and written.
        /// </summary>
        public override void UpdateValue(FSettingsItem item, string value)
        {
            var leaf = item as FSettingsLeaf;
            if (leaf == null)
                return;
            RegistryValueKind kind = leaf.ValueKind;
            leaf.Value = ToRegistryValue(value, ref kind);
            WriteSettings(leaf);
        }

        /// <summary>
        /// Writes an item under this store's key, at the item's place below the top of its own
        /// tree: a leaf as a value of the key of its group, a group as a key with all its items.
        /// The item may come from another store, which copies it here.
        /// </summary>
        public void WriteSettings(FSettingsItem item)
        {
            var tree = item as FSettingsTree;
            Run("write", () => WriteItem(item, RelativePath(tree ?? item.Parent)));
            Changed();
        }

        /// <summary>
        /// Removes this store's key with everything below it.
        /// </summary>
        public void DeleteSettings()
        {
            Run("delete", () => m_BaseKey.DeleteSubKeyTree(m_Path));
            Changed();
        }

        internal void DeleteTree(FSettingsTree tree)
        {
            string path = RelativePath(tree);
            if (path.Length == 0)
            {
                DeleteSettings();
                return;
            }
            Run("delete", () => m_BaseKey.DeleteSubKeyTree(m_Path + "\\" + path));
            Changed();
        }

        /// <summary>
        /// Saves the key with all below it as a .reg file (UTF-16, version 5.00 format).
        /// </summary>
        public void ExportToFile(string fileName)
        {
            var text = new StringBuilder(RegFileHeader + "\r\n");
            Run("export", () => ExportKey(Root, text));
            File.WriteAllText(fileName, text.ToString(), Encoding.Unicode);
        }

        /// <summary>
        /// Writes the keys and values of a .reg file made by ExportToFile into the registry.
        /// </summary>
        public static void ImportFromFile(string fileName)
        {
            RegistryKey key = null;
            try
            {
                foreach (string raw in File.ReadAllLines(fileName))
                {
                    string line = raw.Trim();
                    if (line.StartsWith("[") && line.EndsWith("]"))
                    {
                        key?.Dispose();
                        key = CreateKey(line.Substring(1, line.Length - 2));
                        FSettingsController.Instance().OnRegistryChanged(key.Name);
                    }
                    else if (key != null && (line.StartsWith("\"") || line.StartsWith("@=")))
                    {
                        int index = 0;
                        string name = line[0] == '@' ? "" : ReadQuoted(line, ref index);
                        RegistryValueKind kind;
                        object value = ParseValue(line.Substring(line.IndexOf('=', index) + 1), out kind);
                        key.SetValue(name, value, kind);
                    }
                }
            }
            catch (Exception ex) when (!(ex is SolroTecException))
            {
                throw new SolroTecException(string.Format("Unable to import registry file '{0}': {1}", fileName, ex.Message), ex);
            }
            finally
            {
                key?.Dispose();
            }
        }

        private void WriteItem(FSettingsItem item, string path)
        {
            using (RegistryKey key = m_BaseKey.CreateSubKey(path.Length == 0 ? m_Path : m_Path + "\\" + path))
            {
                var leaf = item as FSettingsLeaf;
                if (leaf != null)
                {
                    RegistryValueKind kind = leaf.ValueKind;
                    object value = ToRegistryValue(leaf.Value, ref kind);
                    key.SetValue(leaf.Name, value, kind);
                    return;
                }
            }
            foreach (FSettingsItem subItem in ((FSettingsTree)item).Items)
                WriteItem(subItem, subItem is FSettingsTree ? Combine(path, subItem.Name) : path);
        }

        /// <summary>
        /// The key path of a group below the top of its tree; "" for the top itself.
        /// </summary>
        private static string RelativePath(FSettingsTree tree)
        {
            var names = new List<string>();
            for (FSettingsTree node = tree; node != null && node.Parent != null; node = node.Parent)
                names.Insert(0, node.Name);
            return string.Join("\\", names);
        }

        private static string Combine(string path, string name)
        {
            return path.Length == 0 ? name : path + "\\" + name;
        }

        /// <summary>
        /// Brings a value into the form its registry type takes (a DWORD from a bool, an enum or
        /// a number's text, and so on); an unknown type follows the registry's rule.
        /// </summary>
        private static object ToRegistryValue(object value, ref RegistryValueKind kind)
        {
            if (kind == RegistryValueKind.Unknown)
                kind = FSettingsLeaf.KindOf(value);
            switch (kind)
            {
                case RegistryValueKind.DWord:
                    return Convert.ToInt32(value, CultureInfo.InvariantCulture);
                case RegistryValueKind.QWord:
                    return Convert.ToInt64(value, CultureInfo.InvariantCulture);
                case RegistryValueKind.String:
                case RegistryValueKind.ExpandString:
                    return Convert.ToString(value, CultureInfo.InvariantCulture);
                case RegistryValueKind.MultiString:
                    return value as string[] ?? new[] { Convert.ToString(value, CultureInfo.InvariantCulture) };
                default:
                    return value;
            }
        }

        private void Changed()
        {
            FSettingsController.Instance().OnRegistryChanged(KeyName);
        }

        private T Run<T>(string action, Func<T> registryCall)
        {
            try
            {
                return registryCall();
            }
            catch (Exception ex) when (!(ex is SolroTecException))
            {
                throw new SolroTecException(string.Format("Unable to {0} registry key '{1}': {2}", action, KeyName, ex.Message), ex);
            }
        }

        private void Run(string action, Action registryCall)
        {
            Run(action, () => { registryCall(); return true; });
        }

        private static void ExportKey(RegistryKey key, StringBuilder text)
        {
            text.Append("\r\n[").Append(key.Name).Append("]\r\n");
            foreach (string name in key.GetValueNames())
            {
                text.Append(name.Length == 0 ? "@" : Quote(name)).Append('=');
                object value = key.GetValue(name, null, RegistryValueOptions.DoNotExpandEnvironmentNames);
                switch (key.GetValueKind(name))
                {
                    case RegistryValueKind.String:
                        text.Append(Quote((string)value));
                        break;
                    case RegistryValueKind.DWord:
                        text.Append("dword:").Append(((int)value).ToString("x8"));
                        break;
                    case RegistryValueKind.QWord:
                        text.Append("hex(b):").Append(Hex(BitConverter.GetBytes((long)value)));
                        break;
                    case RegistryValueKind.ExpandString:
                        text.Append("hex(2):").Append(Hex(Encoding.Unicode.GetBytes((string)value + "\0")));
                        break;
                    case RegistryValueKind.MultiString:
                        text.Append("hex(7):").Append(Hex(Encoding.Unicode.GetBytes(string.Concat(((string[])value).Select(s => s + "\0")) + "\0")));
                        break;
                    default:
                        text.Append("hex:").Append(Hex((byte[])value));
                        break;
                }
                text.Append("\r\n");
            }
            foreach (string name in key.GetSubKeyNames())
                using (RegistryKey subKey = key.OpenSubKey(name))
                    ExportKey(subKey, text);
        }

        private static RegistryKey CreateKey(string fullName)
        {
            int split = fullName.IndexOf('\\');
            string hiveName = split < 0 ? fullName : fullName.Substring(0, split);
            RegistryHive hive;
            if (hiveName == Registry.CurrentUser.Name)
                hive = RegistryHive.CurrentUser;
            else if (hiveName == Registry.LocalMachine.Name)
                hive = RegistryHive.LocalMachine;
            else
                throw new SolroTecException(string.Format("Registry hive '{0}' is not supported.", hiveName));
            RegistryKey baseKey = RegistryKey.OpenBaseKey(hive, RegistryView.Default);
            return split < 0 ? baseKey : baseKey.CreateSubKey(fullName.Substring(split + 1));
        }

        private static object ParseValue(string text, out RegistryValueKind kind)
        {
            if (text.StartsWith("\""))
            {
                int index = 0;
                kind = RegistryValueKind.String;
                return ReadQuoted(text, ref index);
            }
            if (text.StartsWith("dword:"))
            {
                kind = RegistryValueKind.DWord;
                return unchecked((int)Convert.ToUInt32(text.Substring(6), 16));
            }
            int colon = text.IndexOf(':');
            byte[] bytes = text.Substring(colon + 1).Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(b => Convert.ToByte(b.Trim(), 16)).ToArray();
            switch (text.Substring(0, colon))
            {
                case "hex(b)":
                    kind = RegistryValueKind.QWord;
                    return BitConverter.ToInt64(bytes, 0);
                case "hex(2)":
                    kind = RegistryValueKind.ExpandString;
                    return Encoding.Unicode.GetString(bytes).TrimEnd('\0');
                case "hex(7)":
                    kind = RegistryValueKind.MultiString;
                    string joined = Encoding.Unicode.GetString(bytes);
                    return joined.Length < 2 ? new string[0] : joined.Substring(0, joined.Length - 2).Split('\0');
                default:
                    kind = RegistryValueKind.Binary;
                    return bytes;
            }
        }

        private static string Quote(string text)
        {
            return "\"" + text.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
        }

        /// <summary>
        /// Reads a quoted, backslash-escaped string starting at index; index ends after the
        /// closing quote.
        /// </summary>
        private static string ReadQuoted(string line, ref int index)
        {
            var result = new StringBuilder();
            for (index++; index < line.Length && line[index] != '"'; index++)
            {
                if (line[index] == '\\' && index + 1 < line.Length)
                    index++;
                result.Append(line[index]);
            }
            index++;
            return result.ToString();
        }

        private static string Hex(byte[] bytes)
        {
            return string.Join(",", bytes.Select(b => b.ToString("x2")));
        }
    }
}
