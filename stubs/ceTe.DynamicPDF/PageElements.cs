// Stand-in for ceTe DynamicPDF's page elements (see Document.cs): text areas, labels, lines, rectangles,
// images, bookmarks, links and tables, drawn by PdfPig. Text wraps on the fonts' own metrics.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using UglyToad.PdfPig.Core;
using UglyToad.PdfPig.Outline;
using UglyToad.PdfPig.Outline.Destinations;

namespace ceTe.DynamicPDF
{
    public abstract class Action { }

    public class UrlAction : Action
    {
        public UrlAction(string url) { Url = url; }
        public string Url { get; }
    }
}

namespace ceTe.DynamicPDF.PageElements
{
    public enum CellAlign { Left, Center, Right }
    public enum CellVAlign { Top, Center, Bottom }

    /// <summary>What text areas and labels share: the text, its box, font, alignment and colour.</summary>
    public abstract class TextElement : PageElement
    {
        protected TextElement(string text, float x, float y, float width, float height, Font font, float fontSize, TextAlign align, Color textColor)
        {
            Text = text; X = x; Y = y; Width = width; Height = height; Font = font; FontSize = fontSize; Align = align; TextColor = textColor;
        }

        public string Text { get; set; }
        public float X { get; set; }
        public float Y { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
        public Font Font { get; set; }
        public float FontSize { get; set; }
        public TextAlign Align { get; set; }
        public Color TextColor { get; set; }
        public bool Underline { get; set; }
    }

    /// <summary>Text in a box: wrapped to the width, as many lines as the height holds, the rest is overflow.</summary>
    public class TextArea : TextElement
    {
        public TextArea(string text, float x, float y, float width, float height)
            : this(text, x, y, width, height, Font.Helvetica, 12, TextAlign.Left, CmykColor.Black) { }
        public TextArea(string text, float x, float y, float width, float height, Font font)
            : this(text, x, y, width, height, font, 12, TextAlign.Left, CmykColor.Black) { }
        public TextArea(string text, float x, float y, float width, float height, Font font, float fontSize)
            : this(text, x, y, width, height, font, fontSize, TextAlign.Left, CmykColor.Black) { }
        public TextArea(string text, float x, float y, float width, float height, Font font, float fontSize, TextAlign align)
            : this(text, x, y, width, height, font, fontSize, align, CmykColor.Black) { }
        public TextArea(string text, float x, float y, float width, float height, Font font, float fontSize, TextAlign align, Color textColor)
            : base(text, x, y, width, height, font, fontSize, align, textColor) { }

        public float Leading => FontSize * 1.2f;

        /// <summary>Lines as (start index in Text, text shown).</summary>
        internal List<KeyValuePair<int, string>> Lines()
        {
            var lines = new List<KeyValuePair<int, string>>();
            var text = Text ?? string.Empty;
            int start = 0;
            while (start <= text.Length)
            {
                int end = text.IndexOf('\n', start);
                if (end < 0) end = text.Length;
                var para = text.Substring(start, end - start).TrimEnd('\r');
                int pos = 0;
                do
                {
                    int take = Fit(para, pos);
                    lines.Add(new KeyValuePair<int, string>(start + pos, para.Substring(pos, take).TrimEnd(' ')));
                    pos += take;
                } while (pos < para.Length);
                if (end == text.Length) break;
                start = end + 1;
            }
            return lines;
        }

        /// <summary>How many characters from pos go on one line: up to the last space that fits, else as many as fit.</summary>
        private int Fit(string para, int pos)
        {
            int n = para.Length - pos;
            if (Font.GetTextWidth(para.Substring(pos, n).TrimEnd(' '), FontSize) <= Width) return n;
            int lo = 1, hi = n;
            while (lo < hi)
            {
                int mid = (lo + hi + 1) / 2;
                if (Font.GetTextWidth(para.Substring(pos, mid), FontSize) <= Width) lo = mid; else hi = mid - 1;
            }
            int space = para.LastIndexOf(' ', pos + lo, lo);
            return space > pos ? space - pos + 1 : lo;
        }

        private int FittingLines(int count)
        {
            if (Height + 0.001f < FontSize) return 0;
            return Math.Min(count, (int)Math.Floor((Height - FontSize + 0.001f) / Leading) + 1);
        }

        public bool HasOverflowText() => FittingLines(Lines().Count) < Lines().Count;

        public string GetOverflowText()
        {
            var lines = Lines();
            int fit = FittingLines(lines.Count);
            return fit < lines.Count ? Text.Substring(lines[fit].Key) : string.Empty;
        }

