// Stand-in for the mshtml document interfaces of Internet Explorer (Microsoft.mshtml), as far as the
// parts call them, over the AxWebBrowser stand-in: a document is its body, a list of text blocks
// (paragraphs, headings, list items, cells) laid out top to bottom in the browser's font with an
// 8 pixel margin, wrapped to the browser's width unless the body's NOWRAP attribute is set.
// scrollWidth and scrollHeight are the size of that layout. A document's all lists its html element
// (the page's markup, outerHTML) and its body; setting the body's innerHTML shows the new text.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace mshtml
{
    public interface IHTMLDocument2
    {
        IHTMLElement body { get; }
        IHTMLElementCollection all { get; }
    }

    /// <summary>
    /// The elements of a document: the html element, then the body.
    /// </summary>
    public interface IHTMLElementCollection : IEnumerable
    {
    }

    public interface IHTMLElement
    {
        void setAttribute(string strAttributeName, object AttributeValue, int lFlags = 1);
        string innerText { get; }
        string innerHTML { get; set; }
        string outerHTML { get; }
    }

    public interface IHTMLElement2
    {
        int scrollWidth { get; }
        int scrollHeight { get; }
    }

    public class HTMLDocumentClass : IHTMLDocument2
    {
        private readonly HTMLBodyClass _body;
        private readonly string _html;

        internal HTMLDocumentClass(Control view, string html)
        {
            _body = new HTMLBodyClass(view, PageLoader.Blocks(html));
            _html = html;
            Match body = Regex.Match(html, @"<body\b[^>]*>(.*?)(</body\s*>|$)", RegexOptions.Singleline | RegexOptions.IgnoreCase);
            _body._innerHTML = body.Success ? body.Groups[1].Value : html;
        }

        public IHTMLElement body
        {
            get { return _body; }
        }

        public IHTMLElementCollection all
        {
            get { return new HTMLElementCollection(new IHTMLElement[] { new HTMLHtmlElementClass(_html), _body }); }
        }
    }

    internal class HTMLElementCollection : IHTMLElementCollection
    {
        private readonly IHTMLElement[] _elements;

        internal HTMLElementCollection(IHTMLElement[] elements)
        {
            _elements = elements;
        }

        public IEnumerator GetEnumerator()
        {
            return _elements.GetEnumerator();
        }
    }

    /// <summary>
    /// The html element of a page: its markup as the page was read.
    /// </summary>
    public class HTMLHtmlElementClass : IHTMLElement
    {
        private readonly Hashtable _attributes = new Hashtable(StringComparer.OrdinalIgnoreCase);

        internal HTMLHtmlElementClass(string html)
        {
            outerHTML = html;
        }

        public string outerHTML { get; private set; }

        public string innerHTML
        {
            get { return Regex.Replace(outerHTML, @"^\s*(<!DOCTYPE[^>]*>\s*)?<html\b[^>]*>|</html\s*>\s*$", "", RegexOptions.IgnoreCase); }
            set { outerHTML = "<html>" + value + "</html>"; }
        }

        public string innerText
        {
            get { return string.Join(Environment.NewLine, PageLoader.Blocks(outerHTML).ConvertAll(b => b.Text).ToArray()); }
        }

        public void setAttribute(string strAttributeName, object AttributeValue, int lFlags = 1)
        {
            _attributes[strAttributeName] = AttributeValue;
        }
    }

    public class HTMLBodyClass : IHTMLElement, IHTMLElement2
    {
        private const int Margin = 8;
        private const TextFormatFlags Wrapped = TextFormatFlags.WordBreak | TextFormatFlags.NoPrefix | TextFormatFlags.NoPadding;
        private const TextFormatFlags Unwrapped = TextFormatFlags.SingleLine | TextFormatFlags.NoPrefix | TextFormatFlags.NoPadding;

        private readonly Control _view;
        private readonly List<PageLoader.Block> _blocks;
        private readonly Hashtable _attributes = new Hashtable(StringComparer.OrdinalIgnoreCase);

        internal HTMLBodyClass(Control view, List<PageLoader.Block> blocks)
        {
            _view = view;
            _blocks = blocks;
        }

        /// <summary>
        /// The texts of the blocks, one a line.
        /// </summary>
        public string innerText
        {
            get { return string.Join(Environment.NewLine, _blocks.ConvertAll(b => b.Text).ToArray()); }
        }

        public void setAttribute(string strAttributeName, object AttributeValue, int lFlags = 1)
        {
            _attributes[strAttributeName] = AttributeValue;
            _view.Invalidate();
        }

        internal string _innerHTML = string.Empty;

        /// <summary>
        /// The body's markup; setting it shows the new text.
        /// </summary>
        public string innerHTML
        {
            get { return _innerHTML; }
            set
            {
                _innerHTML = value ?? string.Empty;
                _blocks.Clear();
                _blocks.AddRange(PageLoader.Blocks(_innerHTML));
                _view.Invalidate();
            }
        }

        public string outerHTML
        {
            get { return "<body>" + _innerHTML + "</body>"; }
        }

        public int scrollWidth
        {
            get { return Math.Max(_view.ClientSize.Width, Layout(null, Color.Empty).Width); }
        }

        public int scrollHeight
        {
            get { return Layout(null, Color.Empty).Height; }
        }

        /// <summary>
        /// Lays the blocks out in the view's width (unbounded with NOWRAP), drawing them when
        /// graphics are given; returns the size taken, margins included.
        /// </summary>
        internal Size Layout(Graphics graphics, Color color)
        {
            bool noWrap = true.Equals(_attributes["NOWRAP"]);
            int width = Math.Max(1, _view.ClientSize.Width - 2 * Margin);
            int y = Margin;
            int widest = 0;
            foreach (PageLoader.Block block in _blocks)
            {
                // blocks stand half a line apart
                y += y > Margin ? _view.Font.Height / 2 : 0;
                using (Font font = block.Heading ? new Font(_view.Font, FontStyle.Bold) : (Font)_view.Font.Clone())
                {
                    Size size = noWrap
                        ? TextRenderer.MeasureText(block.Text, font, new Size(int.MaxValue, int.MaxValue), Unwrapped)
                        : TextRenderer.MeasureText(block.Text, font, new Size(width, int.MaxValue), Wrapped);
                    if (graphics != null)
                    {
                        TextRenderer.DrawText(graphics, block.Text, font, new Rectangle(Margin, y, noWrap ? size.Width : width, size.Height), color, noWrap ? Unwrapped : Wrapped);
                    }
                    widest = Math.Max(widest, size.Width);
                    y += size.Height;
                }
            }
            return new Size(widest + 2 * Margin, y + Margin);
        }
    }
}
