using System;
using System.Drawing;
using System.ComponentModel;
using Renvaren.Drawing;
using Renvaren.UIElements.Themes;

namespace Renvaren.UIElements
{
	#region UILinkLabel

	/// <summary>
	/// Represents an user control that displays text that follows the style of a Web link.
	/// </summary>
	
	public class UILinkLabel : UILabel
	{
		#region constructor
		
		/// <summary>
		/// Initializes a new instance of the <see cref="UILinkLabel"/>.
		/// </summary>
		public UILinkLabel()
		{
            m_layoutRules = LayoutBehaviorRules.Moveable;
            SetFlags(ElementInternalFlags.IsFocusable | ElementInternalFlags.AutoSizeMode, ElementInternalFlags.IsFocusable | ElementInternalFlags.ClipContent | ElementInternalFlags.TransparentMouse | ElementInternalFlags.AutoSizeMode);
		}
		#endregion

        internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
        {
            base.SetDefaultAppearance(p, style);

            UIText txt = p.GetText(ElementState.Normal);
            if (txt == null)
                p.SetText(ElementState.Normal, txt = new UIText());
            // The link look (blue, underlined) is forced on the normal-state text after the base
            // defaults, overwriting any colour or font the style set there.
            txt.ForeColor = Color.Blue;
            txt.Font = new System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Underline);
        }


		#region Appearance properties

		/// <summary>
		/// Gets or sets the color used to display a
		/// hyperlink when an event occurs. 
		/// </summary>
		[Category("Appearance")]    
        [Description("Determines the color of the hyperlink when the user clicks the link.")]
        [DefaultValue(typeof(System.Drawing.Color), "Red")]
		public Color ActiveLinkColor 
		{
			get { return m_activeLinkColor; }
			set
			{
				if (m_activeLinkColor != value)
				{
					// An empty colour falls back to Red, the declared default.
					if (value.IsEmpty)
						value = Color.Red;
					m_activeLinkColor = value;
					InvalidateContent();
				}
			}
		}

		/// <summary>
		/// Gets or sets the color used to display a
		/// hyperlink when the link has been clicked by the user 
		/// since the Web page was rendered.
		/// </summary>
		[Category("Appearance")]    
		[DefaultValue(typeof(System.Drawing.Color), "Purple")]
        [Description("Determines the color of the hyperlink when the LinkVisited property is set to true.")]
		public Color VisitedLinkColor 
		{
			get { return m_visitedLinkColor; }
			set
			{
				if (m_visitedLinkColor != value)
				{
					// An empty colour falls back to Blue here, which is not the declared default
					// of Purple.
					if (value.IsEmpty)
						value = Color.Blue;
					m_visitedLinkColor = value;
					InvalidateContent();
				}
			}
		}
		#endregion

		#region Data

		/// <summary>
		/// Gets or sets a value indicating whether the link
		/// should be rendered as visited.
		/// </summary>
		/// <value>
		///   <c>true</c> if the link should be rendered as visited; otherwise, <c>false</c>.
		/// </value>
		
		[
		DefaultValue(false),
		Category("Appearance"),
        Description("Determines if the hyperlink should be rendered as visited.")
		]
		
		public bool LinkVisited
		{
			get { return m_linkVisited; }
			set
			{
				if (m_linkVisited != value)
				{
					m_linkVisited = value;
					InvalidateContent();
				}
			}
		}
		#endregion
		#region Events
		#region OnPaint

		/// <summary>
		/// Raises the <see cref="UIElement.Paint"/> event.
		/// </summary>
		/// <param name="e">A <see cref="UIPaintEventArgs"/> that contains the event data.</param>
		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
		{

			// The pressed or visited colour is swapped in only for this paint and restored at the
			// end, so the appearance's own fore colour is never changed for good. Pressed wins
			// over visited.
			Color oldColor = ActualDrawObjects.ForeColor;
			if (LinkActivated)
			{
				ActualDrawObjects.ForeColor = ActiveLinkColor;
			}
			else if (LinkVisited)
			{
                ActualDrawObjects.ForeColor = VisitedLinkColor;
			}
            Rectangle imageTextRect = OnDrawImageAndText(e, rect, DisplayText, ImageToDraw);
            // The drawn rectangle is in container coordinates; shifting it by the element's offset
            // gives element-local coordinates, which the mouse handlers compare against.
            Rectangle imageInContainerRect = ElementToContainer();
            imageTextRect.Offset(-imageInContainerRect.X, -imageInContainerRect.Y);
            Size textSize = MeasureString(e.Graphics, DisplayText, imageTextRect.Width);
            // The hit area is rebuilt on every paint, so it follows text, font and alignment
            // changes only after a repaint.
            m_linkArea = CalculateLinkArea(imageTextRect, textSize);
			ActualDrawObjects.ForeColor = oldColor;
		}
		#endregion
          
