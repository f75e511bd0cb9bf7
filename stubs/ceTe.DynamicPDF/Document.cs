// Stand-in for ceTe DynamicPDF Generator (commercial, not to be had): only the members that parts 016, 036, 077,
// 079 and 084 call. Documents, pages and page elements are kept as objects and written by PdfPig (NuGet) as real
// PDF files with the standard 14 fonts, so the placed text can be read back. The licence key is kept, no key
// is needed. PdfPig writes no encryption: the StandardSecurity flags are kept on the document, not in the file.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using UglyToad.PdfPig.Core;
using UglyToad.PdfPig.Fonts.Standard14Fonts;
using UglyToad.PdfPig.Outline;
using UglyToad.PdfPig.Outline.Destinations;
using UglyToad.PdfPig.Writer;
using PigDocument = UglyToad.PdfPig.PdfDocument;

namespace ceTe.DynamicPDF
{
    public enum PageSize { Letter, A4, A3 }
    public enum PageOrientation { Portrait, Landscape }
    public enum TextAlign { Left, Center, Right, Justify }

    public class Document
    {
        public static string LicenseKey { get; private set; }
        /// <summary>
        /// Any key is kept and the result is always true, even for null or empty text; DynamicPDF's
        /// AddLicense returns whether the key was accepted.
        /// </summary>
        public static bool AddLicense(string key) { LicenseKey = key; return true; }

        public PageList Pages { get; } = new PageList();
        public string Creator { get; set; }
        public string Author { get; set; }
        public string Title { get; set; }
        public Security Security { get; set; }
        public Template Template { get; set; }

        public void Draw(string filePath) => File.WriteAllBytes(filePath, Draw());
        public void Draw(Stream stream) { var b = Draw(); stream.Write(b, 0, b.Length); }

        public byte[] Draw()
        {
            using (var ctx = new DrawContext())
            {
                var builder = ctx.Builder;
                if (!string.IsNullOrEmpty(Title)) builder.DocumentInformation.Title = Title;
                if (!string.IsNullOrEmpty(Author)) builder.DocumentInformation.Author = Author;
                if (!string.IsNullOrEmpty(Creator)) builder.DocumentInformation.Creator = Creator;
                foreach (Page page in Pages)
                {
                    ctx.Begin(page, page.CreatePage(ctx));
                    if (Template != null) Template.Elements.Draw(ctx, 0, 0);
                    page.Elements.Draw(ctx, 0, 0);
                }
                if (ctx.Bookmarks.Count > 0) builder.Bookmarks = new Bookmarks(ctx.Bookmarks);
                return builder.Build();
            }
        }
    }

    public class PageList : IEnumerable
    {
        private readonly List<Page> _pages = new List<Page>();
        public void Add(Page page) => _pages.Add(page);
        public int Count => _pages.Count;
        public Page this[int index] => _pages[index];
        public IEnumerator GetEnumerator() => _pages.GetEnumerator();
    }

    public class PageDimensions
    {
        public float Width { get; set; }
        public float Height { get; set; }
        public float LeftMargin { get; set; }
        public float TopMargin { get; set; }
        public float RightMargin { get; set; }
        public float BottomMargin { get; set; }
        public float Body => Width - LeftMargin - RightMargin;
    }

    public class Page
    {
        public Page() : this(PageSize.Letter, PageOrientation.Portrait, 50) { }
        public Page(PageSize size, PageOrientation orientation) : this(size, orientation, 50) { }
        public Page(PageSize size, PageOrientation orientation, float margins)
        {
            float w = size == PageSize.A3 ? 842 : size == PageSize.A4 ? 595 : 612, h = size == PageSize.A3 ? 1191 : size == PageSize.A4 ? 842 : 792;
            if (orientation == PageOrientation.Landscape) { var t = w; w = h; h = t; }
            Dimensions = new PageDimensions { Width = w, Height = h, LeftMargin = margins, TopMargin = margins, RightMargin = margins, BottomMargin = margins };
        }
        public Page(float width, float height, float margins)
        {
            Dimensions = new PageDimensions { Width = width, Height = height, LeftMargin = margins, TopMargin = margins, RightMargin = margins, BottomMargin = margins };
        }
        public PageDimensions Dimensions { get; protected set; }
        public Group Elements { get; } = new Group();

