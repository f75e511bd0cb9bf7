using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using PdfUtilities;
using Xunit;

namespace SelnoTix.Tests.PdfUtilitiesTests
{
    public class PdfUtilitiesTests
    {
        private static readonly string Dir = Path.Combine(Path.GetTempPath(), "p084", Guid.NewGuid().ToString("N"));

        // The PDFs in the program's output folder, %TEMP%\SELNOTIX\PPS8.
        private static string[] OutputPdfs()
        {
            var outDir = Path.Combine(Path.GetTempPath(), "SELNOTIX", "PPS8");
            return Directory.Exists(outDir) ? Directory.GetFiles(outDir, "*.pdf") : new string[0];
        }

        internal static string PdfText(string file)
        {
            using (var doc = UglyToad.PdfPig.PdfDocument.Open(file))
                return string.Join("\n", doc.GetPages().Select(p => p.Text));
        }

        internal static int PageCount(byte[] pdf)
        {
            using (var doc = UglyToad.PdfPig.PdfDocument.Open(pdf)) return doc.NumberOfPages;
        }

        // The console program turns a text report into a PDF in %TEMP%\SELNOTIX\PPS8; the viewer it then
        // asks for is not there, which is only printed.
        [Fact]
        public void MainWritesThePdfOfTheTextFile()
        {
            var before = OutputPdfs();
            Directory.CreateDirectory(Dir);
            var input = Path.Combine(Dir, "report.txt");
            File.WriteAllText(input, "ROUTE ANALYSIS EKCH ESSA\r\nDIST 0341 NM\r\n");

            typeof(Pdf).Assembly.EntryPoint.Invoke(null, new object[] { new[] { input } });

            var made = OutputPdfs().Except(before).ToList();
            Assert.Single(made);
            Assert.Contains("0341", PdfText(made[0]));
        }

        // No argument or a missing file makes no PDF and throws nothing.
        [Fact]
        public void MainWithoutAnExistingFileDoesNothing()
        {
            var before = OutputPdfs();
            var main = typeof(Pdf).Assembly.EntryPoint;
            main.Invoke(null, new object[] { new string[0] });
            main.Invoke(null, new object[] { new[] { Path.Combine(Dir, "missing.txt") } });

            Assert.Equal(before, OutputPdfs());
        }

        // The text becomes a PDF under a fresh GUID name in the folder given.
        [Fact]
        public void TextBecomesAPdfInTheFolder()
        {
            var file = Pdf.PdfFromPpsTextFormatText("WX EKCH 121220Z 24012KT\r\nNOTAM A1234/24 RWY 04L CLSD", Dir);

            Assert.True(File.Exists(file));
            Assert.True(Guid.TryParse(Path.GetFileNameWithoutExtension(file), out _));
            var text = PdfText(file);
            Assert.Contains("24012KT", text);
            Assert.Contains("A1234/24", text);
        }

        // None gives null, one is handed back as is, three become one PDF with all their pages.
        [Fact]
        public void MergeJoinsThePages()
        {
            Assert.Null(Pdf.Merge(new List<byte[]>()));
            var one = File.ReadAllBytes(Pdf.PdfFromPpsTextFormatText("FIRST", Dir));
            Assert.Same(one, Pdf.Merge(new List<byte[]> { one }));
            var two = File.ReadAllBytes(Pdf.PdfFromPpsTextFormatText("SECOND", Dir));
            var three = File.ReadAllBytes(Pdf.PdfFromPpsTextFormatText("THIRD", Dir));

            var merged = Pdf.Merge(new List<byte[]> { one, two, three });

            Assert.Equal(3, PageCount(merged));
            var file = Path.Combine(Dir, "merged.pdf");
            File.WriteAllBytes(file, merged);
            var text = PdfText(file);
            Assert.True(text.IndexOf("FIRST") < text.IndexOf("SECOND") && text.IndexOf("SECOND") < text.IndexOf("THIRD"));
        }
    }
}
