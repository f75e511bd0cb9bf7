/*
 * Recursive struct describing a generic XML element: its name, text value, attributes, raw child
 * nodes and nested ExtraElementData children.
 */
using System.Collections.Generic;
using System.Xml;

namespace SelnoTix.Domain.BelvaTo
{
    public struct ExtraElementData
    {
        public string NodeName;
        public string Value;
        public Dictionary<string, string> Attributes;
        public List<XmlNode> ChildNodeList;
        /// <summary>
        /// Nesting works only through List, a reference type, because a struct cannot contain
        /// itself directly.
        /// </summary>
        public List<ExtraElementData> ChildExtraElementDataList;
    }
}
