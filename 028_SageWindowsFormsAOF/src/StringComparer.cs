// Helper source compiled with the style chooser that StylerChooserCompiler generates (embedded as
// Sage.Windows.Forms.AOF.StringComparer.cs and appended to the generated code): StringComparer
// lets the criteria compare a text column with the C# comparison operators, and ImageBuilder
// draws a cell's watermark.
namespace Sage.Windows.Forms.AOF
{
	using System;
	using System.Collections;
	using System.Drawing;

	/// <summary>
	/// The text of a cell as the criteria compare it: ==, !=, &lt;, &gt;, &lt;= and &gt;= with a
	/// string (either side) compare in the current culture, ignoring case.
	/// </summary>
	public class StringComparer
	{
		private string _text;

		public StringComparer(string text)
		{
			_text = text == null ? "" : text;
		}

		public string Text
		{
			get { return _text; }
		}

		private static int Compare(string a, string b)
		{
			return string.Compare(a == null ? "" : a, b == null ? "" : b, StringComparison.CurrentCultureIgnoreCase);
		}

		public static bool operator ==(StringComparer a, string b) { return Compare(a._text, b) == 0; }
		public static bool operator !=(StringComparer a, string b) { return Compare(a._text, b) != 0; }
		public static bool operator <(StringComparer a, string b) { return Compare(a._text, b) < 0; }
		public static bool operator >(StringComparer a, string b) { return Compare(a._text, b) > 0; }
		public static bool operator <=(StringComparer a, string b) { return Compare(a._text, b) <= 0; }
		public static bool operator >=(StringComparer a, string b) { return Compare(a._text, b) >= 0; }

		public static bool operator ==(string a, StringComparer b) { return Compare(a, b._text) == 0; }
		public static bool operator !=(string a, StringComparer b) { return Compare(a, b._text) != 0; }
		public static bool operator <(string a, StringComparer b) { return Compare(a, b._text) < 0; }
		public static bool operator >(string a, StringComparer b) { return Compare(a, b._text) > 0; }
		public static bool operator <=(string a, StringComparer b) { return Compare(a, b._text) <= 0; }
		public static bool operator >=(string a, StringComparer b) { return Compare(a, b._text) >= 0; }

		public override bool Equals(object obj)
		{
			return Compare(_text, obj == null ? null : obj.ToString()) == 0;
		}

		public override int GetHashCode()
		{
			return _text.ToUpperInvariant().GetHashCode();
		}

		public override string ToString()
		{
			return _text;
		}
	}

	/// <summary>
	/// Draws a watermark: the text in the cell's rectangle, at the near or far side, in a colour
	/// between the cell's text and background colours. margin is the width it takes, which the
	/// cell's text keeps clear of. The images are kept (waterMarks, by text, size and colours).
	/// </summary>
	public class ImageBuilder
	{
		private const int MaxKept = 200;

		public static Image BuildImage(string text, Rectangle rect, Font font, Color foreColor, Color backColor, StringAlignment alignment, Hashtable waterMarks, ref int margin)
		{
			int width = Math.Max(1, rect.Width);
			int height = Math.Max(1, rect.Height);
			string key = string.Format("{0}|{1}x{2}|{3}|{4}|{5}|{6}", text, width, height, font.Name, foreColor.ToArgb(), backColor.ToArgb(), alignment);
			ImageHolder holder = waterMarks == null ? null : (ImageHolder)waterMarks[key];
			if (holder != null)
			{
				margin = holder.Width;
				return Image.FromHbitmap(holder.ImageHandle);
			}

			Color back = backColor.IsEmpty || backColor.A == 0 ? SystemColors.Window : backColor;
			Color fore = foreColor.IsEmpty ? SystemColors.WindowText : foreColor;
			Color mark = Color.FromArgb((fore.R + 2 * back.R) / 3, (fore.G + 2 * back.G) / 3, (fore.B + 2 * back.B) / 3);
			Bitmap image = new Bitmap(width, height);
			using (Graphics g = Graphics.FromImage(image))
			using (Brush brush = new SolidBrush(mark))
			using (StringFormat format = new StringFormat())
			{
				g.Clear(back);
				format.Alignment = alignment;
				format.LineAlignment = StringAlignment.Center;
				format.FormatFlags = StringFormatFlags.NoWrap;
				g.DrawString(text, font, brush, new RectangleF(0, 0, width, height), format);
				margin = (int)Math.Ceiling(g.MeasureString(text, font).Width) + 2;
			}

			if (waterMarks != null && waterMarks.Count < MaxKept)
			{
				ImageHolder kept = new ImageHolder();
				kept.ImageHandle = image.GetHbitmap();
				kept.Width = margin;
				waterMarks[key] = kept;
			}
			return image;
		}
	}
}
