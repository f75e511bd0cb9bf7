/*
 * Loads a corporate settings XML file into an in-memory tree of FSettingsTree and FSettingsLeaf
 * items, and writes such a tree back in the same layout. GetAllSettings reads the file through
 * FileLockHelper and walks the root, SettingsDivision and Settings elements, then recurses into
 * nested elements. SaveTree rebuilds that layout with BuildXml and hands the document to
 * FileLockHelper for writing. Both directions throw IOException when FileLockHelper fails to
 * obtain the file.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASIoUtility.FileLockHelper;

namespace SelnoTix.Foundation.ConfigurationsFoundation
{
    public class FCorporateSettings : FFileSettings
    {
        /// <summary>
        /// Element names are shared by loading and saving, so a saved file reads back into the same
        /// tree shape.
        /// </summary>
        private static string DivisionTag = "SettingsDivision";
        private static string SettingsTag = "Settings";
        private readonly string m_corporateSettingsFileName;
        private readonly object m_readFileLockObject = new object();

        public FCorporateSettings(string corporateSettingsFileName) : base(corporateSettingsFileName)
        {
            m_corporateSettingsFileName = corporateSettingsFileName;
        }

        public override FSettingsItem GetAllSettings()
        {
            // The lock serialises reads made through this instance only; SaveTree does not take
            // it.
            lock (m_readFileLockObject)
            {
                // With no argument this call resolves to the overload whose only parameter is an
                // optional FSettingsTree, so the returned root tree has a null parent.
                return LoadSettingsRecursively();
            }
        }

        public override void UpdateValue(FSettingsItem item, string value)
        {
        }

        /// <summary>
        ///     Read XML file and load it into memory
        /// </summary>
        private FSettingsTree LoadSettingsRecursively(FSettingsTree parent = null)
        {
            var fileLockHelper = new FileLockHelper();
            var fileStream = fileLockHelper.WaitForFileLockAndRead(m_corporateSettingsFileName);
            // A null stream is reported as a timeout of the lock wait.
            if (fileStream == null)
                throw new IOException("FileLockHelper.WaitForFileLockAndRead time out for " + m_corporateSettingsFileName);

            var doc = fileStream.ToXmlDocument();
            if (doc.DocumentElement != null)
            {
                // The root element becomes the top tree, named after the element; its children
                // other than SettingsDivision elements and comments are ignored.
                var department = new FSettingsTree(doc.DocumentElement.Name, parent, this);
                if (doc.DocumentElement.HasChildNodes)
                    foreach (XmlNode node in doc.DocumentElement.ChildNodes)
                    {
                        if (node is XmlComment) continue;
                        if (node.Name.Equals(DivisionTag))
                        {
                            FSettingsTree division = new FSettingsTree(node.Attributes["Name"].Value, department, this);
                            department.AddItem(division);
                            // Only the first child node is checked, so a division's settings load
                            // only when Settings is that first child; a comment placed before
                            // Settings leaves the division empty.
                            if (node.HasChildNodes && node.FirstChild.Name.Equals(SettingsTag))
                                foreach (XmlNode subNode in node.FirstChild)
                                {
                                    if (subNode is XmlComment) continue;
                                    FSettingsItem item = LoadSettingsRecursively(subNode, division);

                                    if (item != null) division.AddItem(item);
                                }
                        }
                    }

                return department;
            }

            return null;
        }

        private FSettingsItem LoadSettingsRecursively(XmlNode node, FSettingsTree parent = null)
        {
            // Any element with child nodes becomes a tree, even one holding only text: the text
            // node has no attributes, so it returns null and is dropped, leaving an empty tree.
            if (node.HasChildNodes)
            {
                var tree = new FSettingsTree(node.Name, parent, this);
                foreach (XmlNode subNode in node.ChildNodes)
                {
                    FSettingsItem subItem = LoadSettingsRecursively(subNode, tree);
                    if (subItem != null) tree.AddItem(subItem);
                }
                return tree;
            }

            // A childless node becomes a leaf only when both Key and Value attributes are present;
            // the element name is not checked, so it need not be Setting.
            if (node.Attributes != null && node.Attributes["Key"] != null && node.Attributes["Value"] != null)
                return new FSettingsLeaf(node.Attributes["Key"].Value, node.Attributes["Value"].Value, parent);
            return null;
        }

        public void SaveTree(FSettingsTree settings)
        {
            var document = new XmlDocument();

            //add start node
            var xmlDeclaration = document.CreateXmlDeclaration("1.0", "utf-8", "");
            document.AppendChild(xmlDeclaration);
            XmlNode root = document.CreateElement(settings.Name);
            document.AppendChild(root);

            //add division nodes
            foreach (FSettingsItem item in settings.Items)
            {
                // Each top-level item becomes a SettingsDivision with a Name attribute and a
                // single Settings child, the layout the loader expects.
                XmlNode departmentElement = document.CreateElement(DivisionTag);

                XmlAttribute attribute = document.CreateAttribute("Name");
                attribute.Value = item.Name;
                departmentElement.Attributes.Append(attribute);

                root.AppendChild(departmentElement);

                XmlNode itemSettingsElement = document.CreateElement(SettingsTag);
                departmentElement.AppendChild(itemSettingsElement);
                // A top-level item that is not a tree still gets a division, with an empty
                // Settings element.
                if (item is FSettingsTree)
                    foreach (FSettingsItem subItem in ((FSettingsTree) item).Items)
                        BuildXml(itemSettingsElement, subItem, document);
            }

            var fileLockHelper = new FileLockHelper();
            var xDoc = document.ToXDocument();
            bool res = fileLockHelper.WaitForFileLockAndWrite(m_corporateSettingsFileName, xDoc);
            // A false result from the write is reported as a timeout IOException.
            if (!res)
                throw new IOException("FileLockHelper.WaitForFileLockAndWrite time out for " + m_corporateSettingsFileName);
        }

        private void BuildXml(XmlNode parent, FSettingsItem item, XmlDocument doc)
        {
            if (item is FSettingsLeaf)
            {
                var leaf = (FSettingsLeaf) item;
                XmlNode itemElement = doc.CreateElement("Setting");
                parent.AppendChild(itemElement);

                XmlAttribute attribute = doc.CreateAttribute("Key");
                attribute.Value = leaf.Name;
                itemElement.Attributes.Append(attribute);

                attribute = doc.CreateAttribute("Value");
                // Doubles are written with a dot decimal separator whatever the current culture,
                // so 1.5 formatted as "1,5" is stored as "1.5".
                if (leaf.Value is double)
                    attribute.Value = leaf.Value.ToString().Replace(',', '.');
                else
                    attribute.Value = leaf.Value.ToString();

                itemElement.Attributes.Append(attribute);
                return;
            }

            var tree = (FSettingsTree) item;
            // Trees without items are not written; such an element would reload with no children
            // and no Key attribute and be dropped anyway.
            if (tree.Items.Count > 0)
            {
                XmlNode element = doc.CreateElement(item.Name);
                parent.AppendChild(element);
                foreach (FSettingsItem treeItem in tree.Items) BuildXml(element, treeItem, doc);
            }
        }
    }
} // ns
