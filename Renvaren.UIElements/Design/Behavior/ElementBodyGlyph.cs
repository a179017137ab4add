namespace Renvaren.UIElements.Design.Behavior
{
	using System;
	using System.Drawing;
	using System.Drawing.Design;
	using System.Windows.Forms;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.ComponentModel.Design.Serialization;
	using System.Windows.Forms.Design;
	using System.Windows.Forms.Design.Behavior;

    /// <summary>
    /// Represents the designer services component body.
    /// </summary>
	public class ElementBodyGlyph : SelectionGlyph
	{
		/// <summary>
		/// Creates a new instance of the ElementBodyGlyph class.
		/// </summary>
		/// <param name="bounds">The rectangle that defines the size and position of the body glyph.</param>
		/// <param name="cursor">The cursor to show when the mouse cursor is over (hit tests) the glyph.</param>
		/// <param name="relatedComponent">The component that this glyph represents.</param>
		/// <param name="behavior">The behavior associated with the glyph. This behavior defines the
		/// glyph's behavior for mouse events and when dragging it onto another surface.</param>
		public ElementBodyGlyph(Rectangle bounds,  Cursor cursor, IComponent relatedComponent, Behavior behavior)
			: base(behavior) //we dont need any dragging opperations, those are handled by selector behavior
		{
			m_relatedComponent = relatedComponent;

			// The glyph only reports itself as moveable; dragging is left to the selector
			// behaviour.
			m_rules = SelectionRules.Moveable;

			m_hitTestCursor = cursor;

			m_bounds = bounds;
			m_hitBounds = m_bounds;
		}


		/// <summary>
		/// When overridden in a derived class, gets the cursor to use when the mouse pointer is over the <see cref="Glyph"/>.
		/// </summary>
		/// <param name="p">The current location of the mouse pointer.</param>
		public override Cursor GetHitTest(Point p)
		{
			// The base returns a cursor only when the point is inside the hit bounds.
			Cursor retCursor = base.GetHitTest(p);
			if(retCursor != null)
			{
				SelectorBehavior selectorBehavior = this.Behavior as SelectorBehavior;
				if(selectorBehavior != null && selectorBehavior.BehaviorService != null)
				{
					bool here = false;//there below
					// Adorners are walked from the top; once this glyph is found, the first glyph
					// below it that also claims the point decides the result.
					for(int i = selectorBehavior.BehaviorService.Adorners.Count - 1; i >= 0; i--)
					{
						if(selectorBehavior.BehaviorService.Adorners[i].Enabled)
						{
							if(!here)//top
							{
								for(int r = 0; r < selectorBehavior.BehaviorService.Adorners[i].Glyphs.Count; r++)
								{
									Glyph curGlyph = selectorBehavior.BehaviorService.Adorners[i].Glyphs[r];
									if(this.Equals(curGlyph))
									{
										here = true;
										break;
									}
								}
							}
							else//below
							{
								for(int r = 0; r < selectorBehavior.BehaviorService.Adorners[i].Glyphs.Count; r++)
								{
									Glyph curGlyph = selectorBehavior.BehaviorService.Adorners[i].Glyphs[r];
									if(curGlyph != null)
									{
										Cursor belowcursor = curGlyph.GetHitTest(p);
										if(belowcursor != null)
										{
											IDesignerHost h = selectorBehavior.GetService(typeof(IDesignerHost)) as IDesignerHost;
											ControlBodyGlyph body = curGlyph as ControlBodyGlyph;
											// Below this glyph is the body of the control hosting
											// this element, so the element keeps its cursor; any
											// other glyph below takes precedence and null is
											// returned.
											if(body != null && h != null)
											{
												UIElementDesigner container = h.GetDesigner(RelatedComponent) as UIElementDesigner;
												if(container != null && container.ElementContainer == body.RelatedComponent)
													return retCursor;
												else
													return null;
											}
											else
												return null;
										}
									}
								}
							}
						}
					}
				}
			}
			// Also reached when this glyph is not in an enabled adorner or nothing below claims
			// the point.
			return retCursor;
		}

		/// <summary>
		/// Returns the component associated with this glyph.
		/// </summary>
		public IComponent RelatedComponent
		{
			get
			{
				return m_relatedComponent;
			}
		}

		private IComponent m_relatedComponent = null;//overlaying UI element which the glyph repres
	}
}