        internal virtual PdfPageBuilder CreatePage(DrawContext ctx) => ctx.Builder.AddPage(Dimensions.Width, Dimensions.Height);
    }

    public class Template
    {
        public Group Elements { get; } = new Group();
    }

    public abstract class PageElement
    {
        internal abstract void Draw(DrawContext ctx, float offsetX, float offsetY);
    }

    public class Group : PageElement, IEnumerable
    {
        private readonly List<PageElement> _elements = new List<PageElement>();
        public void Add(PageElement element) => _elements.Add(element);
        public int Count => _elements.Count;
        public IEnumerator GetEnumerator() => _elements.GetEnumerator();
        internal override void Draw(DrawContext ctx, float offsetX, float offsetY)
        {
            foreach (var e in _elements) e.Draw(ctx, offsetX, offsetY);
        }
    }

    public abstract class Security { }

    public class StandardSecurity : Security
    {
        public bool AllowPrint { get; set; } = true;
        public bool AllowEdit { get; set; } = true;
        public bool AllowCopy { get; set; } = true;
    }

    public abstract class Color
    {
        internal abstract byte[] ToRgb();
    }

    public class RgbColor : Color
    {
        private readonly float _r, _g, _b;
        public RgbColor(float red, float green, float blue) { _r = red; _g = green; _b = blue; }
        internal override byte[] ToRgb() => new[] { (byte)(_r * 255), (byte)(_g * 255), (byte)(_b * 255) };
        public static RgbColor Red => new RgbColor(1, 0, 0);
        public static RgbColor Black => new RgbColor(0, 0, 0);
        public static RgbColor Blue => new RgbColor(0, 0, 1);
    }

    public class Grayscale : Color
    {
        private readonly float _gray;
        public Grayscale(float gray) { _gray = gray; }
        internal override byte[] ToRgb() => new[] { (byte)(_gray * 255), (byte)(_gray * 255), (byte)(_gray * 255) };
        public static Grayscale Black => new Grayscale(0);
        public static Grayscale White => new Grayscale(1);
        public static Grayscale LightGrey => new Grayscale(0.83f);
    }

    public class CmykColor : Color
    {
        private readonly float _c, _m, _y, _k;
        public CmykColor(float cyan, float magenta, float yellow, float black) { _c = cyan; _m = magenta; _y = yellow; _k = black; }
        internal override byte[] ToRgb() => new[]
        {
            (byte)(255 * (1 - _c) * (1 - _k)), (byte)(255 * (1 - _m) * (1 - _k)), (byte)(255 * (1 - _y) * (1 - _k))
        };
        public static CmykColor Black => new CmykColor(0, 0, 0, 1);
        public static CmykColor White => new CmykColor(0, 0, 0, 0);
        public static CmykColor Red => new CmykColor(0, 1, 1, 0);
        public static CmykColor Blue => new CmykColor(1, 1, 0, 0);
        public static CmykColor Gainsboro => new CmykColor(0, 0, 0, 0.14f);
        public static CmykColor LightGrey => new CmykColor(0, 0, 0, 0.17f);
        public static CmykColor DarkGray => new CmykColor(0, 0, 0, 0.34f);
        public static CmykColor Gray => new CmykColor(0, 0, 0, 0.5f);
    }

    /// <summary>A standard font as the form elements take it; the standard fonts of Font are of this kind.</summary>
    public class FormFont : Font
    {
        internal FormFont(Standard14Font standard) : base(standard) { }
    }

    public class Font
    {
        internal readonly Standard14Font Standard;
        private protected Font(Standard14Font standard) { Standard = standard; }

        public static FormFont Helvetica { get; } = new FormFont(Standard14Font.Helvetica);
        public static FormFont HelveticaBold { get; } = new FormFont(Standard14Font.HelveticaBold);
        public static FormFont HelveticaOblique { get; } = new FormFont(Standard14Font.HelveticaOblique);
        public static FormFont HelveticaBoldOblique { get; } = new FormFont(Standard14Font.HelveticaBoldOblique);
        public static FormFont Courier { get; } = new FormFont(Standard14Font.Courier);
        public static FormFont CourierBold { get; } = new FormFont(Standard14Font.CourierBold);
        public static FormFont ZapfDingbats { get; } = new FormFont(Standard14Font.ZapfDingbats);

        internal double Ascent => Standard14.GetAdobeFontMetrics(Standard).Ascender / 1000.0;

