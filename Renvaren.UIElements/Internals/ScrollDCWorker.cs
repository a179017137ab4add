namespace Renvaren.UIElements.Internals
{
	using System;
	using System.Runtime.InteropServices;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Win32 rectangle layout, stored as two corner points rather than as location plus size, so it
	/// can be passed by reference to ScrollDC.
	/// </summary>
	internal struct RECT 
	{                
        /// <summary>
        /// Left 	Specifies the x-coordinate of the upper-left corner of the rectangle.
        /// </summary>
		public int left;
		/// <summary>
		/// Top 	Specifies the y-coordinate of the upper-left corner of the rectangle.
		/// </summary>
		public int top;
		/// <summary>
		/// Right 	Specifies the x-coordinate of the lower-right corner of the rectangle.
		/// </summary>
		public int right;
		/// <summary>
		/// Bottom 	Specifies the y-coordinate of the lower-right corner of the rectangle.
		/// </summary>
		public int bottom;

		public static RECT FromRectangle(Rectangle r) 
		{
			RECT rect = new RECT();

			rect.left = r.Left;
			rect.top = r.Top;
			rect.right = r.Right;
			rect.bottom = r.Bottom;

			return rect;
		}

		public Rectangle ToRectangle() 
		{
			// Right and bottom are exclusive, so width and height are plain differences; left 10
			// and right 30 give width 20.
			return new Rectangle(left, top, right - left, bottom - top);
		}
		
	}

	internal class ScrollDCWorker
	{
		/// <summary>
		/// Wraps the native ScrollDC call; a nonzero return means success.
		/// </summary>
		[DllImport("user32.dll", CharSet = CharSet.Unicode,EntryPoint="ScrollDC")]
		private static extern int ScrollDC_DSK(
			IntPtr hDC,           
			int dx,			
			int dy,			
			ref RECT lprcScroll,	
			ref RECT lprcClip,		
			IntPtr hrgnUpdate,	
			ref RECT lprcUpdate	
			);
		private static int ScrollDC(
			IntPtr hDC,           
			int dx,			
			int dy,			
			ref RECT lprcScroll,	
			ref RECT lprcClip,		
			IntPtr hrgnUpdate,	
			ref RECT lprcUpdate	
			)
		{
			return ScrollDC_DSK(hDC, dx, dy, ref lprcScroll, ref lprcClip, hrgnUpdate, ref lprcUpdate);
		}

		/// <summary>
		/// The update rectangle is the area exposed by the scroll, which the caller has to repaint;
		/// it is converted back from corner form to location plus size.
		/// </summary>
		public static bool ScrollDC(IntPtr hDC, int dx, int dy, 
			Rectangle rScroll, Rectangle rClip, 
			IntPtr region, out Rectangle rUpdate) 
		{			
			RECT rs = RECT.FromRectangle(rScroll);
			RECT rc = RECT.FromRectangle(rClip);
			RECT ru = new RECT();

			int result = ScrollDC(hDC, dx, dy, ref rs, ref rc, region, ref ru);
			
			rUpdate = new Rectangle(ru.left, ru.top, ru.right - ru.left, ru.bottom-ru.top);
			return result != 0;
		}

		/// <summary>
		/// Same as the overload above, but passes no update region and discards the update
		/// rectangle, for callers that only need to know whether the scroll succeeded.
		/// </summary>
		public static bool ScrollDC(IntPtr hDC, int dx, int dy, 
			Rectangle rScroll, Rectangle rClip) 
		{			
			RECT ru = new RECT();
			RECT rs = RECT.FromRectangle(rScroll);
			RECT rc = RECT.FromRectangle(rClip);

			System.IntPtr region = System.IntPtr.Zero; 
			int result = ScrollDC(hDC, dx, dy, ref rs, ref rc, region, ref ru);
			
			return result != 0;
		}
	}
}
