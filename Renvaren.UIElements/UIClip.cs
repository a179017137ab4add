using System.Drawing;

namespace Renvaren.UIElements
{
	/// <summary>
	/// A paint clip: its bounding rectangle and, when the clip is not a plain rectangle (rounded
	/// corners), its region. Empty means no clip of its own. Callers dispose the Region they made.
	/// </summary>
	public class UIClip
	{
		public static readonly UIClip Empty = new UIClip((Region)null, Rectangle.Empty);

		Region m_region;
		Rectangle m_rect;

		public UIClip(Rectangle rect) : this(new Region(rect), rect) { }

		public UIClip(Region region, Rectangle rect)
		{
			m_region = region;
			m_rect = rect;
		}

		/// <summary>The current clip of e narrowed to rect.</summary>
		public UIClip(UIPaintEventArgs e, Rectangle rect)
		{
			UIClip cur = e.Clip;
			m_rect = cur.m_rect.IsEmpty ? rect : Rectangle.Intersect(cur.m_rect, rect);
			m_region = cur.m_region != null ? cur.m_region.Clone() : new Region(m_rect);
			m_region.Intersect(rect);
		}

		/// <summary>The current clip of e narrowed to region (which this clip takes over).</summary>
		public UIClip(UIPaintEventArgs e, Region region)
		{
			UIClip cur = e.Clip;
			m_region = region;
			if (cur.m_region != null)
				m_region.Intersect(cur.m_region);
			else if (!cur.m_rect.IsEmpty)
				m_region.Intersect(cur.m_rect);
			m_rect = Rectangle.Round(m_region.GetBounds(e.Graphics));
		}

		public Region Region { get { return m_region; } }
		public Rectangle Rectangle { get { return m_rect; } }

		/// <summary>Narrows this clip to rect.</summary>
		public void IntersectClip(Graphics g, Rectangle rect)
		{
			if (m_region != null)
			{
				m_region.Intersect(rect);
				m_rect = Rectangle.Round(m_region.GetBounds(g));
			}
			else
				m_rect = Rectangle.Intersect(m_rect, rect);
		}
	}
}
