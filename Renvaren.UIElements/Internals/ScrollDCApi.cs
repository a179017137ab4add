/*
 * Scrolls already painted pixels by a horizontal or vertical offset and reports the strip that
 * still needs painting. ScrollCtrlContent opens a Graphics on the control and calls ScrollDC. On
 * Windows, ScrollDC passes the device context to a native worker; elsewhere it moves back-buffer
 * pixels. The control then invalidates only the returned strip, or the whole area when scrolling
 * failed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.Drawing;
using Renvaren.UIElements.Controls;   																			

namespace Renvaren.UIElements.Internals
{									  
	internal class ScrollDCApi 
	{
		public static bool ScrollDC(Graphics gx, int dx, int dy, Rectangle rect, Rectangle clip, out Rectangle updateRect)
		{
			// Preset to the whole rectangle, so a false result from the back-buffer path still
			// reports everything as needing repaint.
			updateRect = rect;
			if (!NativeMethods.IsWindows)
				return ScrollBackBuffer(gx, dx, dy, rect, clip, ref updateRect);
			IntPtr hdc = IntPtr.Zero;
			bool bOK = false;
			try
			{
				hdc = gx.GetHdc();
				bOK = ScrollDCWorker.ScrollDC(hdc, dx, dy, rect, clip, IntPtr.Zero, out updateRect);
			}
			finally
			{
				// Release only when GetHdc succeeded; the Graphics can't draw again until its
				// handle is released.
				if (hdc != IntPtr.Zero)
				{
					gx.ReleaseHdc(hdc);
				}
			}
			return bOK;
		}

		/// <summary>
		/// ScrollDC without user32 (Mono): the pixels of a back buffer move by (dx, dy) inside rect
		/// and the strip they uncover is returned for repainting. A screen Graphics can't be read
		/// back: then false, and the caller repaints the whole rectangle.
		/// </summary>
		private static bool ScrollBackBuffer(Graphics gx, int dx, int dy, Rectangle rect, Rectangle clip, ref Rectangle updateRect)
		{
			VirtualBitmap buffer = GraphicsEx.GetVirtualBackBufferImage(gx);
			Rectangle area = Rectangle.Intersect(rect, clip);
			// kept is the part of the area whose pixels stay visible after the shift. For area
			// (0,0,100,50) and dx=10 it is (0,0,90,50), drawn at x=10, and (0,0,10,50) is returned
			// for repaint.
			Rectangle kept = area;
			kept.Offset(-dx, -dy);
			kept.Intersect(area);
			if (buffer == null || (dx != 0 && dy != 0) || kept.IsEmpty)
				return false;
			using (VirtualBitmap copy = new VirtualBitmap(kept.Width, kept.Height))
			{
				// Flush so pending drawing is in the buffer before it is copied.
				gx.Flush();
				copy.BlitFrom(gx, kept, 0, 0);
				Region oldClip = gx.Clip;
				System.Drawing.Drawing2D.CompositingMode mode = gx.CompositingMode;
				gx.SetClip(area);
				// SourceCopy replaces pixels instead of blending them with semi-transparent ones.
				gx.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy;
				gx.DrawImage(copy.m_bitmap, kept.X + dx, kept.Y + dy, kept.Width, kept.Height);
				gx.CompositingMode = mode;
				gx.Clip = oldClip;
			}
			updateRect = dx > 0 ? new Rectangle(area.X, area.Y, dx, area.Height)
				: dx < 0 ? new Rectangle(area.Right + dx, area.Y, -dx, area.Height)
				: dy > 0 ? new Rectangle(area.X, area.Y, area.Width, dy)
				: new Rectangle(area.X, area.Bottom + dy, area.Width, -dy);
			return true;
		}

		public static void ScrollCtrlContent(Control ctrl, Rectangle scrollArea, int dx, int dy)
		{
			if (dx ==0 && dy == 0)
			{
				return;
			}
			// A diagonal shift is not pixel-scrolled; the whole area is repainted.
			if (dx != 0 && dy != 0)
			{
				ctrl.Invalidate(scrollArea);
				return;
			}
			Rectangle updateRect = Rectangle.Empty;
			using (Graphics gx = ctrl.CreateGraphics())
			{
				if (!ScrollDC(gx, dx, dy, scrollArea, scrollArea, out updateRect))
				{
					updateRect = scrollArea;
				}
			}
			if (!updateRect.IsEmpty)
			{
				ctrl.Invalidate(updateRect);
			}
		}
	}
}
