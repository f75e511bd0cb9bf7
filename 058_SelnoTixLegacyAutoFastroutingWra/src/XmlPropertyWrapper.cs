/*
 * Builds one XML element as text. The name is fixed at construction, AppendValue adds
 * already-formatted content, and ToString wraps that content in start and end tags followed by a
 * line break.
 */
using System;
using System.Text;

namespace SelnoTix.Legacy.AutoFastroutingWrapper
{
    internal class XmlPropertyWrapper
    {
        public string PropertyName { get; }
        public string Value { get; set; }

        public XmlPropertyWrapper(string propertyName)
        {
            PropertyName = propertyName;
        }

        public XmlPropertyWrapper(string propertyName, string value) : this(propertyName)
        {
            Value = value;
        }

        public override string ToString()
        {
            var sb = new StringBuilder("<" + PropertyName + ">");
            // A null or empty value gives an empty element such as <Name></Name>. Neither the name
            // nor the value is escaped here, so escaping is left to the caller.
            if (!string.IsNullOrEmpty(Value))
            {
                sb.Append(Value);
            }
            sb.AppendLine("</" + PropertyName + ">");
            return sb.ToString();
        }

        public void AppendValue(string propertyValue)
        {
            var sb = new StringBuilder(Value ?? String.Empty);
            sb.Append(propertyValue ?? String.Empty);
            Value = sb.ToString();
        }
    }
}
