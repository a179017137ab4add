using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace Renvaren.Drawing
{
	/// <summary>
	/// An off-screen 32-bit ARGB bitmap with its own Graphics, into which colours and bitmaps are
	/// alpha-blended. A requested 16-bit format is kept 32-bit (libgdiplus has no RGB565).
	/// </summary>
	public class VirtualBitmap : IDisposable
	{
		[Flags]
		public enum BlendMirroring { None = 0, Horizontal = 1, Vertical = 2 }

		internal Bitmap m_bitmap;
		Graphics m_graphics;

		public VirtualBitmap(int width, int height) : this(width, height, PixelFormat.Format32bppArgb) { }
		public VirtualBitmap(int width, int height, PixelFormat format)
		{
			m_bitmap = new Bitmap(Math.Max(1, width), Math.Max(1, height), PixelFormat.Format32bppArgb);
		}

		public int Width { get { return m_bitmap.Width; } }
		public int Height { get { return m_bitmap.Height; } }
		public PixelFormat PixelFormat { get { return m_bitmap.PixelFormat; } }

		/// <summary>The Graphics that draws into this bitmap.</summary>
		internal Graphics Graphics
		{
			get
			{
				if (m_graphics == null)
				{
					m_graphics = Graphics.FromImage(m_bitmap);
					GraphicsEx.Register(m_graphics, this);
				}
				return m_graphics;
			}
		}

		/// <summary>Blends a colour (its alpha) over a rectangle.</summary>
		public void BlendRect(Rectangle rect, Color color)
		{
			if (rect.Width <= 0 || rect.Height <= 0) return;
			using (SolidBrush b = new SolidBrush(color))
				Graphics.FillRectangle(b, rect);
		}

		/// <summary>
		/// Blends the part of <paramref name="src"/> that starts at (srcX, srcY) into dst; the source
		/// is first mirrored as asked (one corner bitmap serves all four corners).
		/// </summary>
		public void BlendRect(Rectangle dst, Bitmap src, int srcX, int srcY, BlendMirroring mirroring)
		{
			if (dst.Width <= 0 || dst.Height <= 0) return;
			Bitmap b = src;
			if (mirroring != BlendMirroring.None)
			{
				b = (Bitmap)src.Clone();
				b.RotateFlip(mirroring == BlendMirroring.Horizontal ? RotateFlipType.RotateNoneFlipX :
					mirroring == BlendMirroring.Vertical ? RotateFlipType.RotateNoneFlipY : RotateFlipType.RotateNoneFlipXY);
			}
			Graphics.DrawImage(b, dst, new Rectangle(srcX, srcY, dst.Width, dst.Height), GraphicsUnit.Pixel);
			if (b != src) b.Dispose();
		}

		/// <summary>
		/// Copies srcRect of what was drawn through <paramref name="src"/> to (dstX, dstY). Only a
		/// Graphics over a VirtualBitmap can be read back; from any other nothing is copied.
		/// </summary>
		public void BlitFrom(Graphics src, Rectangle srcRect, int dstX, int dstY)
		{
			VirtualBitmap from = GraphicsEx.GetVirtualBackBufferImage(src);
			if (from == null || from == this) return;
			Graphics g = Graphics;
			g.ResetClip();
			System.Drawing.Drawing2D.CompositingMode mode = g.CompositingMode;
			g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy;
			g.DrawImage(from.m_bitmap, new Rectangle(dstX, dstY, srcRect.Width, srcRect.Height), srcRect, GraphicsUnit.Pixel);
			g.CompositingMode = mode;
		}

		public void Dispose()
		{
			if (m_graphics != null) { GraphicsEx.Unregister(m_graphics); m_graphics.Dispose(); m_graphics = null; }
			if (m_bitmap != null) { m_bitmap.Dispose(); m_bitmap = null; }
		}
	}

	/// <summary>A back buffer shared by the controls that paint through it; it grows to the largest control.</summary>
	public class VirtualBackBuffer
	{
		VirtualBitmap m_image;

		public VirtualBitmap GetImage(Control control)
		{
			Size sz = control.ClientSize;
			if (m_image == null || m_image.Width < sz.Width || m_image.Height < sz.Height)
			{
				VirtualBitmap old = m_image;
				m_image = new VirtualBitmap(Math.Max(sz.Width, old == null ? 1 : old.Width), Math.Max(sz.Height, old == null ? 1 : old.Height));
				if (old != null) old.Dispose();
			}
			return m_image;
		}

		public Graphics GetGraphics(Control control)
		{
			Graphics g = GetImage(control).Graphics;
			g.ResetClip();
			return g;
		}
	}

	public static class VirtualBackBufferManager
	{
		static readonly Dictionary<string, VirtualBackBuffer> s_buffers = new Dictionary<string, VirtualBackBuffer>();

		/// <summary>The back buffer of that name, created on first use.</summary>
		public static VirtualBackBuffer GetBackBuffer(string name)
		{
			lock (s_buffers)
			{
				VirtualBackBuffer b;
				if (!s_buffers.TryGetValue(name, out b))
					s_buffers[name] = b = new VirtualBackBuffer();
				return b;
			}
		}
	}
}
