/*
 * Holds the colours, middle-stop offsets and fill direction of a rectangle fill, and paints it
 * with a GDI+ linear gradient brush. Each property setter goes through one helper that raises
 * PropertyChanged only when the value changes, while Reset clears the colours and offsets together
 * and raises the event once. Draw picks one of three blends: a glossy four-stop blend derived from
 * the vista colour, a plain two-stop blend, or a four-stop blend with clamped middle offsets. It
 * then fills the rectangle with the fill direction mapped to a gradient mode.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Renvaren.Drawing
{
	/// <summary>
	/// A linear gradient of two colours, or four with two middle stops at percentage offsets, or a
	/// "Vista" gradient built from one colour (VistaColor wins when its alpha is not 0).
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class GradientColor
	{
		/// <summary>
		/// Every colour starts transparent, so a new instance has CanDraw false and Draw paints
		/// nothing until some colour gets a non-zero alpha.
		/// </summary>
		Color m_start = Color.Transparent, m_end = Color.Transparent, m_mid1 = Color.Transparent, m_mid2 = Color.Transparent, m_vista = Color.Transparent;
		/// <summary>
		/// Offsets are percentages of the gradient's length; Draw clamps them to 0..100, so values
		/// outside that range are stored here but act like the nearest bound.
		/// </summary>
		int m_off1 = 50, m_off2 = 50;
		FillDirection m_dir;

		public event EventHandler PropertyChanged;

		public GradientColor(FillDirection direction) { m_dir = direction; }
		public GradientColor(Color vistaColor, FillDirection direction) { m_vista = vistaColor; m_dir = direction; }
		public GradientColor(Color start, Color end, FillDirection direction) { m_start = start; m_end = end; m_dir = direction; }
		public GradientColor(Color start, Color middle1, Color middle2, Color end, int middle1Offset, int middle2Offset, FillDirection direction)
			: this(start, end, direction) { m_mid1 = middle1; m_mid2 = middle2; m_off1 = middle1Offset; m_off2 = middle2Offset; }
		public GradientColor(GradientColor src)
		{
			m_start = src.m_start; m_end = src.m_end; m_mid1 = src.m_mid1; m_mid2 = src.m_mid2; m_vista = src.m_vista;
			m_off1 = src.m_off1; m_off2 = src.m_off2; m_dir = src.m_dir;
		}

		/// <summary>
		/// Equals compares the boxed values, so assigning a value the field already holds raises no
		/// PropertyChanged.
		/// </summary>
		void Set<T>(ref T field, T value) { if (!Equals(field, value)) { field = value; if (PropertyChanged != null) PropertyChanged(this, EventArgs.Empty); } }

		public Color StartColor { get { return m_start; } set { Set(ref m_start, value); } }
		public Color EndColor { get { return m_end; } set { Set(ref m_end, value); } }
		public Color MiddleColor1 { get { return m_mid1; } set { Set(ref m_mid1, value); } }
		public Color MiddleColor2 { get { return m_mid2; } set { Set(ref m_mid2, value); } }
		[DefaultValue(50)] public int MiddleColor1Offset { get { return m_off1; } set { Set(ref m_off1, value); } }
		[DefaultValue(50)] public int MiddleColor2Offset { get { return m_off2; } set { Set(ref m_off2, value); } }
		public Color VistaColor { get { return m_vista; } set { Set(ref m_vista, value); } }
		public FillDirection FillDirection { get { return m_dir; } set { Set(ref m_dir, value); } }

		/// <summary>True when some colour of the gradient is visible.</summary>
		[Browsable(false)]
		public bool CanDraw { get { return m_vista.A != 0 || m_start.A != 0 || m_end.A != 0 || m_mid1.A != 0 || m_mid2.A != 0; } }

		public void Reset()
		{
			// FillDirection is left as it was, and unlike the setters the event is raised even
			// when nothing changed.
			m_start = m_end = m_mid1 = m_mid2 = m_vista = Color.Transparent;
			m_off1 = m_off2 = 50;
			if (PropertyChanged != null) PropertyChanged(this, EventArgs.Empty);
		}

		/// <summary>
		/// Each RGB channel moves the fraction f of the way toward 255 and alpha is kept; for R=100
		/// and f=0.6, R becomes 100+(int)(155*0.6)=193.
		/// </summary>
		static Color Lighten(Color c, float f)
		{
			return Color.FromArgb(c.A, c.R + (int)((255 - c.R) * f), c.G + (int)((255 - c.G) * f), c.B + (int)((255 - c.B) * f));
		}

		LinearGradientMode Mode
		{
			get
			{
				// Horizontally and LeftToRightGradient both give a horizontal gradient,
				// BackwardDiagonal its own mode, and every other direction a vertical one.
				switch (m_dir)
				{
					case FillDirection.Horizontally:
					case FillDirection.LeftToRightGradient: return LinearGradientMode.Horizontal;
					case FillDirection.BackwardDiagonal: return LinearGradientMode.BackwardDiagonal;
					default: return LinearGradientMode.Vertical;
				}
			}
		}

		public void Draw(Graphics g, Rectangle rect)
		{
			// An empty rectangle or a fully transparent gradient returns before any brush is
			// created.
			if (rect.Width <= 0 || rect.Height <= 0 || !CanDraw)
				return;
			ColorBlend blend = new ColorBlend();
			if (m_vista.A != 0)
			{
				// glossy look: a light upper half, a sharp step to the base colour, lighter again at the end
				blend.Colors = new Color[] { Lighten(m_vista, 0.6f), Lighten(m_vista, 0.3f), m_vista, Lighten(m_vista, 0.25f) };
				// The two stops at 0.5 give a hard edge in the middle instead of a smooth blend.
				blend.Positions = new float[] { 0f, 0.5f, 0.5f, 1f };
			}
			else if (m_mid1.A == 0 && m_mid2.A == 0)
			{
				blend.Colors = new Color[] { m_start, m_end };
				blend.Positions = new float[] { 0f, 1f };
			}
			else
			{
				// o1 is clamped to 0..1 and o2 to o1..1, so the positions stay ascending; offsets
				// 70 and 40 give o1=0.7 and o2=max(70,40)/100=0.7, putting both middle stops at
				// 70%.
				float o1 = Math.Max(0, Math.Min(100, m_off1)) / 100f, o2 = Math.Max(o1 * 100, Math.Min(100, m_off2)) / 100f;
				// If only one middle colour is set, the other still appears in the blend as a
				// transparent stop.
				blend.Colors = new Color[] { m_start, m_mid1, m_mid2, m_end };
				blend.Positions = new float[] { 0f, o1, o2, 1f };
			}
			// the brush rectangle is one pixel larger so the last row/column gets the end colour
			Rectangle br = new Rectangle(rect.X, rect.Y, rect.Width + 1, rect.Height + 1);
			// The brush paints the InterpolationColors set next, which take precedence over the
			// two colours passed here; only the rectangle and the mode matter.
			using (LinearGradientBrush b = new LinearGradientBrush(br, Color.Black, Color.Black, Mode))
			{
				b.InterpolationColors = blend;
				g.FillRectangle(b, rect);
			}
		}
	}
}
