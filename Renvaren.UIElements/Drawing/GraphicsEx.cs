using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Runtime.CompilerServices;

namespace Renvaren.Drawing
{
	/// <summary>Drawing helpers over System.Drawing: aligned text, image copies, blending, screen DPI.</summary>
	public static class GraphicsEx
	{
		static readonly ConditionalWeakTable<Graphics, VirtualBitmap> s_buffers = new ConditionalWeakTable<Graphics, VirtualBitmap>();
		static Size s_dpi;

		internal static void Register(Graphics g, VirtualBitmap bmp) { s_buffers.Add(g, bmp); }
		internal static void Unregister(Graphics g) { s_buffers.Remove(g); }

		/// <summary>The VirtualBitmap a Graphics draws into, or null for any other Graphics.</summary>
		public static VirtualBitmap GetVirtualBackBufferImage(Graphics g)
		{
			VirtualBitmap b;
			return g != null && s_buffers.TryGetValue(g, out b) ? b : null;
		}

		/// <summary>Screen resolution in dots per inch.</summary>
		public static Size CurrentDpi
		{
			get
			{
				if (s_dpi.IsEmpty)
					using (ScreenGraphics sg = new ScreenGraphics())
						s_dpi = new Size((int)Math.Round(sg.Graphics.DpiX), (int)Math.Round(sg.Graphics.DpiY));
				return s_dpi;
			}
		}

		static StringFormat Format(Alignment a, DrawStringOptions o)
		{
			StringFormat f = new StringFormat();
			f.Alignment = (a & Alignment.Left) != 0 ? StringAlignment.Near : (a & Alignment.Right) != 0 ? StringAlignment.Far : StringAlignment.Center;
			f.LineAlignment = (a & Alignment.Top) != 0 ? StringAlignment.Near : (a & Alignment.Bottom) != 0 ? StringAlignment.Far : StringAlignment.Center;
			if ((o & DrawStringOptions.NoWrap) != 0) f.FormatFlags |= StringFormatFlags.NoWrap;
			if ((o & DrawStringOptions.Clip) == 0) f.FormatFlags |= StringFormatFlags.NoClip;
			f.Trimming = (o & DrawStringOptions.Ellipsis) != 0 ? StringTrimming.EllipsisCharacter : StringTrimming.None;
			return f;
		}

		/// <summary>Size of the text on one line (wrap false) or wrapped at newlines only.</summary>
		public static Size MeasureString(this Graphics g, string text, Font font, bool wrap)
		{
			SizeF s = g.MeasureString(string.IsNullOrEmpty(text) ? " " : text, font);
			return new Size(string.IsNullOrEmpty(text) ? 0 : (int)Math.Ceiling(s.Width), (int)Math.Ceiling(s.Height));
		}

		/// <summary>Size of the text wrapped to maxWidth.</summary>
		public static Size MeasureString(this Graphics g, string text, Font font, int maxWidth)
		{
			SizeF s = g.MeasureString(string.IsNullOrEmpty(text) ? " " : text, font, Math.Max(1, maxWidth));
			return new Size(string.IsNullOrEmpty(text) ? 0 : (int)Math.Ceiling(s.Width), (int)Math.Ceiling(s.Height));
		}

		/// <summary>Draws text aligned in rect; a shadow brush draws the text once more, one pixel down-right, underneath.</summary>
		public static void DrawAlignedString(this Graphics g, string text, Font font, Brush fore, Brush shadow, Rectangle rect, Alignment alignment, DrawStringOptions options)
		{
			if (string.IsNullOrEmpty(text) || font == null) return;
			using (StringFormat f = Format(alignment, options))
			{
				if (shadow != null)
					g.DrawString(text, font, shadow, new RectangleF(rect.X + 1, rect.Y + 1, rect.Width, rect.Height), f);
				g.DrawString(text, font, fore, rect, f);
			}
		}

		public static void DrawImageEx(this Graphics g, Image image, Rectangle dst, Rectangle src)
		{
			ImagePart.Draw(g, image, dst, src, null);
		}

		public static void DrawImageEx(this Graphics g, Image image, Rectangle dst, Rectangle src, ImageAttributes attributes)
		{
			ImagePart.Draw(g, image, dst, src, attributes);
		}

