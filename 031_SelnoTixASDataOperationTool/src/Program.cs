/*
 * Converts the /DATA text using the chosen /OPERATION and, if /OF is given, appends the result to
 * that file. Encoding turns the text into UTF-8 bytes and then into Base64, and decoding reverses
 * this. The CBPASS variants add or strip a "#" marker. On success nothing is printed; on error a
 * message is shown and the program waits for a key.
 */
using System;
using System.IO;
using System.Text;

namespace SelnoTix.ASDataOperationTool
{
    class Program
    {
        static string _operation = "";
        static string _data = "";
        static string _outputFile = "";

        static void Main(string[] args)
        {
            // Switches are matched by prefix. A later duplicate overrides an earlier one, and
            // unmatched arguments are ignored.
            foreach (string s in args)
            {
                if (s.StartsWith("/OPERATION"))
                    _operation = s.Replace("/OPERATION=", "");
                else if (s.StartsWith("/DATA"))
                    _data = s.Replace("/DATA=", "");
                else if (s.StartsWith("/OF"))
                    _outputFile = s.Replace("/OF=", "");
            }

            var result = "";

            // Upper-casing makes the operation name case-insensitive. A missing /OPERATION leaves
            // an empty string, which falls to default.
            switch (_operation.ToUpper()) 
            {
                case "BASE64ENC":
                    result = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(_data));
                    break;
                case "CBPASSENC":
                    var encodedData = System.Text.Encoding.UTF8.GetBytes(_data);
                    // For example, "ab" becomes "#YWI=".
                    result = "#" + Convert.ToBase64String(encodedData);
                    break;
                case "BASE64DEC":
                    var base64EncodedBytes = Convert.FromBase64String(_data);
                    result = System.Text.Encoding.UTF8.GetString(base64EncodedBytes);
                    break;
                case "CBPASSDEC":
                    // Every "#" is removed, not just the leading one. Invalid Base64 then throws
                    // from FromBase64String, and this is not caught here.
                    _data = _data.Replace("#", "");
                    var base64EncodedBytes1 = Convert.FromBase64String(_data);
                    result = System.Text.Encoding.UTF8.GetString(base64EncodedBytes1);
                    break;
                default:
                    Console.WriteLine("Unrecognized function. Use /OPERATION=[operation] to control the behaviour. " +
                        "Argument OPERATION can be one of the following: [ BASE64ENC | BASE64DEC | CBPASSENC | CBPASSDEC ].");
                    Console.ReadKey();
                    return;
             }

            // Without /OF the result is computed but not output.
            if (_outputFile != String.Empty)
            {
                FileStream fs = null;
                try
                {
                    fs = File.Open(_outputFile, FileMode.Append);
                    // No separator is written, so repeated runs on one file run their results
                    // together.
                    byte[] info = Encoding.Default.GetBytes(result);
                    fs.Write(info, 0, info.Length);
                }
                catch 
                {
                    Console.WriteLine("Error: Unable to open output file " + _outputFile + " for writing.");
                    Console.ReadKey();
                    return;
                }
                finally
                {
                    if (fs != null)
                        fs.Close();
                }
            }
        }
    }
}
