/*
 * Selection glyph that paints a lock handle at a locked control's top-left corner. It sets no
 * selection rules and uses the default cursor, so it offers no move or resize.
 */
using System.Drawing;
using System.Windows.Forms.Design;
using System.Windows.Forms;

namespace Renvaren.UIElements.Design.Behavior
{
	/// <summary>
	/// Glyph for displaying a locked handle during selection
	/// </summary>
	public class LockedHandleGlyph : SelectionGlyph
	{
		/// <summary>
		/// Constructor
		/// </summary>
		internal LockedHandleGlyph(Rectangle controlBounds, bool primarySelection) : base(null)
		{
			m_primary = primarySelection;

			m_hitTestCursor = System.Windows.Forms.Cursors.Default;
			m_rules = SelectionRules.None;

			// The handle is shifted up and left by its own size minus the overlap, so it sits
			// outside the corner and overlaps the control by LOCKHANDLEOVERLAP.
			m_bounds = new Rectangle( controlBounds.X + Utils.LOCKHANDLEOVERLAP - Utils.LOCKHANDLEWIDTH, 
									  controlBounds.Y + Utils.LOCKHANDLEOVERLAP - Utils.LOCKHANDLEHEIGHT,
									  Utils.LOCKHANDLEWIDTH,
									  Utils.LOCKHANDLEHEIGHT);
			// The clickable area is exactly the painted area.
			m_hitBounds = m_bounds;
		}

		public override void Paint(PaintEventArgs pe)
		{
			Utils.DrawLockedHandle(pe.Graphics, m_bounds, m_primary);
		}

		private bool m_primary;
	}
}
