using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;

namespace Renvaren.UIElements
{
	/// <summary>
	/// How an image brush draws its image: a transparent (colour-key) colour, and a repeat block
	/// (its centre and size in image pixels) that is stretched to fill while the image parts around
	/// it keep their size, so frames and rounded pictures scale without distortion. Without a block
	/// (size 0,0, centre -1,-1) the image follows the brush's ImageLayout.
	/// </summary>
	[TypeConverter(typeof(Renvaren.UIElements.Design.ImageBrushPropertiesConverter))]
	[Editor(typeof(Renvaren.UIElements.Design.ImageBrushPropertiesEditor), typeof(System.Drawing.Design.UITypeEditor))]
	public struct ImageBrushProperties
	{
		public static readonly ImageBrushProperties Empty = new ImageBrushProperties(Color.Transparent);

		Color m_transparentColor;
		Point m_center;
		Size m_size;
		bool m_hasAlpha;

		public ImageBrushProperties(Color transparentColor) : this(transparentColor, Size.Empty, new Point(-1, -1)) { }
		public ImageBrushProperties(Size repeatBlockSize, Point repeatBlockCenter) : this(Color.Transparent, repeatBlockSize, repeatBlockCenter) { }
		public ImageBrushProperties(Color transparentColor, Size repeatBlockSize, Point repeatBlockCenter)
		{
			m_transparentColor = transparentColor; m_size = repeatBlockSize; m_center = repeatBlockCenter; m_hasAlpha = false;
		}
		public ImageBrushProperties(int centerX, int centerY, int width, int height) : this(Color.Transparent, new Size(width, height), new Point(centerX, centerY)) { }

		public Color TransparentColor { get { return m_transparentColor; } set { m_transparentColor = value; } }
		public Point RepeatBlockCenter { get { return m_center; } set { m_center = value; } }
		public Size RepeatBlockSize { get { return m_size; } set { m_size = value; } }
		/// <summary>Set by the brush when its image has transparent pixels.</summary>
		[Browsable(false)] public bool HasAlphaChannel { get { return m_hasAlpha; } set { m_hasAlpha = value; } }
		[Browsable(false)] public bool IsEmpty { get { return m_size.IsEmpty && (m_transparentColor.A == 0); } }

		/// <summary>"centerX,centerY,width,height[,#AARRGGBB]" as theme files hold it.</summary>
		public override string ToString()
		{
			string s = string.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3}", m_center.X, m_center.Y, m_size.Width, m_size.Height);
			return m_transparentColor.A != 0 ? s + ",#" + m_transparentColor.ToArgb().ToString("X8") : s;
		}

		public void FromString(string s)
		{
			string[] p = s.Split(',');
			m_center = new Point(int.Parse(p[0], CultureInfo.InvariantCulture), int.Parse(p[1], CultureInfo.InvariantCulture));
			m_size = new Size(int.Parse(p[2], CultureInfo.InvariantCulture), int.Parse(p[3], CultureInfo.InvariantCulture));
			m_transparentColor = p.Length > 4 ? Color.FromArgb(int.Parse(p[4].Trim().TrimStart('#'), NumberStyles.HexNumber)) : Color.Transparent;
		}

		/// <summary>Draws the image at its own size at location.</summary>
		public static void DrawImage(UIPaintEventArgs e, Image image, Point location)
		{
			e.Graphics.DrawImage(image, new Rectangle(location, image.Size), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel);
		}

		// splits one axis of the image into the part before the block, the block and the part after,
		// and the destination into the same three parts (the block takes what is left)
		static void Split(int imgLen, int center, int block, int dstLen, int[] src, int[] dst)
		{
			if (block <= 0 || center < 0)
			{
				src[0] = 0; src[1] = imgLen; src[2] = 0;
				dst[0] = 0; dst[1] = dstLen; dst[2] = 0;
				return;
			}
			src[0] = Math.Max(0, center - block / 2); src[1] = Math.Min(block, imgLen - src[0]); src[2] = imgLen - src[0] - src[1];
			dst[0] = Math.Min(src[0], dstLen); dst[2] = Math.Min(src[2], dstLen - dst[0]); dst[1] = dstLen - dst[0] - dst[2];
		}

		/// <summary>
		/// Fills dst (within clip) with fill, then draws the image: by its repeat block when there
		/// is one, else as the layout says; the image is shifted back by origin (panorama view).
		/// </summary>
		public void DrawImage(UIPaintEventArgs e, Image image, ImageLayout layout, Rectangle dst, Rectangle clip, Point origin, Brush fill, Brush alpha, Point imageOrigin)
		{
			Graphics g = e.Graphics;
			Rectangle area = clip.IsEmpty ? dst : Rectangle.Intersect(dst, clip);
			if (area.IsEmpty) return;
			if (fill != null)
				g.FillRectangle(fill, area);
			ImageAttributes ia = null;
			if (m_transparentColor.A != 0)
			{
				ia = new ImageAttributes();
				ia.SetColorKey(m_transparentColor, m_transparentColor);
			}
			Rectangle r = dst;
			r.Offset(-origin.X, -origin.Y);
			if (!m_size.IsEmpty)
			{
				int[] sx = new int[3], sy = new int[3], dx = new int[3], dy = new int[3];
				Split(image.Width, m_center.X, m_size.Width, r.Width, sx, dx);
				Split(image.Height, m_center.Y, m_size.Height, r.Height, sy, dy);
				for (int j = 0, srcY = 0, dstY = r.Y; j < 3; srcY += sy[j], dstY += dy[j], j++)
					for (int i = 0, srcX = 0, dstX = r.X; i < 3; srcX += sx[i], dstX += dx[i], i++)
						if (sx[i] > 0 && sy[j] > 0 && dx[i] > 0 && dy[j] > 0)
							Renvaren.Drawing.ImagePart.Draw(g, image, new Rectangle(dstX, dstY, dx[i], dy[j]), new Rectangle(srcX, srcY, sx[i], sy[j]), ia);
			}
			else if (layout == ImageLayout.Tile)
			{
				using (TextureBrush tb = ia == null ? new TextureBrush(image) : new TextureBrush(image, new Rectangle(Point.Empty, image.Size), ia))
				{
					tb.TranslateTransform(r.X, r.Y);
					g.FillRectangle(tb, area);
				}
			}
			else
			{
				Rectangle to = new Rectangle(r.Location, image.Size), from = new Rectangle(Point.Empty, image.Size);
				if (layout == ImageLayout.Stretch)
					to = r;
				else if (layout == ImageLayout.Center)
					to.Offset((r.Width - image.Width) / 2, (r.Height - image.Height) / 2);
				else if (layout == ImageLayout.Fit)
				{
					// the whole image, keeping its proportions
					float f = Math.Min((float)r.Width / image.Width, (float)r.Height / image.Height);
					to.Size = new Size((int)(image.Width * f), (int)(image.Height * f));
					to.Offset((r.Width - to.Width) / 2, (r.Height - to.Height) / 2);
				}
				else if (layout == ImageLayout.Fill)
				{
					// the area covered, keeping the proportions: the middle of the image is taken
					float f = Math.Max((float)r.Width / image.Width, (float)r.Height / image.Height);
					from.Size = new Size((int)(r.Width / f), (int)(r.Height / f));
					from.Offset((image.Width - from.Width) / 2, (image.Height - from.Height) / 2);
					to = r;
				}
				Renvaren.Drawing.ImagePart.Draw(g, image, to, from, ia);
			}
			if (ia != null) ia.Dispose();
		}
	}
}
