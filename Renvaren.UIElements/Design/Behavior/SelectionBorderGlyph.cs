using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;

namespace Renvaren.UIElements.Design.Behavior
{
	/// <summary>
	/// Provides border around an element. It can indicate selection, masked state etc.
	/// </summary>
	public class SelectionBorderGlyph : SelectionGlyph
	{
		// initialize
		Brush m_selectionBorderBrush = new HatchBrush(HatchStyle.Percent50, SystemColors.ControlDarkDark, Color.Transparent);

		/// <summary>
		/// Create a selection border glyph.
		/// </summary>
		public SelectionBorderGlyph(Rectangle controlBounds, SelectionRules selRules, SelectionBorderGlyphType type, System.Windows.Forms.Design.Behavior.Behavior behavior)
			: base(behavior)
		{
			// A border starts as not sizeable with the default cursor; only the side allowed by
			// the selection rules turns on sizing.
			m_rules = SelectionRules.None;
			m_hitTestCursor = Cursors.Default;

			// Drawing bounds stay the thin border, while hit bounds are widened below around the
			// same centre.
			m_bounds = Utils.GetBoundsForSelectionType(controlBounds, type);
			m_hitBounds = m_bounds;

			switch (type)
			{
				case SelectionBorderGlyphType.Top:
					if ((selRules & SelectionRules.TopSizeable) != 0)
					{
						m_hitTestCursor = Cursors.SizeNS;
						m_rules = SelectionRules.TopSizeable;
					}
					// extend the hit rectangle to allow easy grabbing
					m_hitBounds.Y -= (Utils.SELECTIONBORDERHITAREA - Utils.SELECTIONBORDERSIZE) / 2;
					m_hitBounds.Height += Utils.SELECTIONBORDERHITAREA - Utils.SELECTIONBORDERSIZE;
					break;
				case SelectionBorderGlyphType.Bottom:
					if ((selRules & SelectionRules.BottomSizeable) != 0)
					{
						m_hitTestCursor = Cursors.SizeNS;
						m_rules = SelectionRules.BottomSizeable;
					}
					// extend the hit rectangle to allow easy grabbing
					m_hitBounds.Y -= (Utils.SELECTIONBORDERHITAREA - Utils.SELECTIONBORDERSIZE) / 2;
					m_hitBounds.Height += Utils.SELECTIONBORDERHITAREA - Utils.SELECTIONBORDERSIZE;
					break;
				case SelectionBorderGlyphType.Left:
					if ((selRules & SelectionRules.LeftSizeable) != 0)
					{
						m_hitTestCursor = Cursors.SizeWE;
						m_rules = SelectionRules.LeftSizeable;
					}
					// extend the hit rectangle to allow easy grabbing
					m_hitBounds.X -= (Utils.SELECTIONBORDERHITAREA - Utils.SELECTIONBORDERSIZE) / 2;
					m_hitBounds.Width += Utils.SELECTIONBORDERHITAREA - Utils.SELECTIONBORDERSIZE;
					break;

				case SelectionBorderGlyphType.Right:
					if ((selRules & SelectionRules.RightSizeable) != 0)
					{
						m_hitTestCursor = Cursors.SizeWE;
						m_rules = SelectionRules.RightSizeable;
					}
					// extend the hit rectangle to allow easy grabbing
					m_hitBounds.X -= (Utils.SELECTIONBORDERHITAREA - Utils.SELECTIONBORDERSIZE) / 2;
					m_hitBounds.Width += Utils.SELECTIONBORDERHITAREA - Utils.SELECTIONBORDERSIZE;
					break;
			}
		}

		#region selection glyph interaction and painting callbacks
		/// <summary>
		/// Paints the glyph into the graphics provided.
		/// </summary>
		/// <param name="pe">The paint event data.</param>
		public override void Paint(PaintEventArgs pe)
		{
			Utils.DrawSelectionBorder(pe.Graphics, m_bounds);
		}
		#endregion selection glyph interaction and painting callbacks
	}
}
