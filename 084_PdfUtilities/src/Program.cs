/*
 * Command-line entry point that reads the text file named by the first argument, converts it to a
 * PDF under the temp folder's SELNOTIX/PPS8 subfolder, and passes the resulting file to
 * Process.Start. Any exception is written to the console and the run ends without opening
 * anything.
 */
using System;
using System.IO;
using System.Diagnostics;

namespace PdfUtilities
{
    class Program
    {
        static void Main(string[] args)
        {
            try{
                if (args.Length < 1)
                    return;
            
                GenerateAndOpenPdf(args[0]);
            }
            catch (Exception e)
            {
                //for debug
                Console.WriteLine(e);
            }

        }

        static void GenerateAndOpenPdf(string inputFilename)
        {
            if (!File.Exists(inputFilename))
		        return;

            string outfile = null;
            try
            {
                string tempDir = Path.Combine(Path.GetTempPath(), "SELNOTIX", "PPS8");
                outfile = Pdf.PdfFromPpsTextFormatText(File.ReadAllText(inputFilename), tempDir);
            }
            catch (Exception e)
            {
                //for debug
                Console.WriteLine(e);
                return;
            }

            // The output is started only when the conversion returned a name that exists on disk.
            if (String.IsNullOrEmpty(outfile))
                return;

            if (!File.Exists(outfile))
                return;

            Process.Start(outfile);
        }
    }
}
