// Stand-in for QuickZip's MiniHtml2, which NuGet does not serve: the parser that turns simple HTML
// into a tag tree and the updater that fills a TextBlock's inlines from it (b/strong, i/em, u, br;
// other tags keep their text).
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Windows.Controls;
using System.Windows.Documents;

namespace QuickZip.MiniHtml2
{
    /// <summary>
    /// A tag with its children; a node without a name is text.
    /// </summary>
    public class HtmlTagTree
    {
        public HtmlTagTree()
        {
            Children = new List<HtmlTagTree>();
        }

        public string Name { get; set; }

        public string Text { get; set; }

        public HtmlTagTree Parent { get; set; }

        public List<HtmlTagTree> Children { get; private set; }

        internal HtmlTagTree Add(string name, string text)
        {
            var child = new HtmlTagTree { Name = name, Text = text, Parent = this };
            Children.Add(child);
            return child;
        }
    }

    public class HtmlParser
    {
        private static readonly HashSet<string> EmptyTags = new HashSet<string> { "br", "hr", "img" };
        private readonly HtmlTagTree _root;

        public HtmlParser(HtmlTagTree root)
        {
            _root = root;
        }

        public void Parse(TextReader reader)
        {
            string html = reader.ReadToEnd();
            HtmlTagTree current = _root;
            var text = new StringBuilder();
            int i = 0;
            while (i < html.Length)
            {
                int open = html.IndexOf('<', i);
                int close = open < 0 ? -1 : html.IndexOf('>', open);
                if (open < 0 || close < 0)
                {
                    text.Append(html, i, html.Length - i);
                    break;
                }
                text.Append(html, i, open - i);
                AddText(current, text);
                string tag = html.Substring(open + 1, close - open - 1).Trim();
                i = close + 1;
                if (tag.StartsWith("/"))
                {
                    string name = TagName(tag.Substring(1));
                    HtmlTagTree node = current;
                    while (node != _root && node.Name != name)
                    {
                        node = node.Parent;
                    }
                    if (node != _root)
                    {
                        current = node.Parent;
                    }
                }
                else if (tag.Length > 0 && !tag.StartsWith("!"))
                {
                    string name = TagName(tag);
                    HtmlTagTree node = current.Add(name, null);
                    if (!tag.EndsWith("/") && !EmptyTags.Contains(name))
                    {
                        current = node;
                    }
                }
            }
            AddText(current, text);
        }

        private static string TagName(string tag)
        {
            string name = tag.TrimEnd('/').Trim();
            int space = name.IndexOfAny(new[] { ' ', '\t', '\r', '\n' });
            return (space < 0 ? name : name.Substring(0, space)).ToLowerInvariant();
        }

        private static void AddText(HtmlTagTree parent, StringBuilder text)
        {
            if (text.Length > 0)
            {
                parent.Add(null, WebUtility.HtmlDecode(text.ToString()));
                text.Clear();
            }
        }
    }

    /// <summary>
    /// Fills a TextBlock with inlines for a tag tree.
    /// </summary>
    public class HtmlUpdater
    {
        private readonly TextBlock _textBlock;

        public HtmlUpdater(TextBlock textBlock)
        {
            _textBlock = textBlock;
        }

        public void Update(HtmlTagTree root)
        {
            foreach (var child in root.Children)
            {
                _textBlock.Inlines.Add(ToInline(child));
            }
        }

        private static Inline ToInline(HtmlTagTree node)
        {
            if (node.Name == null)
            {
                return new Run(node.Text);
            }
            if (node.Name == "br")
            {
                return new LineBreak();
            }
            Span span;
            switch (node.Name)
            {
                case "b":
                case "strong":
                    span = new Bold();
                    break;
                case "i":
                case "em":
                    span = new Italic();
                    break;
                case "u":
                    span = new Underline();
                    break;
                default:
                    span = new Span();
                    break;
            }
            foreach (var child in node.Children)
            {
                span.Inlines.Add(ToInline(child));
            }
            return span;
        }
    }
}
