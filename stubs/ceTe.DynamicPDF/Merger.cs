// Stand-in for ceTe DynamicPDF Merger (see Document.cs): existing PDF files read by PdfPig, their pages copied
// into new documents (with elements drawn on top) or placed scaled and turned on another page.
using System;
using System.IO;
using UglyToad.PdfPig.Graphics.Operations.SpecialGraphicsState;
using UglyToad.PdfPig.Writer;
using ceTe.DynamicPDF.PageElements;

namespace ceTe.DynamicPDF.Merger
{
    public class MergeOptions
    {
        public static MergeOptions All { get; } = new MergeOptions();
    }

    /// <summary>An existing PDF, kept as its bytes.</summary>
    public class PdfDocument
    {
        internal readonly byte[] Data;

        public PdfDocument(string filePath) : this(File.ReadAllBytes(filePath)) { }
        public PdfDocument(Stream stream) : this(Image.ReadAll(stream)) { }
        public PdfDocument(byte[] data)
        {
            Data = data;
            using (var doc = UglyToad.PdfPig.PdfDocument.Open(data))
            {
                var pages = new PdfPage[doc.NumberOfPages];
                for (int i = 0; i < pages.Length; i++)
                {
                    var p = doc.GetPage(i + 1);
                    pages[i] = new PdfPage(this, i + 1, (float)p.Width, (float)p.Height);
                }
                Pages = new PdfPageList(pages);
                Title = doc.Information.Title;
                Author = doc.Information.Author;
                Creator = doc.Information.Creator;
            }
        }

        /// <summary>The document information's title, author and creating program (null where the file names none).</summary>
        public string Title { get; }
        public string Author { get; }
        public string Creator { get; }

        public PdfPageList Pages { get; }

        /// <summary>The page with the given number, counted from 1.</summary>
        public PdfPage GetPage(int pageNumber) => Pages[pageNumber - 1];
    }

    public class PdfPageList
    {
        private readonly PdfPage[] _pages;
        internal PdfPageList(PdfPage[] pages) { _pages = pages; }
        public int Count => _pages.Length;
        public PdfPage this[int index] => _pages[index];
    }

    public class PdfPage
    {
        internal PdfPage(PdfDocument document, int number, float width, float height)
        {
            Document = document; PageNumber = number; Width = width; Height = height;
        }
        internal PdfDocument Document { get; }
        public int PageNumber { get; }
        public float Width { get; }
        public float Height { get; }
    }

    /// <summary>A page of an existing PDF; elements added to it are drawn over its content.</summary>
    public class ImportedPage : Page
    {
        private readonly PdfPage _source;

        public ImportedPage(string filePath, int pageNumber) : this(new PdfDocument(filePath).GetPage(pageNumber)) { }
        public ImportedPage(PdfPage page) : base(page.Width, page.Height, 0) { _source = page; }

        internal override PdfPageBuilder CreatePage(DrawContext ctx) =>
            ctx.Builder.AddPage(ctx.Open(_source.Document.Data), _source.PageNumber);
    }

    /// <summary>
    /// A page of an existing PDF drawn as an element, scaled and turned clockwise by Angle degrees. X and Y
    /// move its centre from the centre of the page it is on, so (0, 0) centres it there.
    /// </summary>
    public class ImportedPageData : PageElement
    {
        private readonly PdfPage _source;

        public ImportedPageData(PdfPage page, float x, float y, float scale)
        {
            _source = page; X = x; Y = y; Scale = scale;
        }
        public float X { get; set; }
        public float Y { get; set; }
        public float Scale { get; }
        public float Angle { get; set; }
        public float Width => _source.Width * Scale;
        public float Height => _source.Height * Scale;

        internal override void Draw(DrawContext ctx, float offsetX, float offsetY)
        {
            var pb = ctx.PageBuilder;
            var page = ctx.Page.Dimensions;
            double rad = -Angle * Math.PI / 180, a = Math.Cos(rad) * Scale, b = Math.Sin(rad) * Scale;
            double cx = page.Width / 2 + X + offsetX, cy = page.Height / 2 - Y - offsetY;
            double w2 = _source.Width / 2, h2 = _source.Height / 2;
            pb.NewContentStreamAfter();
            pb.CurrentStream.Operations.Add(Push.Value);
            pb.CurrentStream.Operations.Add(new ModifyCurrentTransformationMatrix(new[] { a, b, -b, a, cx - (a * w2 - b * h2), cy - (b * w2 + a * h2) }));
            var doc = ctx.Open(_source.Document.Data);
            pb.CopyFrom(doc.GetPage(_source.PageNumber));
            pb.NewContentStreamAfter();
            pb.CurrentStream.Operations.Add(Pop.Value);
        }
    }

    /// <summary>A document made of the pages of existing PDFs; pages and elements can be added to it.</summary>
    public class MergeDocument : Document
    {
        public MergeDocument() { }
        public MergeDocument(string filePath) : this(new PdfDocument(filePath)) { }
        public MergeDocument(PdfDocument document) { Append(document); }
        public MergeDocument(PdfDocument document, MergeOptions options) { Append(document, options); }

        public void Append(PdfDocument document) => Append(document, MergeOptions.All);
        public void Append(PdfDocument document, MergeOptions options)
        {
            for (int i = 1; i <= document.Pages.Count; i++) Pages.Add(new ImportedPage(document.GetPage(i)));
        }
        public void Append(string filePath) => Append(new PdfDocument(filePath));

        public static MergeDocument Merge(PdfDocument first, MergeOptions firstOptions, PdfDocument second, MergeOptions secondOptions)
        {
            var merged = new MergeDocument(first, firstOptions);
            merged.Append(second, secondOptions);
            return merged;
        }

        public static MergeDocument Merge(string firstFile, string secondFile) =>
            Merge(new PdfDocument(firstFile), MergeOptions.All, new PdfDocument(secondFile), MergeOptions.All);
    }
}