		/// <summary>
		/// Raises the <see cref="UIElement.MouseDown"/> event.
		/// </summary>
		/// <param name="e">A <see cref="UIMouseEventArgs"/> that contains the event data.</param>
		protected internal override void OnMouseDown(UIMouseEventArgs e)
		{
            // Only presses inside the measured text count. Before the first paint the area is
            // empty, so every press is rejected.
            if (!m_linkArea.IsEmpty && m_linkArea.Contains(e.Location))
			{
				LinkActivated = true;
				m_mouseDown = true;
			}
			else
			{
				// Cancelling both click and up event here keeps a press outside the text from ever
				// raising Click, even if the pointer is released over the link.
				e.ClickCanceled = true;
				e.UpEventCanceled = true;
			}

			base.OnMouseDown(e);
		}

		/// <summary>
		/// Raises the <see cref="UIElement.MouseMove"/> event.
		/// </summary>
		/// <param name="e">A <see cref="UIMouseEventArgs"/> that contains the event data.</param>
		protected internal override void OnMouseMove(UIMouseEventArgs e)
		{
			if (m_mouseDown)
			{
				// While pressed, leaving the text cancels the pending click and restores the
				// normal colour; moving back inside re-arms it, as a standard web link does.
				e.ClickCanceled = m_linkArea.IsEmpty || !m_linkArea.Contains(e.Location);
				e.UpEventCanceled = e.ClickCanceled;
				LinkActivated = !e.ClickCanceled;
			}

			base.OnMouseMove(e);
		}

		/// <summary>
		/// Raises the <see cref="UIElement.MouseUp"/> event.
		/// </summary>
		/// <param name="e">A <see cref="UIMouseEventArgs"/> that contains the event data.</param>
		protected internal override void OnMouseUp(UIMouseEventArgs e)
		{
			// Cleared before the base call so the colour is back to normal whatever the base
			// handler does.
			m_mouseDown = false;
			LinkActivated = false;

			base.OnMouseUp(e);
		}

		/// <summary>
		/// Raises the <see cref="UIElement.LostFocus"/> event.
		/// </summary>
		protected internal override void OnLostFocus()
		{
			// Losing focus mid-press would otherwise leave the link drawn in the active colour
			// with no mouse-up to reset it.
			m_mouseDown = false;
			LinkActivated = false;

			base.OnLostFocus();
		}
		#endregion

		#region Helper methods

		/// <summary>
		/// Gets or sets a value indicating, if elemnt is in active state.
		/// </summary>
		/// <value>
		/// 	<c>true</c> if link should be rendered as actived; otherwise, <c>false</c>.
		/// </value>
		private bool LinkActivated
		{
			get { return m_linkActivated; }
			set
			{
				if (m_linkActivated != value)
				{
					m_linkActivated = value;
					InvalidateContent();
				}
			}
		}

		/// <summary>
		/// Calculate the active link area.
		/// </summary>
		/// <param name="rect">displayed text rectangle.</param>
		/// <param name="size">size of displayed text.</param>
		/// <returns>rectangle of active link area.</returns>
		private Rectangle CalculateLinkArea(Rectangle rect, Size size)
		{
			Alignment textAlign = TextAlignment;
			// Horizontal placement: left-aligned text keeps the indent at 0, right-aligned takes
			// the full spare width, centred takes half. Example: rect width 100, text width 40
			// gives indent 60 for right, 30 for centre.
			if ((textAlign & Alignment.MiddleLeft) != Alignment.MiddleLeft)
			{
				// Text wider than the rectangle gets no indent, and the width is capped at the
				// rectangle's.
				int indent = (size.Width < rect.Width) ? rect.Width - size.Width : 0;
				if ((textAlign & Alignment.MiddleRight) != Alignment.MiddleRight)
					indent /= 2;

				rect.X += indent;
			}

			if (size.Width < rect.Width)
				rect.Width = size.Width;

			// Same rule vertically: top keeps 0, bottom takes all spare height, middle takes half.
			// Example: height 30, text 10 gives 20 or 10.
			if ((textAlign & Alignment.TopCenter) != Alignment.TopCenter)
			{
				int indent = (size.Height < rect.Height) ? rect.Height - size.Height : 0;
				if ((textAlign & Alignment.BottomCenter) != Alignment.BottomCenter)
					indent /= 2;

				rect.Y += indent;
			}

			if (size.Height < rect.Height)
				rect.Height = size.Height;

			return rect;
		}
		#endregion

		#region Data

		private Color m_activeLinkColor = Color.Red;
		private Color m_visitedLinkColor = Color.Purple;
		private bool m_linkVisited;
		private Rectangle m_linkArea = Rectangle.Empty;
		private bool m_linkActivated;
		private bool m_mouseDown;
		#endregion
	}
	#endregion
}
