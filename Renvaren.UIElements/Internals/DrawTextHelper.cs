using System;
using System.Collections.Generic;
using System.Drawing;
using Renvaren.Drawing;

namespace Renvaren.UIElements.Internals
{
	/// <summary>
	/// Text layout of the text box: lines broken at line breaks and, within a width, at spaces
	/// (or inside a word longer than the width), and drawing of those lines with a selection.
	/// Measuring and drawing use the same typographic format, so pieces drawn side by side line up.
	/// </summary>
	internal static class DrawTextHelper
	{
		/// <summary>
		/// One line: its first character, its length (a soft-wrapped line includes the space it
		/// broke at; a line break is not included), its width in pixels, and whether it was wrapped.
		/// </summary>
		internal struct DrawLineData
		{
			public int Index;
			public int Length;
			public int Width;
			public bool Wrap;
		}

		internal class WrapTextData
		{
			public DrawLineData[] Lines;
			public int Height;
			public int Width;
			public int LineHeight;
		}

		static StringFormat Typographic(StringFormat format)
		{
			StringFormat f = new StringFormat(StringFormat.GenericTypographic);
			f.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces | StringFormatFlags.NoWrap | (format == null ? 0 : format.FormatFlags);
			if (format != null) { f.Alignment = format.Alignment; f.LineAlignment = format.LineAlignment; }
			// a line is drawn even when its rectangle is a little lower than the font's line
			f.FormatFlags &= ~StringFormatFlags.LineLimit;
			return f;
		}

		static int LineHeight(Graphics g, Font font) { return (int)Math.Ceiling(font.GetHeight(g)); }

		/// <summary>Width of the text on one line, and the line height.</summary>
		public static Size MeasureString(Graphics g, string text, Font font)
		{
			using (StringFormat f = Typographic(null))
				return new Size(string.IsNullOrEmpty(text) ? 0 : (int)Math.Ceiling(g.MeasureString(text, font, PointF.Empty, f).Width), LineHeight(g, font));
		}

		public static WrapTextData WrapText(Graphics g, string text, Font font, int width, bool parseColors)
		{
			text = text ?? string.Empty;
			List<DrawLineData> lines = new List<DrawLineData>();
			int maxWidth = 0;
			for (int start = 0; ; )
			{
				int end = text.IndexOf('\n', start);
				int paraEnd = end < 0 ? text.Length : (end > start && text[end - 1] == '\r' ? end - 1 : end);
				int pos = start;
				do
				{
					// the longest piece that fits: up to a space if there is one, else as many characters as fit
					int len = paraEnd - pos, fit = len;
					if (width != int.MaxValue)
						while (fit > 1 && MeasureString(g, text.Substring(pos, fit).TrimEnd(' '), font).Width > width)
						{
							int space = text.LastIndexOf(' ', pos + fit - 2, fit - 1);
							fit = space >= pos ? space - pos + 1 : fit - 1;
						}
					DrawLineData l = new DrawLineData();
					l.Index = pos;
					l.Length = fit;
					l.Wrap = fit < len;
					l.Width = MeasureString(g, text.Substring(pos, fit).TrimEnd(' '), font).Width;
					lines.Add(l);
					maxWidth = Math.Max(maxWidth, l.Width);
					pos += fit;
				} while (pos < paraEnd);
				if (end < 0) break;
				start = end + 1;
			}
			WrapTextData data = new WrapTextData();
			data.Lines = lines.ToArray();
			data.LineHeight = LineHeight(g, font);
			data.Height = data.LineHeight * lines.Count;
			data.Width = maxWidth;
			return data;
		}

		public static void DrawString(UIPaintEventArgs e, string text, Font font, Brush brush, Brush shadowBrush, Rectangle rect, StringFormat format)
		{
			if (string.IsNullOrEmpty(text)) return;
			using (StringFormat f = Typographic(format))
			{
				if (shadowBrush != null)
					e.Graphics.DrawString(text, font, shadowBrush, new RectangleF(rect.X + 1, rect.Y + 1, rect.Width, rect.Height), f);
				e.Graphics.DrawString(text, font, brush, rect, f);
			}
		}

		/// <summary>
		/// Draws wrapped text lines from the top of rect (shifted by scrollOffset), each line placed
		/// as the alignment says, the selected characters over the selection's back brush.
		/// container receives the area the lines take.
		/// </summary>
		public static void DrawAlignedString(UIPaintEventArgs e, string text, Font font, Brush brush, Brush shadowBrush, ref TextSelection selection, Rectangle rect,
			Alignment alignment, DrawStringOptions options, object colors, Point scrollOffset, out Rectangle container)
		{
			Graphics g = e.Graphics;
			WrapTextData wrap = WrapText(g, text, font, (options & DrawStringOptions.NoWrap) != 0 ? int.MaxValue : rect.Width, colors != null);
			int y = rect.Y + scrollOffset.Y;
			container = new Rectangle(rect.X + scrollOffset.X, y, wrap.Width, wrap.Height);
			int selEnd = selection.StartIndex + selection.Length;
			foreach (DrawLineData l in wrap.Lines)
			{
				int x = rect.X + scrollOffset.X;
				if ((alignment & Alignment.Right) != 0) x += rect.Width - l.Width;
				else if ((alignment & Alignment.Left) == 0) x += (rect.Width - l.Width) / 2;
				// the line in up to three pieces: before, inside and after the selection
				int[] cuts = { l.Index, Math.Max(l.Index, Math.Min(l.Index + l.Length, selection.StartIndex)), Math.Max(l.Index, Math.Min(l.Index + l.Length, selEnd)), l.Index + l.Length };
				for (int i = 0; i < 3; i++)
				{
					if (cuts[i + 1] <= cuts[i]) continue;
					string piece = text.Substring(cuts[i], cuts[i + 1] - cuts[i]);
					int w = MeasureString(g, piece, font).Width;
					Rectangle r = new Rectangle(x, y, w, wrap.LineHeight);
					bool selected = i == 1 && selection.StartIndex >= 0;
					if (selected && selection.BackBrush != null)
						g.FillRectangle(selection.BackBrush, r);
					DrawString(e, piece, font, selected && selection.ForeBrush != null ? selection.ForeBrush : brush, shadowBrush, r, null);
					x += w;
				}
				y += wrap.LineHeight;
			}
		}
	}
}
