using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;

using Renvaren.Drawing;
using Renvaren.UIElements.Themes;

namespace Renvaren.UIElements
{
	#region UIAnimatedLabel

	/// <summary>
	/// Represents an animated label element which can scroll its content automatically in loop.
	/// </summary>
	public class UIAnimatedLabel : UIScrollView
	{
		#region Implementation

		/// <summary>
		/// The margin is scaled by DPI once, when the type is first used.
		/// </summary>
		private static int m_textMargin = Constants.DPIScaleX(20);

		private Timer m_animationTimer;
		int m_contentWidth;

		private string m_formatString = "{0}";
		private AnimationType m_animationType = AnimationType.FromRightToLeft;
		private int m_animationSpeed = 3000;

		private int m_timerInterval = 30;
	    private int m_currentTimerInterval = 30;

		private int m_moveOffset = 1;

		private Size m_textSize = Size.Empty;

		#endregion Implementation

		/// <summary>
		/// Initializes a new instance of the UIAnimatedLabel.
		/// </summary>
		public UIAnimatedLabel()
		{
			// The label never takes focus and passes mouse input through.
			SetFlags(ElementInternalFlags.TransparentMouse, ElementInternalFlags.IsFocusable | ElementInternalFlags.TransparentMouse);

			// label can scroll
			SetFlags(ScrollViewFlags.LoopScrollEnabled, true);

			// disable showing of all Scrollbars
			ScrollBarsVisibility = ScrollBars.None;
		}

