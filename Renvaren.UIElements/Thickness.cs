/*
 * A mutable value type holding four side widths (left, top, right, bottom) for margins and
 * padding. It shrinks rectangles, scales by separate horizontal and vertical factors, and
 * round-trips through the comma-separated invariant-culture string that theme files hold. Equality
 * compares all four sides field by field.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;

namespace Renvaren.UIElements
{
	/// <summary>Space around the four sides of an element (margins, padding).</summary>
	[Serializable]
	[TypeConverter(typeof(Renvaren.UIElements.Design.ThicknessConverter))]
	public struct Thickness
	{
		public static readonly Thickness Empty = new Thickness(0);

		int m_left, m_top, m_right, m_bottom;

		public Thickness(int all) : this(all, all, all, all) { }
		/// <summary>
		/// Horizontal goes to left and right, vertical to top and bottom, so Thickness(4, 2) gives
		/// 4,2,4,2.
		/// </summary>
		public Thickness(int horizontal, int vertical) : this(horizontal, vertical, horizontal, vertical) { }
		public Thickness(int left, int top, int right, int bottom) { m_left = left; m_top = top; m_right = right; m_bottom = bottom; }
		public Thickness(Thickness t) : this(t.m_left, t.m_top, t.m_right, t.m_bottom) { }

		public int Left { get { return m_left; } set { m_left = value; } }
		public int Top { get { return m_top; } set { m_top = value; } }
		public int Right { get { return m_right; } set { m_right = value; } }
		public int Bottom { get { return m_bottom; } set { m_bottom = value; } }

		/// <summary>The width of all sides when they are equal, else -1; setting it sets all four.</summary>
		[RefreshProperties(RefreshProperties.All)]
		public int All
		{
			// Sides that differ give -1, so 1,2,1,2 reads -1 while 3,3,3,3 reads 3.
			get { return ShouldSerializeAll() ? m_left : -1; }
			set { m_left = m_top = m_right = m_bottom = value; }
		}

		[Browsable(false)] public int Horizontal { get { return m_left + m_right; } }
		[Browsable(false)] public int Vertical { get { return m_top + m_bottom; } }
		[Browsable(false)] public Size Size { get { return new Size(Horizontal, Vertical); } }

		internal bool ShouldSerializeAll() { return m_left == m_top && m_left == m_right && m_left == m_bottom; }

		/// <summary>The rectangle shrunk by this thickness.</summary>
		public Rectangle Apply(Rectangle r)
		{
			// Nothing is clamped: a 10-wide rectangle with left 4 and right 8 comes out 2 wider to
			// the right of its new X but -2 wide.
			return new Rectangle(r.X + m_left, r.Y + m_top, r.Width - Horizontal, r.Height - Vertical);
		}

		public void Scale(float dx, float dy)
		{
			// Each side is rounded on its own, and Math.Round rounds halves to even, so left 3
			// scaled by 1.5 gives 4.
			m_left = (int)Math.Round(m_left * dx); m_right = (int)Math.Round(m_right * dx);
			m_top = (int)Math.Round(m_top * dy); m_bottom = (int)Math.Round(m_bottom * dy);
		}

		/// <summary>"left,top,right,bottom", as theme files hold it.</summary>
		public string ToShortString()
		{
			return string.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3}", m_left, m_top, m_right, m_bottom);
		}

		/// <summary>Reads ToShortString's form; a single number sets all sides.</summary>
		public void FromShortString(string s)
		{
			string[] p = s.Split(',');
			int[] v = new int[4];
			for (int i = 0; i < 4; i++)
				v[i] = int.Parse(p[p.Length == 4 ? i : 0].Trim(), CultureInfo.InvariantCulture);
			m_left = v[0]; m_top = v[1]; m_right = v[2]; m_bottom = v[3];
		}

		public static implicit operator Size(Thickness t) { return t.Size; }
		public static bool operator ==(Thickness a, Thickness b) { return a.m_left == b.m_left && a.m_top == b.m_top && a.m_right == b.m_right && a.m_bottom == b.m_bottom; }
		public static bool operator !=(Thickness a, Thickness b) { return !(a == b); }
		public override bool Equals(object obj) { return obj is Thickness && this == (Thickness)obj; }
		/// <summary>
		/// Sides are shifted by 0, 8, 16 and 24 bits and XORed, so 1,0,0,0 hashes to 1 and 0,1,0,0
		/// to 256.
		/// </summary>
		public override int GetHashCode() { return m_left ^ (m_top << 8) ^ (m_right << 16) ^ (m_bottom << 24); }
		public override string ToString() { return ToShortString(); }
	}
}
