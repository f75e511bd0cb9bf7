using System.IO;
using System.Text;

namespace SelnoTix.Utility.TextFieldParser
{
    /// <summary>
    /// Delimited/fixed-width field reader; the parsing is done by the framework's Microsoft.VisualBasic.FileIO.TextFieldParser.
    /// </summary>
    public class TextFieldParser : Microsoft.VisualBasic.FileIO.TextFieldParser
    {
        public TextFieldParser(Stream stream, Encoding defaultEncoding) : base(stream, defaultEncoding)
        {
        }
    }
}