        public float GetRequiredHeight() => (Lines().Count - 1) * Leading + FontSize;

        internal override void Draw(DrawContext ctx, float offsetX, float offsetY)
        {
            var lines = Lines();
            int fit = FittingLines(lines.Count);
            for (int i = 0; i < fit; i++)
                TextLine.Draw(ctx, lines[i].Value, offsetX + X, offsetY + Y + i * Leading, Width, Font, FontSize, Align, TextColor, Underline);
        }
    }

    /// <summary>One line of text, cut at the label's width.</summary>
    public class Label : TextElement
    {
        public Label(string text, float x, float y, float width, float height, Font font, float fontSize)
            : this(text, x, y, width, height, font, fontSize, TextAlign.Left, CmykColor.Black) { }
        public Label(string text, float x, float y, float width, float height, Font font, float fontSize, TextAlign align)
            : this(text, x, y, width, height, font, fontSize, align, CmykColor.Black) { }
        public Label(string text, float x, float y, float width, float height, Font font, float fontSize, TextAlign align, Color textColor)
            : base(text, x, y, width, height, font, fontSize, align, textColor) { }

        internal override void Draw(DrawContext ctx, float offsetX, float offsetY)
        {
            var line = (Text ?? string.Empty).Replace("\r", "").Replace("\n", " ");
            TextLine.Draw(ctx, line, offsetX + X, offsetY + Y, Width, Font, FontSize, Align, TextColor, Underline);
        }
    }

    internal static class TextLine
    {
        internal static void Draw(DrawContext ctx, string text, float x, float y, float width, Font font, float size, TextAlign align, Color color, bool underline)
        {
            text = font.Printable(text);
            if (text.Length == 0) return;
            float w = font.GetTextWidth(text, size);
            float left = align == TextAlign.Right ? x + width - w : align == TextAlign.Center ? x + (width - w) / 2 : x;
            double baseline = ctx.Y(y) - font.Ascent * size;
            ctx.Fill(color);
            ctx.PageBuilder.AddText(text, size, new PdfPoint(ctx.X(left), baseline), ctx.Font(font));
            if (underline)
            {
                ctx.Stroke(color);
                ctx.PageBuilder.DrawLine(new PdfPoint(ctx.X(left), baseline - 1.5), new PdfPoint(ctx.X(left + w), baseline - 1.5), size / 15.0);
            }
            ctx.PageBuilder.ResetColor();
        }
    }

    public class Line : PageElement
    {
        public Line(float x1, float y1, float x2, float y2) : this(x1, y1, x2, y2, 1, CmykColor.Black) { }
        public Line(float x1, float y1, float x2, float y2, float width) : this(x1, y1, x2, y2, width, CmykColor.Black) { }
        public Line(float x1, float y1, float x2, float y2, float width, Color color)
        {
            X1 = x1; Y1 = y1; X2 = x2; Y2 = y2; Width = width; Color = color;
        }
        public float X1 { get; set; }
        public float Y1 { get; set; }
        public float X2 { get; set; }
        public float Y2 { get; set; }
        public float Width { get; set; }
        public Color Color { get; set; }

        internal override void Draw(DrawContext ctx, float offsetX, float offsetY)
        {
            ctx.Stroke(Color);
            ctx.PageBuilder.DrawLine(new PdfPoint(ctx.X(offsetX + X1), ctx.Y(offsetY + Y1)), new PdfPoint(ctx.X(offsetX + X2), ctx.Y(offsetY + Y2)), Width);
            ctx.PageBuilder.ResetColor();
        }
    }

    public class Rectangle : PageElement
    {
        public Rectangle(float x, float y, float width, float height) : this(x, y, width, height, CmykColor.Black, null, 1) { }
        public Rectangle(float x, float y, float width, float height, Color borderColor) : this(x, y, width, height, borderColor, null, 1) { }
        public Rectangle(float x, float y, float width, float height, Color borderColor, float borderWidth) : this(x, y, width, height, borderColor, null, borderWidth) { }
        public Rectangle(float x, float y, float width, float height, Color borderColor, Color fillColor) : this(x, y, width, height, borderColor, fillColor, 1) { }
        public Rectangle(float x, float y, float width, float height, Color borderColor, Color fillColor, float borderWidth)
        {
            X = x; Y = y; Width = width; Height = height; BorderColor = borderColor; FillColor = fillColor; BorderWidth = borderWidth;
        }
        public float X { get; set; }
        public float Y { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
        public Color BorderColor { get; set; }
        public Color FillColor { get; set; }
        public float BorderWidth { get; set; }

        internal override void Draw(DrawContext ctx, float offsetX, float offsetY)
        {
            var corner = new PdfPoint(ctx.X(offsetX + X), ctx.Y(offsetY + Y + Height));
            if (FillColor != null)
            {
                ctx.Fill(FillColor);
                ctx.PageBuilder.DrawRectangle(corner, Width, Height, 0, true);
            }
            if (BorderWidth > 0)
            {
                ctx.Stroke(BorderColor);
                ctx.PageBuilder.DrawRectangle(corner, Width, Height, BorderWidth, false);
            }
            ctx.PageBuilder.ResetColor();
        }
    }

