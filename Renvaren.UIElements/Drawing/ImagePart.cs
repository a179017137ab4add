using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace Renvaren.Drawing
{
	/// <summary>
	/// Draws part of an image stretched to a rectangle. libgdiplus (Mono) paints nothing beyond
	/// the part's own size when a source rectangle is stretched along one axis only; there the part
	/// is first copied (attributes applied) into a bitmap of its own, which it stretches right.
	/// </summary>
	internal static class ImagePart
	{
		static readonly bool s_mono = Type.GetType("Mono.Runtime") != null;

		internal static void Draw(Graphics g, Image image, Rectangle dst, Rectangle src, ImageAttributes attributes)
		{
			if (!s_mono || dst.Size == src.Size || src.Width <= 0 || src.Height <= 0)
			{
				g.DrawImage(image, dst, src.X, src.Y, src.Width, src.Height, GraphicsUnit.Pixel, attributes);
				return;
			}
			using (Bitmap part = new Bitmap(src.Width, src.Height, PixelFormat.Format32bppArgb))
			{
				using (Graphics pg = Graphics.FromImage(part))
					pg.DrawImage(image, new Rectangle(0, 0, src.Width, src.Height), src.X, src.Y, src.Width, src.Height, GraphicsUnit.Pixel, attributes);
				g.DrawImage(part, dst);
			}
		}
	}
}
