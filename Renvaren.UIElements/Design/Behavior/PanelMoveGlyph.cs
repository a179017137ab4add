/*
 * Draws a panel's move handle in the designer: a glyphSize square, hit-tested over its whole area
 * with a four-way cursor, painted from a bitmap loaded on first use.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design.Behavior;

namespace Renvaren.UIElements.Design.Behavior 
{
    public class PanelMoveGlyph : SelectionGlyph 
    {
		private Bitmap m_moveGlyph;

		public PanelMoveGlyph(Rectangle bounds, int glyphSize, int glyphOffset, System.Windows.Forms.Design.Behavior.Behavior behavior) : base(behavior) 
		{
			m_rules = System.Windows.Forms.Design.SelectionRules.Moveable;
			m_hitTestCursor = System.Windows.Forms.Cursors.SizeAll;
			// The square is centred on the top edge: with glyphSize 16 it starts 8 pixels above
			// bounds.Y, and it is shifted right by glyphOffset.
			m_bounds = new Rectangle(bounds.X + glyphOffset, bounds.Y - (int)(glyphSize * 0.5), glyphSize, glyphSize);
			m_hitBounds = m_bounds;
		}

		public override void Paint(PaintEventArgs pe) 
		{
			pe.Graphics.DrawImage(this.MoveGlyph, Bounds);
		}

		private Bitmap MoveGlyph {
			get {
				if (m_moveGlyph == null) {
					m_moveGlyph = new Bitmap(typeof(ControlBodyGlyph), "MoverGlyph.bmp");
					m_moveGlyph.MakeTransparent();
				}
				return m_moveGlyph;
			}
		}
    }
}