    /// <summary>A picture (any format System.Drawing reads), embedded as PNG at its size in points times the scale.</summary>
    public class Image : PageElement
    {
        private readonly byte[] _png;

        public Image(string filePath, float x, float y, float scale = 1) : this(File.ReadAllBytes(filePath), x, y, scale) { }
        public Image(Stream stream, float x, float y, float scale = 1) : this(ReadAll(stream), x, y, scale) { }
        public Image(byte[] data, float x, float y, float scale = 1)
        {
            using (var bmp = System.Drawing.Image.FromStream(new MemoryStream(data)))
            using (var png = new MemoryStream())
            {
                bmp.Save(png, System.Drawing.Imaging.ImageFormat.Png);
                _png = png.ToArray();
                float dpiX = bmp.HorizontalResolution > 0 ? bmp.HorizontalResolution : 96, dpiY = bmp.VerticalResolution > 0 ? bmp.VerticalResolution : 96;
                Width = bmp.Width * 72f / dpiX * scale;
                Height = bmp.Height * 72f / dpiY * scale;
            }
            X = x; Y = y;
        }

        internal static byte[] ReadAll(Stream stream)
        {
            if (stream.CanSeek) stream.Position = 0;
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            return ms.ToArray();
        }

        public float X { get; set; }
        public float Y { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }

        internal override void Draw(DrawContext ctx, float offsetX, float offsetY)
        {
            double left = ctx.X(offsetX + X), bottom = ctx.Y(offsetY + Y + Height);
            ctx.PageBuilder.AddPng(_png, new PdfRectangle(left, bottom, left + Width, bottom + Height));
        }
    }

    /// <summary>An image that covers the whole page, margins included.</summary>
    public class BackgroundImage : PageElement
    {
        private readonly Image _image;
        public BackgroundImage(Stream stream) { _image = new Image(stream, 0, 0); }
        public BackgroundImage(string filePath) { _image = new Image(filePath, 0, 0); }

        internal override void Draw(DrawContext ctx, float offsetX, float offsetY)
        {
            var d = ctx.Page.Dimensions;
            _image.Width = d.Width; _image.Height = d.Height;
            _image.Draw(ctx, -d.LeftMargin, -d.TopMargin);
        }
    }

    /// <summary>An outline entry that opens the page it is on.</summary>
    public class Bookmark : PageElement
    {
        public Bookmark(string text, float x, float y) { Text = text; X = x; Y = y; }
        public string Text { get; set; }
        public float X { get; set; }
        public float Y { get; set; }

        internal override void Draw(DrawContext ctx, float offsetX, float offsetY)
        {
            var dest = new ExplicitDestination(ctx.PageNumber, ExplicitDestinationType.XyzCoordinates,
                new ExplicitDestinationCoordinates(ctx.X(offsetX + X), ctx.Y(offsetY + Y)));
            ctx.Bookmarks.Add(new DocumentBookmarkNode(Text, 0, dest, new BookmarkNode[0]));
        }
    }

    public class Link : PageElement
    {
        public Link(float x, float y, float width, float height, Action action)
        {
            X = x; Y = y; Width = width; Height = height; Action = action;
        }
        public float X { get; set; }
        public float Y { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
        public Action Action { get; set; }

        internal override void Draw(DrawContext ctx, float offsetX, float offsetY)
        {
            // Only a UrlAction gives a link here; any other action, such as a destination within
            // the document, draws nothing, whereas the library also links to places inside the
            // document.
            if (!(Action is UrlAction url)) return;
            double left = ctx.X(offsetX + X), top = ctx.Y(offsetY + Y);
            ctx.PageBuilder.AddLink(url.Url, new PdfRectangle(left, top - Height, left + Width, top));
        }
    }

