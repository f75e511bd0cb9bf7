/*
 * Checks the data operation tool as a separate process run under mono. The tests pass /OPERATION,
 * /DATA and /OF switches, feed it standard input, and check either the output file it writes or
 * the text it prints.
 */
using System.Diagnostics;
using System.IO;
using Xunit;

namespace SelnoTix.Tests.ASDataOperationTool
{
    public class DataOperationToolTests
    {
        static string Run(string stdin, params string[] args)
        {
            // The executable is expected next to the test assembly.
            var exe = Path.Combine(Path.GetDirectoryName(typeof(DataOperationToolTests).Assembly.Location), "SelnoTixASDataOperationTool.exe");
            // All three streams are redirected so the input can be supplied and the output
            // captured, which requires UseShellExecute to be false.
            var psi = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", args))
            {
                UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true, RedirectStandardError = true
            };
            using (var p = Process.Start(psi))
            {
                try { p.StandardInput.Write(stdin); p.StandardInput.Close(); }
                catch (IOException) { } // the program may end before it reads its input
                // Both output streams are read to the end before WaitForExit. Waiting is capped at
                // 30 seconds so a hung tool fails the test instead of blocking it.
                var output = p.StandardOutput.ReadToEnd() + p.StandardError.ReadToEnd();
                Assert.True(p.WaitForExit(30000));
                return output;
            }
        }

        static string RunToFile(string operation, string data)
        {
            // GetTempFileName creates the file, and deleting it means the content read afterwards
            // is only what the tool wrote.
            var file = Path.GetTempFileName();
            File.Delete(file);
            // Each switch is quoted as a whole so that spaces in the data or the path stay within
            // one argument.
            Run("", "/OPERATION=" + operation, "\"/DATA=" + data + "\"", "\"/OF=" + file + "\"");
            var text = File.ReadAllText(file);
            File.Delete(file);
            return text;
        }

        [Fact]
        public void Base64EncodeAndDecodeRoundTrip()
        {
            Assert.Equal("aGVsbG8gd29ybGQ=", RunToFile("BASE64ENC", "hello world"));
            Assert.Equal("hello world", RunToFile("base64dec", "aGVsbG8gd29ybGQ="));
        }

        [Fact]
        public void CrewBriefingPasswordCarriesHashPrefix()
        {
            // The result is the Base64 of "secret" prefixed with '#'. Decoding takes the same
            // prefixed form back to "secret".
            Assert.Equal("#c2VjcmV0", RunToFile("CBPASSENC", "secret"));
            Assert.Equal("secret", RunToFile("CBPASSDEC", "#c2VjcmV0"));
        }

        [Fact]
        public void ResultsAreAppendedWithoutNewline()
        {
            var file = Path.GetTempFileName();
            Run("", "/OPERATION=BASE64ENC", "/DATA=a", "\"/OF=" + file + "\"");
            Run("", "/OPERATION=BASE64ENC", "/DATA=b", "\"/OF=" + file + "\"");
            // The second run appends to the first: "a" gives "YQ==" and "b" gives "Yg==", with
            // nothing in between.
            Assert.Equal("YQ==Yg==", File.ReadAllText(file));
            File.Delete(file);
        }

        [Fact]
        public void UnknownOperationPrintsUsage()
        {
            // ROT13 is not one of the four listed operations, so the tool prints its usage text.
            var output = Run("x", "/OPERATION=ROT13", "/DATA=a");
            Assert.Contains("Unrecognized function", output);
            Assert.Contains("BASE64ENC | BASE64DEC | CBPASSENC | CBPASSDEC", output);
        }
    }
}
