namespace Renvaren.UIElements.Design.Behavior
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;
	using System.Windows.Forms.Design.Behavior;

	/// <summary>
	/// Routes mouse input on a scrollbar glyph to that glyph while the left button is held, by
	/// pushing itself as capture behaviour.
	/// </summary>
	public class ScrollbarBehavior : Behavior
	{
		public ScrollbarBehavior(IServiceProvider serviceProvider)
		{
			m_serviceProvider = serviceProvider;
		}

		/// <summary>
		/// Called when a mouse button is depressed on a glyph.
		/// </summary>
		/// <param name="g">The glyph on which the mouse is depressed.</param>
		/// <param name="button">The mouse button currently depressed.</param>
		/// <param name="mouseLoc">The current mouse location.</param>
		public override bool OnMouseDown(Glyph g, MouseButtons button, System.Drawing.Point mouseLoc)
		{
			// While already pushed, further presses are claimed without starting another capture;
			// non-left buttons are left unhandled.
			if(m_pushedBehavior || button != MouseButtons.Left)
				return m_pushedBehavior;

			ScrollbarGlyph scrollbar = g as ScrollbarGlyph;
			if(scrollbar == null)
				return false;

			// State is set before pushing capture so that OnLoseCapture, if raised during the
			// push, finds a consistent state.
			m_pushedBehavior = true;
			m_pushedGlyph = scrollbar;

			if(BehaviorService != null)
				BehaviorService.PushCaptureBehavior(this);

			m_pushedGlyph.OnMouseDown(mouseLoc);

			return true;
		}

		/// <summary>
		/// Raised when the mouse moves on top of a glyph.
		/// </summary>
		/// <param name="g">The glyph the mouse is moving on top of.</param>
		/// <param name="button">The current mouse button depressed.</param>
		/// <param name="mouseLoc">The current mouse location.</param>
		public override bool OnMouseMove(Glyph g, MouseButtons button, Point mouseLoc)
		{
			if(!m_pushedBehavior)
			{
				return false;
			}
			
			if(m_pushedGlyph != null)
			{
				// Moves are forwarded only while captured; the glyph passed in is ignored in
				// favour of the one pressed.
				m_pushedGlyph.OnMouseMove(mouseLoc);
			}
			
			return true;
		}

		/// <summary>
		/// Called when a mouse button is raised above a glyph.
		/// </summary>
		/// <param name="g">The glyph on which the mouse is raised.</param>
		/// <param name="button">The mouse button raised.</param>
		/// <returns>True if the Behavior has responded to the event,
		/// otherwise false.</returns>
		public override bool OnMouseUp(Glyph g, MouseButtons button)
		{
			if(!m_pushedBehavior)
				return false;

			try
			{
			}
			finally
			{
				// Release goes through the same path as a lost capture, so both end the press
				// identically.
				OnLoseCapture(g, EventArgs.Empty);
			}

			// Returns false so other behaviours still see the mouse up.
			return false;
		}

		/// <summary>
		/// Called when capture is taken from the current glyph.
		/// </summary>
		/// <param name="g">The glyph that has had capture removed from.</param>
		/// <param name="e">The empty event.</param>
		public override void OnLoseCapture(Glyph g, EventArgs e)
		{
			// The glyph is notified before the state is cleared, since clearing nulls the
			// reference.
			if(m_pushedGlyph != null)
			{
				m_pushedGlyph.OnMouseUp();
			}

			if(m_pushedBehavior)
			{
				m_pushedBehavior = false;
				m_pushedGlyph = null;
				if(BehaviorService != null)
				{
					// The behaviour is popped only if it was pushed, so the behaviour stack stays
					// balanced.
					BehaviorService.PopBehavior(this);
				}
			}

			if(BehaviorService != null)
			{
				// Selection is resynchronised after every capture end so the adorners match the
				// current selection.
				BehaviorService.SyncSelection();
			}
		}

		/// <summary>
		/// Invalidates a glyph.
		/// </summary>
		/// <param name="bounds">bounds of the glyph</param>
		/// <param name="glyph">glyph</param>
		public void Invalidate(Rectangle bounds, ScrollbarGlyph glyph)
		{
			if(BehaviorService != null && glyph != null)
			{
				// Painting goes straight to the adorner window, limited to the glyph bounds,
				// without waiting for a full repaint.
				using(Graphics controlWindowGraphic = BehaviorService.AdornerWindowGraphics)
				{
					using(Region clip = new Region(bounds))
					{
						controlWindowGraphic.Clip = clip;
						PaintEventArgs pe = new PaintEventArgs(controlWindowGraphic, bounds);
						glyph.Paint(pe);
						controlWindowGraphic.ResetClip();
					}
				}
			}
		}

		/// <summary>
		/// Returns the <see cref="BehaviorService" /> we obtained.
		/// </summary>
		protected BehaviorService BehaviorService
		{
			get
			{
				if(m_behaviorService == null)
				{
					// Looked up once and cached; stays null and is retried while the service is
					// unavailable.
					m_behaviorService = (BehaviorService)m_serviceProvider.GetService(typeof(BehaviorService));
				}

				return m_behaviorService;
			}
		}


		private IServiceProvider				m_serviceProvider = null;
		private BehaviorService				m_behaviorService = null;
		private ScrollbarGlyph				m_pushedGlyph = null;
		private bool							m_pushedBehavior = false;
	}
}