    /// <summary>Elements placed relative to the group's own corner.</summary>
    public class TransformationGroup : Group
    {
        public TransformationGroup(float x, float y, float width, float height) { X = x; Y = y; Width = width; Height = height; }
        public float X { get; set; }
        public float Y { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }

        internal override void Draw(DrawContext ctx, float offsetX, float offsetY) => base.Draw(ctx, offsetX + X, offsetY + Y);
    }

    public class Table : PageElement
    {
        public Table(float x, float y, float width, float height) { X = x; Y = y; Width = width; Height = height; }
        public float X { get; set; }
        public float Y { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
        public float BorderWidth { get; set; } = 1;
        public Columns Columns { get; } = new Columns();
        public Rows Rows { get; } = new Rows();

        /// <summary>Rows that fit in the table's height, from the top.</summary>
        private int VisibleRows()
        {
            float h = 0; int n = 0;
            foreach (Row r in Rows) { if (h + r.Height > Height + 0.001f) break; h += r.Height; n++; }
            return n;
        }

        public float GetVisibleHeight()
        {
            float h = 0; int n = VisibleRows();
            for (int i = 0; i < n; i++) h += Rows[i].Height;
            return h;
        }

        public float GetVisibleWidth()
        {
            float w = 0;
            foreach (float c in Columns.Widths) { if (w + c > Width + 0.001f) break; w += c; }
            return w;
        }

        internal override void Draw(DrawContext ctx, float offsetX, float offsetY)
        {
            float top = offsetY + Y;
            int n = VisibleRows();
            for (int i = 0; i < n; i++)
            {
                var row = Rows[i];
                float left = offsetX + X;
                for (int c = 0; c < row.Cells.Count && c < Columns.Widths.Count; c++)
                {
                    float w = Columns.Widths[c];
                    row.Cells[c].Draw(ctx, row, left, top, w);
                    if (BorderWidth > 0) new Rectangle(left, top, w, row.Height, CmykColor.Black, BorderWidth).Draw(ctx, 0, 0);
                    left += w;
                }
                top += row.Height;
            }
        }
    }

    public class Columns
    {
        internal readonly List<float> Widths = new List<float>();
        public void Add(float width) => Widths.Add(width);
    }

    public class Rows : IEnumerable
    {
        private readonly List<Row> _rows = new List<Row>();
        public Row Add(float height) { var r = new Row(height); _rows.Add(r); return r; }
        public Row this[int index] => _rows[index];
        public int Count => _rows.Count;
        public IEnumerator GetEnumerator() => _rows.GetEnumerator();
    }

    public class Row
    {
        internal Row(float height) { Height = height; }
        public float Height { get; set; }
        public CellAlign? Align { get; set; }
        public CellVAlign? VAlign { get; set; }
        public float? FontSize { get; set; }
        public Font Font { get; set; }
        public float? Padding { get; set; }
        public Cells Cells { get; } = new Cells();
    }

    public class Cells
    {
        private readonly List<Cell> _cells = new List<Cell>();
        public Cell Add(string text) => Add(new Cell { Text = text });
        public Cell Add(string text, Font font, float fontSize) => Add(new Cell { Text = text, Font = font, FontSize = fontSize });
        public Cell Add(PageElement element) => Add(new Cell { Element = element });
        private Cell Add(Cell c) { _cells.Add(c); return c; }
        public Cell this[int index] => _cells[index];
        public int Count => _cells.Count;
    }

    public class Cell
    {
        public string Text { get; set; }
        public PageElement Element { get; set; }
        public Font Font { get; set; }
        public float? FontSize { get; set; }
        public CellAlign? Align { get; set; }
        public CellVAlign? VAlign { get; set; }

        internal void Draw(DrawContext ctx, Row row, float left, float top, float width)
        {
            if (Element != null) { Element.Draw(ctx, left, top); return; }
            float pad = row.Padding ?? 2, size = FontSize ?? row.FontSize ?? 12;
            var font = Font ?? row.Font ?? Font.Helvetica;
            var align = Align ?? row.Align ?? CellAlign.Left;
            var valign = VAlign ?? row.VAlign ?? CellVAlign.Top;
            float y = valign == CellVAlign.Top ? top + pad : valign == CellVAlign.Bottom ? top + row.Height - pad - size : top + (row.Height - size) / 2;
            var textAlign = align == CellAlign.Right ? TextAlign.Right : align == CellAlign.Center ? TextAlign.Center : TextAlign.Left;
            TextLine.Draw(ctx, Text ?? string.Empty, left + pad, y, width - 2 * pad, font, size, textAlign, CmykColor.Black, false);
        }
    }
}
