// Part of the browser stand-in (see AxWebBrowser.cs): reads the page of a URL and splits its HTML
// into text blocks. Topics of compiled help files (ms-its:FILE::/TOPIC, mk:@MSITStore:FILE::/TOPIC,
// which Internet Explorer reads through its InfoTech storage handler) are read with libchm
// (Debian's libchm1); file: URLs and plain paths from disk. Windows separators in file names are
// taken as "/" on Unix, as the Windows browser takes either.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace mshtml
{
    internal static class PageLoader
    {
        internal class Block
        {
            public readonly string Text;
            public readonly bool Heading;

            public Block(string text, bool heading)
            {
                Text = text;
                Heading = heading;
            }
        }

        private static readonly string[] BlockTags = { "html", "body", "p", "div", "br", "hr", "center", "blockquote", "pre",
            "h1", "h2", "h3", "h4", "h5", "h6", "ul", "ol", "li", "dl", "dt", "dd", "table", "tr", "td", "th" };

        /// <summary>
        /// The HTML of the page at url; the browser's error page when it cannot be read.
        /// </summary>
        internal static string Load(string url)
        {
            try
            {
                if (url == null || url.Length == 0 || url == "about:blank")
                {
                    return string.Empty;
                }
                Match its = Regex.Match(url, @"^(?:ms-its:|mk:@MSITStore:|its:)(.*?)::(/[^#]*)", RegexOptions.IgnoreCase);
                byte[] data = its.Success
                    ? ReadCompiledHelp(LocalPath(its.Groups[1].Value), its.Groups[2].Value)
                    : File.ReadAllBytes(LocalPath(url.StartsWith("file:", StringComparison.OrdinalIgnoreCase) ? new Uri(url).LocalPath : url.Split('#')[0]));
                try
                {
                    return new UTF8Encoding(false, true).GetString(data);
                }
                catch (ArgumentException)
                {
                    return Encoding.GetEncoding(1252).GetString(data);
                }
            }
            catch (Exception e)
            {
                return "<h1>The page cannot be displayed</h1><p>" + WebUtility.HtmlEncode(url) + "</p><p>" + WebUtility.HtmlEncode(e.Message) + "</p>";
            }
        }

        /// <summary>
        /// The text blocks of a page: head, scripts, styles and comments dropped, a block ended at
        /// each block-level tag, entities decoded, white space collapsed.
        /// </summary>
        internal static List<Block> Blocks(string html)
        {
            List<Block> blocks = new List<Block>();
            html = Regex.Replace(html, @"<!--.*?-->|<(head|script|style)\b.*?</\1\s*>", " ", RegexOptions.Singleline | RegexOptions.IgnoreCase);
            StringBuilder text = new StringBuilder();
            bool heading = false;
            foreach (Match m in Regex.Matches(html, @"<(/?)(\w+)[^>]*>|[^<]+"))
            {
                if (!m.Groups[2].Success)
                {
                    text.Append(m.Value);
                    continue;
                }
                string tag = m.Groups[2].Value.ToLowerInvariant();
                if (Array.IndexOf(BlockTags, tag) >= 0)
                {
                    string block = Regex.Replace(WebUtility.HtmlDecode(text.ToString()), @"\s+", " ").Trim();
                    if (block.Length > 0)
                    {
                        blocks.Add(new Block(block, heading));
                    }
                    text.Length = 0;
                    heading = m.Groups[1].Length == 0 && tag[0] == 'h' && char.IsDigit(tag[tag.Length - 1]);
                }
            }
            string last = Regex.Replace(WebUtility.HtmlDecode(text.ToString()), @"\s+", " ").Trim();
            if (last.Length > 0)
            {
                blocks.Add(new Block(last, heading));
            }
            return blocks;
        }

        private static string LocalPath(string path)
        {
            return Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path;
        }

        // struct chmUnitInfo: start, length (64 bit), space, flags (int), path[CHM_MAX_PATHLEN + 1]
        private const int UnitInfoSize = 8 + 8 + 4 + 4 + 513 + 7;

        [DllImport("libchm.so.1")]
        private static extern IntPtr chm_open(string filename);

        [DllImport("libchm.so.1")]
        private static extern void chm_close(IntPtr chm);

        [DllImport("libchm.so.1")]
        private static extern int chm_resolve_object(IntPtr chm, string objectPath, byte[] unitInfo);

        [DllImport("libchm.so.1")]
        private static extern long chm_retrieve_object(IntPtr chm, byte[] unitInfo, byte[] buffer, ulong address, long length);

        private static byte[] ReadCompiledHelp(string file, string topic)
        {
            if (!File.Exists(file))
            {
                throw new FileNotFoundException("Cannot find the file " + file + ".", file);
            }
            IntPtr chm = chm_open(file);
            if (chm == IntPtr.Zero)
            {
                throw new IOException(file + " is not a compiled help file.");
            }
            try
            {
                byte[] unit = new byte[UnitInfoSize];
                if (chm_resolve_object(chm, topic, unit) != 0)
                {
                    throw new FileNotFoundException("There is no topic " + topic + " in " + file + ".", topic);
                }
                long length = BitConverter.ToInt64(unit, 8);
                byte[] data = new byte[length];
                if (length > 0 && chm_retrieve_object(chm, unit, data, 0, length) != length)
                {
                    throw new IOException("The topic " + topic + " of " + file + " cannot be read.");
                }
                return data;
            }
            finally
            {
                chm_close(chm);
            }
        }
    }
}
