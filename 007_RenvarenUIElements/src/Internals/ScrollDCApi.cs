using System;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.UIElements.Controls;   																			

namespace Renvaren.UIElements.Internals
{									  
	internal class ScrollDCApi 
	{
		public static bool ScrollDC(Graphics gx, int dx, int dy, Rectangle rect, Rectangle clip, out Rectangle updateRect)
		{
			updateRect = rect;
			IntPtr hdc = IntPtr.Zero;
			bool bOK = false;
			try
			{
				// The HDC must be released in the finally block; otherwise the Graphics stays
				// locked.
				hdc = gx.GetHdc();
				bOK = ScrollDCWorker.ScrollDC(hdc, dx, dy, rect, clip, IntPtr.Zero, out updateRect);
			}
			finally
			{
				if (hdc != IntPtr.Zero)
				{
					gx.ReleaseHdc(hdc);
				}
			}
			return bOK;
		}

		/// <summary>
		/// Two-axis scrolls repaint the whole area, because ScrollDC shifts content along one axis
		/// only.
		/// </summary>
		public static void ScrollCtrlContent(Control ctrl, Rectangle scrollArea, int dx, int dy)
		{
			if (dx ==0 && dy == 0)
			{
				return;
			}
			if (dx != 0 && dy != 0)
			{
				ctrl.Invalidate(scrollArea);
				return;
			}
			Rectangle updateRect = Rectangle.Empty;
			using (Graphics gx = ctrl.CreateGraphics())
			{
				// If ScrollDC fails, the whole area is repainted. Otherwise only the exposed strip
				// is repainted.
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