        /// <summary>Width in points of the text at the size, from the font's metrics.</summary>
        public float GetTextWidth(string text, float fontSize) => (float)Measurer.Width(this, Printable(text), fontSize);

        /// <summary>The text with each character that the font cannot show replaced by '?'.</summary>
        internal string Printable(string text)
        {
            if (string.IsNullOrEmpty(text)) return string.Empty;
            var chars = text.ToCharArray();
            for (int i = 0; i < chars.Length; i++)
                if (chars[i] < ' ' || !Measurer.CanShow(this, chars[i])) chars[i] = chars[i] == '\t' ? ' ' : '?';
            return new string(chars);
        }

        private static class Measurer
        {
            private static readonly object Lock = new object();
            private static readonly PdfDocumentBuilder Builder = new PdfDocumentBuilder();
            private static readonly PdfPageBuilder Page = Builder.AddPage(100, 100);
            private static readonly Dictionary<Standard14Font, PdfDocumentBuilder.AddedFont> Fonts = new Dictionary<Standard14Font, PdfDocumentBuilder.AddedFont>();
            private static readonly Dictionary<string, bool> Shown = new Dictionary<string, bool>();

            private static PdfDocumentBuilder.AddedFont Get(Font font)
            {
                if (!Fonts.TryGetValue(font.Standard, out var f)) Fonts[font.Standard] = f = Builder.AddStandard14Font(font.Standard);
                return f;
            }

            internal static bool CanShow(Font font, char c)
            {
                lock (Lock)
                {
                    var key = font.Standard + ":" + c;
                    if (!Shown.TryGetValue(key, out var ok))
                    {
                        try { Page.MeasureText(c.ToString(), 10, new PdfPoint(0, 0), Get(font)); ok = true; }
                        catch (Exception) { ok = false; }
                        Shown[key] = ok;
                    }
                    return ok;
                }
            }

            internal static double Width(Font font, string text, double size)
            {
                if (text.Length == 0) return 0;
                lock (Lock)
                {
                    var letters = Page.MeasureText(text, size, new PdfPoint(0, 0), Get(font));
                    return letters.Count == 0 ? 0 : letters[letters.Count - 1].EndBaseLine.X;
                }
            }
        }
    }

    /// <summary>What one Draw call needs: the PdfPig builder, the page being written and its body origin.</summary>
    internal sealed class DrawContext : IDisposable
    {
        public readonly PdfDocumentBuilder Builder = new PdfDocumentBuilder();
        public readonly List<BookmarkNode> Bookmarks = new List<BookmarkNode>();
        private readonly Dictionary<Standard14Font, PdfDocumentBuilder.AddedFont> _fonts = new Dictionary<Standard14Font, PdfDocumentBuilder.AddedFont>();
        private readonly List<IDisposable> _opened = new List<IDisposable>();
        public PdfPageBuilder PageBuilder;
        public Page Page;
        public int PageNumber;

        public void Begin(Page page, PdfPageBuilder builder) { Page = page; PageBuilder = builder; PageNumber++; }

        public PigDocument Open(byte[] pdf)
        {
            var doc = PigDocument.Open(pdf);
            _opened.Add(doc);
            return doc;
        }

        public PdfDocumentBuilder.AddedFont Font(Font font)
        {
            if (!_fonts.TryGetValue(font.Standard, out var f)) _fonts[font.Standard] = f = Builder.AddStandard14Font(font.Standard);
            return f;
        }

        /// <summary>PDF x of a body x (DynamicPDF measures from the left margin).</summary>
        public double X(float x) => Page.Dimensions.LeftMargin + x;
        /// <summary>PDF y of a body y (DynamicPDF measures down from the top margin).</summary>
        public double Y(float y) => Page.Dimensions.Height - Page.Dimensions.TopMargin - y;

        public void Stroke(Color c) { var rgb = (c ?? CmykColor.Black).ToRgb(); PageBuilder.SetStrokeColor(rgb[0], rgb[1], rgb[2]); }
        public void Fill(Color c) { var rgb = (c ?? CmykColor.Black).ToRgb(); PageBuilder.SetTextAndFillColor(rgb[0], rgb[1], rgb[2]); }

        public void Dispose() { foreach (var d in _opened) d.Dispose(); Builder.Dispose(); }
    }
}
