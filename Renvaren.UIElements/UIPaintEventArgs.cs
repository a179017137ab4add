using Renvaren.Data;
using Renvaren.UIElements.Themes;

using Renvaren.Drawing;
using System.Drawing;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Handler raised when an element asks to be redrawn.
	/// </summary>
	public delegate void UIInvalidateEventHandler(object sender, UIInvalidateEventArgs e);

	 
	/// <summary>
	/// Unlike the usual paint handler, this one also receives the rectangle to paint.
	/// </summary>
	public delegate void UIPaintEventHandler(object sender, UIPaintEventArgs e, System.Drawing.Rectangle rect);

	 

	
	/// <summary>
	/// Paint data of an element: the Graphics and the current clip, which elements narrow and
	/// restore while they paint their children. VirtualBuffer is the bitmap behind the Graphics
	/// when painting goes through a back buffer, else null.
	/// </summary>
	public class UIPaintEventArgs : System.EventArgs, System.IDisposable
	{
		Graphics m_graphics;
		UIClip m_clip;

		UIPaintEventArgs(Graphics g, Rectangle clip)
		{
			m_graphics = g;
			m_clip = new UIClip((Region)null, clip);
			g.SetClip(clip);
		}

		public static UIPaintEventArgs Create(Graphics g, Graphics flushOutput)
		{
			return new UIPaintEventArgs(g, Rectangle.Round(g.VisibleClipBounds));
		}

		public static UIPaintEventArgs Create(Graphics g, Rectangle clip, Graphics parent)
		{
			return new UIPaintEventArgs(g, clip);
		}

		public Graphics Graphics { get { return m_graphics; } }
		public UIClip Clip { get { return m_clip; } }
		public VirtualBitmap VirtualBuffer { get { return GraphicsEx.GetVirtualBackBufferImage(m_graphics); } }

		/// <summary>Number of rounded clip regions in force (elements count them up and down).</summary>
		public int RoundClipCounter { get; set; }

		public void SetClip(UIClip clip)
		{
			m_clip = clip;
			if (clip.Region != null)
				m_graphics.Clip = clip.Region;
			else if (!clip.Rectangle.IsEmpty)
				m_graphics.SetClip(clip.Rectangle);
			else
				m_graphics.ResetClip();
		}

		public void SetClip(Region region)
		{
			SetClip(new UIClip(region, Rectangle.Round(region.GetBounds(m_graphics))));
		}

		public void IntersectClip(Rectangle rect) { SetClip(new UIClip(this, rect)); }

		public void IntersectClip(Region region)
		{
			if (region != null)
				SetClip(new UIClip(this, region.Clone()));
		}

		public void Dispose()
		{
			if (m_graphics != null)
				m_graphics.ResetClip();
			m_graphics = null;
		}
	}
}