		public static void DrawImageEx(this Graphics g, Image image, int x, int y)
		{
			g.DrawImage(image, new Rectangle(x, y, image.Width, image.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel);
		}

		public static void DrawImageEx(this Graphics g, Image image, Rectangle dst, int srcX, int srcY, int srcWidth, int srcHeight, ImageAttributes attributes)
		{
			ImagePart.Draw(g, image, dst, new Rectangle(srcX, srcY, srcWidth, srcHeight), attributes);
		}

		public static void DrawImageEx(this Graphics g, VirtualBitmap image, Rectangle dst, Rectangle src)
		{
			ImagePart.Draw(g, image.m_bitmap, dst, src, null);
		}

		public static void DrawImageEx(this Graphics g, VirtualBitmap image, int x, int y)
		{
			g.DrawImageEx(image, x, y, new Rectangle(0, 0, image.Width, image.Height));
		}

		/// <summary>Copies src of the bitmap unblended to (x, y).</summary>
		public static void DrawImageEx(this Graphics g, VirtualBitmap image, int x, int y, Rectangle src)
		{
			CompositingMode mode = g.CompositingMode;
			g.CompositingMode = CompositingMode.SourceCopy;
			g.DrawImage(image.m_bitmap, new Rectangle(x, y, src.Width, src.Height), src, GraphicsUnit.Pixel);
			g.CompositingMode = mode;
		}

		/// <summary>
		/// Cross-fade: writes into rect of output the mix of first (at firstOrigin) and second (at
		/// secondOrigin), with first weighted alpha/255.
		/// </summary>
		public static void DrawImageEx(VirtualBitmap output, VirtualBitmap first, VirtualBitmap second, Rectangle rect, Point firstOrigin, Point secondOrigin, int alpha)
		{
			Graphics g = output.Graphics;
			Rectangle r2 = new Rectangle(secondOrigin.X, secondOrigin.Y, rect.Width, rect.Height);
			g.DrawImageEx(second, rect.X, rect.Y, r2);
			using (ImageAttributes ia = new ImageAttributes())
			{
				ColorMatrix m = new ColorMatrix();
				m.Matrix33 = Math.Max(0, Math.Min(255, alpha)) / 255f;
				ia.SetColorMatrix(m);
				g.DrawImage(first.m_bitmap, rect, firstOrigin.X, firstOrigin.Y, rect.Width, rect.Height, GraphicsUnit.Pixel, ia);
			}
		}

		/// <summary>Blends a colour (its alpha) over a rectangle.</summary>
		public static void BlendRectangle(Graphics g, Rectangle rect, Color color)
		{
			using (SolidBrush b = new SolidBrush(color))
				g.FillRectangle(b, rect);
		}
	}

	public static class ColorEx
	{
		public static Color FromColor(int alpha, Color color) { return Color.FromArgb(alpha, color); }
		public static Color FromArgb(int alpha, int red, int green, int blue) { return Color.FromArgb(alpha, red, green, blue); }
	}

	public static class BitmapEx
	{
		/// <summary>A bitmap of 32-bit ARGB when alpha is asked for, else 24-bit RGB (cleared to transparent black).</summary>
		public static Bitmap Create(int width, int height, PixelFormatEx format)
		{
			return new Bitmap(width, height, (format & PixelFormatEx.SupportsAlpha) != 0 ? PixelFormat.Format32bppArgb : PixelFormat.Format24bppRgb);
		}

		/// <summary>True when the bitmap's format holds alpha and some pixel is not opaque.</summary>
		public static bool HasAlphaChannel(Bitmap bmp)
		{
			if (bmp == null || !Image.IsAlphaPixelFormat(bmp.PixelFormat)) return false;
			for (int y = 0; y < bmp.Height; y++)
				for (int x = 0; x < bmp.Width; x++)
					if (bmp.GetPixel(x, y).A != 255) return true;
			return false;
		}
	}

	/// <summary>Rounded-corner geometry.</summary>
	public static class CircleDraw
	{
		/// <summary>
		/// For each quadrant (indexed by RegionQuadrant) the part of a radius-sized square at the
		/// origin that lies outside the quarter circle, i.e. what a rounded corner cuts away.
		/// </summary>
		public static Region[] CalculateClipRegions(int radius)
		{
			Point[] centers = { new Point(radius, radius), new Point(0, radius), new Point(0, 0), new Point(radius, 0) };
			Region[] regions = new Region[4];
			for (int i = 0; i < 4; i++)
			{
				regions[i] = new Region(new Rectangle(0, 0, radius, radius));
				using (GraphicsPath p = new GraphicsPath())
				{
					p.AddEllipse(centers[i].X - radius, centers[i].Y - radius, 2 * radius, 2 * radius);
					regions[i].Exclude(p);
				}
			}
			return regions;
		}

		/// <summary>
		/// The top-left corner of a rounded rectangle as a radius-sized ARGB bitmap: transparent
		/// outside the arc, a border ring of borderWidth, the back colour inside.
		/// </summary>
		public static Bitmap CreateCornerTemplateBmp(int radius, Color backColor, Color borderColor, int borderWidth)
		{
			Bitmap bmp = new Bitmap(Math.Max(1, radius), Math.Max(1, radius), PixelFormat.Format32bppArgb);
			using (Graphics g = Graphics.FromImage(bmp))
			{
				g.SmoothingMode = SmoothingMode.AntiAlias;
				g.CompositingMode = CompositingMode.SourceCopy;
				if (borderWidth > 0)
					using (SolidBrush b = new SolidBrush(borderColor))
						g.FillEllipse(b, 0, 0, 2 * radius, 2 * radius);
				using (SolidBrush b = new SolidBrush(backColor))
					g.FillEllipse(b, borderWidth, borderWidth, 2 * (radius - borderWidth), 2 * (radius - borderWidth));
			}
			return bmp;
		}
	}

	/// <summary>A Graphics on the screen, for measuring; falls back to a bitmap's when there is no screen.</summary>
	public class ScreenGraphics : IDisposable
	{
		Graphics m_graphics;
		Bitmap m_bitmap;

		public ScreenGraphics()
		{
			try { m_graphics = Graphics.FromHwnd(IntPtr.Zero); }
			catch (Exception) { m_bitmap = new Bitmap(1, 1); m_graphics = Graphics.FromImage(m_bitmap); }
		}

		public Graphics Graphics { get { return m_graphics; } }

		public void Dispose()
		{
			if (m_graphics != null) m_graphics.Dispose();
			if (m_bitmap != null) m_bitmap.Dispose();
			m_graphics = null; m_bitmap = null;
		}
	}
}
