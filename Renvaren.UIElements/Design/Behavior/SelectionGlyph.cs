namespace Renvaren.UIElements.Design.Behavior
{
	using System.Drawing;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;
	using System.Windows.Forms.Design.Behavior;

	/// <summary>
	/// Base of the designer's selection glyphs: the glyph's bounds, the part that answers the
	/// mouse with its cursor, and the resize/move rules it stands for.
	/// </summary>
	public abstract class SelectionGlyph : Glyph
	{
		protected Rectangle m_bounds;
		protected Rectangle m_hitBounds;
		protected Cursor m_hitTestCursor;
		protected SelectionRules m_rules;

		protected SelectionGlyph(System.Windows.Forms.Design.Behavior.Behavior behavior) : base(behavior) { }

		public override Rectangle Bounds { get { return m_bounds; } }
		public SelectionRules SelectionRules { get { return m_rules; } }
		public Cursor HitTestCursor { get { return m_hitTestCursor; } }

		public override Cursor GetHitTest(Point p) { return m_hitBounds.Contains(p) ? m_hitTestCursor : null; }

		public override void Paint(PaintEventArgs pe) { }
	}
}
