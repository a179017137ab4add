using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;
namespace Renvaren.UIElements.Design.Behavior
{
    /// <summary>
    /// This Selection Glyph is just a border - it is not movable or sizes
	/// Unlike the SelectionGlyphs, it doesn't have a width or height and instead
	/// is reponsible for drawing a border as well as any marker squares to show
	/// the extent of the controls area. 
    /// </summary>
    public class LockedBorderGlyph : SelectionGlyph
    {
	    /// <summary>
	    /// Constructor - caller supplies the areas of the control so we can setup where we want the Border to be
	    /// </summary>
	    /// <param name="controlBounds">Control form.bounds</param>
	    /// <param name="type">The type of border we want to draw.</param>
	    internal LockedBorderGlyph(Rectangle controlBounds, SelectionBorderGlyphType type): base(null)
        {
            // A locked border allows no moving or sizing, so it has no resize rules and uses the
            // default cursor.
            this.m_hitTestCursor = Cursors.Default;
            this.m_rules = SelectionRules.None;
            this.m_bounds = Utils.GetBoundsForSelectionType(controlBounds, type);
			// The hit area equals the drawn border, so hits land only on the border itself.
			this.m_hitBounds = this.m_bounds;
		}
		
		/// <summary>
		/// Paint the border with the appointed graphics
		/// </summary>
		/// <param name="pe">Winforms paint event args</param>
        public override void Paint(PaintEventArgs pe)
        {
			Utils.DrawSelectionBorder(pe.Graphics, m_bounds);
        }
    }
}
