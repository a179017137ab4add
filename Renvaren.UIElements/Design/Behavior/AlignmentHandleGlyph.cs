/*
 * Builds and paints one alignment grip on a side of a selected element in the designer. The
 * constructor picks one of four side handles and checks the element's layout to see whether it is
 * aligned to that side. It then sizes the glyph either as a bar spanning the gap between the
 * parent edge and the element, or as a small square just outside the element edge. Hit-testing
 * uses the same rectangle as painting, and Paint passes the rectangle, the resize rule and both
 * flags to Utils.DrawArrowHandle.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design.Behavior;

namespace Renvaren.UIElements.Design.Behavior
{
	public class AlignmentHandleGlyph : SelectionGlyph
	{
		private bool m_primary;
		/// <summary>
		/// True when the layout aligns the element to this handle's side or stretches it on that
		/// axis; DrawArrowHandle receives it to draw the handle accordingly.
		/// </summary>
		private bool m_set;
		public AlignmentHandleGlyph(Rectangle controlBounds, Rectangle parentBounds, ElementLayout layout, GrabHandlePosition type, System.Windows.Forms.Design.Behavior.Behavior behavior, bool primarySelection)
			: base(behavior)
		{
			m_primary = primarySelection;
			m_set = false;

			// These defaults stay for any other GrabHandlePosition: no resize rule, the default
			// cursor, and m_bounds as the base class left it.
			m_hitTestCursor = Cursors.Default;
			m_rules = System.Windows.Forms.Design.SelectionRules.None;

			int hAlign = 0;
			int vAlign = 0;

			int centerX = controlBounds.X + controlBounds.Width/2 - Utils.HANDLESIZE/2;
			int centerY = controlBounds.Y + controlBounds.Height/2 - Utils.HANDLESIZE/2;
			int handleOffset = Utils.HANDLEOVERLAP - Utils.HANDLESIZE;

			GrabHandlePosition currHandle = type;
			switch(currHandle)
			{
				case GrabHandlePosition.TopCenter:
					// Gap from the parent's top to the element's top, shifted by handleOffset and
					// one pixel; for example, element Y 50 in a parent at Y 10 gives 39 +
					// handleOffset. Only a gap at least one handle high becomes a bar; otherwise a
					// square sits above the element.
					hAlign = controlBounds.Y - parentBounds.Y + handleOffset - 1;
					m_set = layout.VerticalAlignment == VAlignment.Top || layout.VerticalAlignment == VAlignment.Stretch;
					if(m_set && hAlign >= Utils.HANDLESIZE)
						m_bounds = new Rectangle(centerX, parentBounds.Y, Utils.HANDLESIZE, hAlign);
					else
						m_bounds = new Rectangle(centerX, controlBounds.Y + handleOffset - Utils.HANDLESIZE - 1, Utils.HANDLESIZE, Utils.HANDLESIZE);
					m_hitTestCursor = Cursors.Hand;
					m_rules = System.Windows.Forms.Design.SelectionRules.TopSizeable;
					break;

				case GrabHandlePosition.BottomCenter:
					hAlign = parentBounds.Bottom - controlBounds.Bottom + handleOffset;
					m_set = layout.VerticalAlignment == VAlignment.Bottom || layout.VerticalAlignment == VAlignment.Stretch;
					// Bottom and right bars start at the element edge and extend outward by the
					// gap, while top and left bars start at the parent edge.
					if(m_set && hAlign > Utils.HANDLESIZE)
						m_bounds = new Rectangle(centerX, controlBounds.Bottom - handleOffset, Utils.HANDLESIZE, hAlign);
					else
						m_bounds = new Rectangle(centerX, controlBounds.Bottom - handleOffset + 1, Utils.HANDLESIZE, Utils.HANDLESIZE);
					m_hitTestCursor = Cursors.Hand;
					m_rules = System.Windows.Forms.Design.SelectionRules.BottomSizeable;
					break;

				case GrabHandlePosition.MiddleLeft:
					vAlign = controlBounds.X - parentBounds.X + handleOffset - 1;
					m_set = layout.HorizontalAlignment == HAlignment.Left || layout.HorizontalAlignment == HAlignment.Stretch;
					if(m_set && vAlign >= Utils.HANDLESIZE)
						m_bounds = new Rectangle(parentBounds.X, centerY, vAlign, Utils.HANDLESIZE);
					else
						m_bounds = new Rectangle(controlBounds.X + handleOffset - Utils.HANDLESIZE - 2, centerY, Utils.HANDLESIZE, Utils.HANDLESIZE);
					m_hitTestCursor = Cursors.Hand;
					m_rules = System.Windows.Forms.Design.SelectionRules.LeftSizeable;
					break;

				case GrabHandlePosition.MiddleRight:
					vAlign = parentBounds.Right - controlBounds.Right + handleOffset - 1;
					m_set = layout.HorizontalAlignment == HAlignment.Right || layout.HorizontalAlignment == HAlignment.Stretch;
					if(m_set && vAlign > Utils.HANDLESIZE)
						m_bounds = new Rectangle(controlBounds.Right - handleOffset, centerY, vAlign, Utils.HANDLESIZE);
					else
						m_bounds = new Rectangle(controlBounds.Right - handleOffset, centerY, Utils.HANDLESIZE, Utils.HANDLESIZE);
					m_hitTestCursor = Cursors.Hand;
					m_rules = System.Windows.Forms.Design.SelectionRules.RightSizeable;
					break;

				default:
					break;
			}
			m_hitBounds = m_bounds;
		}
		public override void Paint(PaintEventArgs pe)
		{
			Utils.DrawArrowHandle(pe.Graphics, m_bounds, m_rules, m_set, m_primary);
		}
	}
}