		/// <summary>
		/// Releases all resources used by the UIAnimatedLabel.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				StopAnimation();
			}
			else if (m_animationTimer != null)
			{
				// On finalization the timer is only dropped, not disposed.
				m_animationTimer = null;
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Gets the text string with formatting applied.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual string DisplayText
		{
			// String.Format throws FormatException if the format string has an invalid
			// placeholder.
			get { return String.Format(m_formatString, Text); }
		}

		/// <summary>
		/// Gets or sets the string of format specifier characters that indicate
		/// how a text is to be displayed.
		/// </summary>
		/// <value>
		/// A <see cref="String"/> that specifies the format of a text.
		///  The default value is '{0}'.
		/// </value>
		[DefaultValue("{0}")]
		[Localizable(true)]
		[Category("Appearance")]
		[Description("The string of format specifier characters that indicate how a text is to be displayed.")]
		public string TextFormat
		{
			get { return m_formatString; }
			set 
			{
				if (m_formatString != value)
				{
					// Cached text size is cleared so the next layout measures again with the new
					// format.
					m_textSize = Size.Empty;
					m_formatString = value;
					UpdateLayout();
				}
			}
		}

		/// <summary>
		/// Gets or sets the text associated with this label element.
		/// </summary>
		/// <value>
		/// A <see cref="String"/> containing the text displayed by the
		///  label element.
		/// </value>
		public override string Text
		{
			get
			{ 
				return base.Text; 
			}
			set 
			{
                m_textSize = Size.Empty;
				base.Text = value;
				UpdateLayout();
			}
		}

		/// <summary>
		/// Gets or sets the animation type.
		/// </summary>
		/// <value>
		/// Default Value: FromRightToLeft
		/// </value>
		/// <remarks>
		/// Specify the type of animation from background to content area.
		/// </remarks>
		[Description("Direction in which label will be animated.")]
		[Category("Behavior")]
		public AnimationType AnimationType
		{
			get { return m_animationType; }
			set
			{
				if (m_animationType != value)
				{
					// Pause returns true only if it stopped a running animation. Only in that case
					// is the animation resumed after the change.
					bool restart = Pause(true);
					m_animationType = value;
					CalculateTimerInterval();
					EnableScrollInLoop((m_animationType & (AnimationType.FromLeftToRight|AnimationType.FromRightToLeft|AnimationType.FromTopToBottom|AnimationType.FromBottomToTop)) != 0);
					UpdateLayout();
					if (restart)
					{
						Pause(false);
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the speed of the animation.
		/// </summary>
		/// <value>
		/// Value of 'AnimationSpeed' may not be less than 1.
		/// </value>
		[Description("Speed of animation defined as number of pixels per minute.")]
		[Category("Behavior")]
		public int AnimationSpeed
		{
			get { return m_animationSpeed; }
			set
			{
				if (m_animationSpeed != value)
				{
					// Zero or negative values are rejected because the interval calculation
					// divides by the speed.
					if (value < 1)
						throw new ArgumentOutOfRangeException("AnimationSpeed", String.Format("Value of '{0}' is not valid for 'AnimationSpeed'. 'AnimationSpeed' must be greater than 0.", value));

					bool restart = Pause(true);

					m_animationSpeed = value;

					if (restart)
					{
						// The interval is recomputed only when restarting. A stopped animation
						// picks up the new speed in StartAnimation.
						CalculateTimerInterval();
						Pause(false);
					}
				}
			}
		}

		private int CalculateTimerInterval()
		{
			// Speed is pixels per minute, so dividing by 60000 gives pixels per millisecond. For
			// example, the default 3000 gives 0.05 px/ms, which is 1.5 px per 30 ms step.
			double speed = m_animationSpeed / 60000.0;
			double distPerInterval = 30.0 * speed;

			// slower then 1 pixel/30ms
			if (distPerInterval < 1)
			{
				// calculate new movement on every timer iteration
				m_moveOffset = 1;
			}
			else
			{	// calculate new movement after more timer iterations
				// The step rounds to the nearest whole pixel. For example, 1.5 becomes 2 and 1.4
				// becomes 1.
				m_moveOffset = (int)(distPerInterval + 0.5);
			}

			// calculate time interval to move by 'm_moveOffset' pixels
			m_timerInterval = (int)(m_moveOffset / speed);

			// animation faster then 1pixe/20ms
			if (m_timerInterval < 20)
			{
				// slowest possible animation with this timer interval
				m_timerInterval = 20;

				// change the distance using new time interval
				m_moveOffset = (int)(m_moveOffset * speed);
			}

			// The offset stays positive only for right-to-left and bottom-to-top kinds. All other
			// kinds, including the left-to-right and top-to-bottom loops, move by a negative step.
			if ((m_animationType & (AnimationType.FromBottomToTop|AnimationType.FromRightToLeft|AnimationType.BounceFromRightToLeft|AnimationType.BounceFromBottomToTop)) == 0)
			{
				m_moveOffset *= -1;
			}

		    m_currentTimerInterval = m_timerInterval;
			return m_timerInterval;
		}

		/// <summary>
		///  Resets the label's animation to its default position.
		/// </summary>
		public void ResetTextPosition()
		{
			StopAnimation();
			ResetScrollPosition();
			InvalidateContent();
		}

		/// <summary>
		/// Indicates that animation has been already invoked.
		/// </summary>
		/// <value>
		/// True = animation started, false = animation is not running.
		/// </value>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool AnimationStarted
		{
			get { return m_animationTimer != null; }
		}

		/// <summary>
		/// Starts the label's text animation.
		/// </summary>
		/// <returns>
		/// True = animation will be started.
		/// </returns>
		/// <remarks>
		/// By default animation starts automatically.
		/// </remarks>
		public bool StartAnimation()
		{
			// create timer if not already exist
			if (m_animationTimer == null)
			{
				// Movement offset and interval are computed before the timer is created, so that
				// the first Interval is valid. The timer stays off until Pause(false) enables it.
				CalculateTimerInterval();
				m_animationTimer = new Timer();
				m_animationTimer.Tick += new EventHandler(AnimationTimerTick);
				m_animationTimer.Interval = m_timerInterval;
				m_animationTimer.Enabled = false;
			}

			// start animation
			return Pause(false);
		}

		/// <summary>
		/// Stops the label's text animation.
		/// </summary>
		/// <returns>
		/// True = animation stopped, false = no animation is running.
		/// </returns>
		public bool StopAnimation()
		{
			if (m_animationTimer != null)
			{
				// Disposing the timer and clearing the field means AnimationStarted becomes false,
				// and the next StartAnimation builds a fresh timer.
				m_animationTimer.Dispose();
				m_animationTimer = null;

				// clear animation flag
				SetFlags(ElementInternalFlags.IsAnimating, false);
				return true;
			}
				
			return false;
		}

		private bool Pause(bool bPause)
		{
			if (m_animationTimer != null)
			{
				bool animating = HasFlags(ElementInternalFlags.IsAnimating);
				if (bPause && animating)
				{
					SetFlags(ElementInternalFlags.IsAnimating, false);
					// Pausing releases the scroll helper, and resuming acquires it again.
					CloseScrollHelper();
					m_animationTimer.Enabled = false;
					return true;
				}
				
				if (!bPause && !animating)
				{
					// set IsAnimating property to TRUE;
					SetFlags(ElementInternalFlags.IsAnimating, true);
					GetScrollHelper(true);

					m_animationTimer.Interval = m_timerInterval;
					m_animationTimer.Enabled = true;
					return true;
				}
			}
			return false;
		}

		#region Drawing

		/// <summary>
		/// Overridden. See <see cref="Renvaren.UIElements.UIElement.OnPaint"/>.
		/// </summary>
		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
		{
            string displayText = DisplayText;

            if (string.IsNullOrEmpty(displayText))
                return;

            ScrollDirection scrollDirection = TouchScrollDirection;

            DrawStringOptions options = DrawStringOptions.None;

            Rectangle rc;
            Rectangle orig = rect;
			Size size = DocumentSize;
			if (scrollDirection == ScrollDirection.None)
			{
				rc = rect;
			}
			else 
			{
				if (scrollDirection == ScrollDirection.Horizontal)
				{
                    Alignment a = TextAlignment;
                    options = DrawStringOptions.Ellipsis;
                    switch (a)
                    {
                        case Alignment.MiddleLeft:
                        case Alignment.MiddleCenter:
                        case Alignment.MiddleRight:
                            // In horizontal mode the text rectangle has the document height, so
                            // vertical alignment is applied by hand.
                            rect.Y += (rect.Height - size.Height) / 2;
                            break;
                    }

                    if (a == Alignment.BottomLeft || a == Alignment.BottomCenter || a == Alignment.BottomRight)
                    {
                        rect.Y = rect.Bottom - size.Height;
                    }
				}

				rc = new Rectangle(rect.X, rect.Y, size.Width, size.Height);
			}
			
			// offset on display
			AddScrollOffset(ref rc);

            DrawString(e.Graphics, displayText, rc, options);

            // In loop mode a second copy is drawn next to the first, so the gap left by the
            // scrolled text is filled with the text's start or end.
            if (HasFlags(ScrollViewFlags.LoopScrollEnabled))
            {
                rc.Intersect(rect);
                if (scrollDirection == ScrollDirection.Horizontal)
                {
                    if (orig.Width < size.Width)
                    {
                        if (rc.Right < rect.Right)
                        {
                            rc.X = rc.Right;
                            rc.Width = rect.Width;
                            DrawString(e.Graphics, displayText, rc, options);
                        }
                        else if (rc.Left > rect.Left)
                        {
                            rc.X = rc.Left - size.Width;
                            rc.Width = size.Width;
                            DrawString(e.Graphics, displayText, rc, options);
                        }
                    }
                }
                else
                {
                    if (orig.Height < size.Height)
                    {
                        if (rc.Bottom < rect.Bottom)
                        {
                            rc.Y = rc.Bottom;
                            rc.Height = rect.Height;
                            DrawString(e.Graphics, displayText, rc, options);
                        }
                        else if (rc.Top > rect.Top)
                        {
                            rc.Y = rc.Top - size.Height;
                            rc.Height = size.Height;
                            DrawString(e.Graphics, displayText, rc, options);
                        }
                    }
                }
            }
		}

		#endregion Drawing

		#region Layout

        protected internal override void OnFontChanged(UIElement fontOwner, Font font)
        {
			m_textSize = Size.Empty;
            base.OnFontChanged(fontOwner, font);
            UpdateLayout();
        }

		/// <summary>
		/// Overridden. See <see cref="Renvaren.UIElements.UIElement.OnResize"/>.
		/// </summary>
		protected override void OnResize(Size newCtrlSize)
		{
			// Only vertical kinds depend on width, so horizontal kinds skip re-measuring on
			// resize.
			bool changetext = (m_animationType & (AnimationType.FromTopToBottom | AnimationType.FromBottomToTop | AnimationType.BounceFromTopToBottom | AnimationType.BounceFromBottomToTop)) != 0;

			base.OnResize(newCtrlSize);

			if (changetext )
			{
                if (m_contentWidth != ContentSize.Width)
                {
					m_textSize = Size.Empty;
					UpdateLayout();
				}
			}
		}


		/// <summary>
		/// Prepare layout updating
		/// </summary>
		protected internal override void OnLayoutUpdated()
		{
			string txt = DisplayText;
            ScrollDirection scrollDirection = ScrollDirection.None;

			// The animation is paused around the layout change and resumed afterwards. If
			// SetDocument or TouchScrollDirection runs while the timer ticks, the label could
			// scroll against a stale document.
			Pause(true);
			
			if (string.IsNullOrEmpty(txt))
			{
				// Empty text gets a 1x1 document and stops the animation completely, not just
				// pauses it.
				SetDocument(0, 0, 1, 1);
				StopAnimation();
			}
			else
			{
				Size ctrlSize = ContentSize;

				bool vertical = (m_animationType & (AnimationType.FromTopToBottom|AnimationType.FromBottomToTop|AnimationType.BounceFromTopToBottom|AnimationType.BounceFromBottomToTop)) != 0;

                if (m_textSize.IsEmpty)
				{
					// Vertical animation wraps the text to the content width, so height depends on
					// width. Horizontal animation measures one unbroken line.
					int maxWidth = (vertical ? ContentSize.Width : int.MaxValue);
                    if (ElementContainer != null)
                    {
                        using (Graphics gx = ElementContainer.CreateGraphics())
                            m_textSize = MeasureString(gx, txt, maxWidth);
                    }
                    else
                    {
                        using (ScreenGraphics sgx = new ScreenGraphics())
                            m_textSize = MeasureString(sgx.Graphics, txt, maxWidth);
                    }
					// The width used for measuring is remembered so that OnResize can tell when
					// vertical text needs re-measuring.
					m_contentWidth = ctrlSize.Width;
				}
				
				Size sz = m_textSize;
				if (vertical)
				{
					// A margin is added after the text along the scroll axis. It becomes the gap
					// between the end of the text and the looped copy that follows.
					sz.Height += m_textMargin;
					// Scrolling is enabled only when the measured text, not counting the margin,
					// is larger than the view.
					scrollDirection = ctrlSize.Height < m_textSize.Height ? ScrollDirection.Vertical : ScrollDirection.None;
				}
				else
				{
					sz.Width += m_textMargin;
					scrollDirection = ctrlSize.Width < m_textSize.Width ? ScrollDirection.Horizontal : ScrollDirection.None;
				}

				// stop animation if document is smaller or equal
				// start animation background if content area is longer
				SetDocument(sz.Height, sz.Width, 1, 1);
				TouchScrollDirection = scrollDirection;
			}

			Pause(false);
		}

		#endregion Layout

		#region Animation

		/// <summary>
		/// Get next label position
		/// </summary>
		private Point GetNextPosition()
		{
			Point pos = ScrollPosition;
			Size docSize = DocumentSize;

			if (TouchScrollDirection == ScrollDirection.Horizontal && docSize.Width > 0)
			{
				pos.X += m_moveOffset;
				if ((m_animationType & (AnimationType.BounceFromLeftToRight | AnimationType.BounceFromRightToLeft)) != 0)
				{
					int width = ContentSize.Width;
					// A bounce clamps to the last position where the content still fills the view,
					// then reverses the step. The shared wrap below then leaves the clamped value
					// unchanged.
					if (pos.X > docSize.Width - width)
					{
						pos.X = docSize.Width - width;
						m_moveOffset *= -1;
					}
					else if (pos.X < 0)
					{
						pos.X = 0;
						m_moveOffset *= -1;
					}
				}
				if (pos.X < 0)
				{
					// This lifts a negative position into the positive range before taking the
					// remainder, because C# % keeps the sign of the dividend. Adding three
					// document lengths covers steps far below zero.
					pos.X += 3 * docSize.Width;
				}
				// The remainder wraps the looping scroll back to the start once it passes the
				// document length.
				pos.X = pos.X % docSize.Width;
			}
			else if (docSize.Height > 0)
			{
				pos.Y += m_moveOffset;
				if ((m_animationType & (AnimationType.BounceFromTopToBottom | AnimationType.BounceFromBottomToTop)) != 0)
				{
					int height = ContentSize.Height;
					if (pos.Y > docSize.Height - height)
					{
						pos.Y = docSize.Height - height;
						m_moveOffset *= -1;
					}
					else if (pos.Y < 0)
					{
						pos.Y = 0;
						m_moveOffset *= -1;
					}
				}
				if (pos.Y < 0)
				{
					pos.Y += 3 * docSize.Height;
				}
				pos.Y = pos.Y % docSize.Height;
			}
			return pos;
		}

		private void AnimationTimerTick(object sender, EventArgs e)
		{
			// The label advances only while no touch scroller is active anywhere.
			if (ElementContainer != null && !ElementContainer.IsDisposed && Renvaren.UIElements.Internals.TouchScrollHelper.NoActiveScrollers)
			{
				MoveToNextPos();
			}
		}

		private void MoveToNextPos()
		{
			Renvaren.UIElements.Controls.UIElementControl container = ElementContainer;
			if (container == null || container.IsDisposed)
				return;

            // Nothing happens while the user is scrolling, so the timer never fights touch input.
            if (!IsScrolling)
            {
			// no need to animate ... document not ready yet
			if (TouchScrollDirection == ScrollDirection.None)
			{
				StopAnimation();
				return;
			}

            if (Visible)
            {
                m_currentTimerInterval = m_timerInterval;

                Point pos = ScrollPosition;
                Point nextPos = GetNextPosition();
                if (nextPos.X != pos.X || nextPos.Y != pos.Y)
                {
                    // scroll with no notifications
                    SetScrollPosition(nextPos, ScrollType.Scroll);
                }
                else
                {
                    // The interval drops to 5 when the position did not change. This value is only
                    // stored here and is not applied to the timer.
                    m_currentTimerInterval = 5;
                }
            }
            else
            {
                // The interval rises to 200 while hidden, and it too is only stored here.
                m_currentTimerInterval = 200;
            }
            }
		}

		#endregion Animation

		#region TextAnalysis

		private struct BlockInfo
		{
			public UInt16 textIndex;
			public UInt16 textSize;
			public Size size;

			public BlockInfo(int index)
			{
				textIndex = (UInt16)index;
				textSize = 0;
				size = Size.Empty;
			}
		}

		private class TextBlocks : System.Collections.Generic.List<BlockInfo>
		{
			public void AnalyzeText(string txt)
			{
                this.Clear();
			}
		}

		#endregion TextAnalysis
	}

	#endregion UIAnimatedLabel

}
