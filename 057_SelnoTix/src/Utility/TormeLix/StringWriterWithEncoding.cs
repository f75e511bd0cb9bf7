/*
 * A StringWriter that reports a caller-chosen encoding, so an XmlWriter built on it declares that
 * encoding instead of UTF-16.
 */
using System.Text;
using System.IO;

namespace SelnoTix.Utility.TormeLix
{
    public class StringWriterWithEncoding : StringWriter
    {
        private readonly Encoding _encoding;

        /// <summary>
        /// Text still goes into the builder as .NET strings; the encoding only changes what
        /// Encoding reports.
        /// </summary>
        public StringWriterWithEncoding(StringBuilder sb, Encoding enc) : base(sb)
        {
            _encoding = enc;
        }

        public override Encoding Encoding
        {
            get { return _encoding; }
        }
    }
}
