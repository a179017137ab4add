/*
 * Draws a label-based progress bar: a background brush inset by the bar margins, a filled bar
 * inside it inset again by border and padding, and optionally text formatted from the current
 * value. Value, Minimum and Maximum clamp one another, and each value change clears the cached
 * text and calls InvalidateChange, which repaints either the whole control or only the union of
 * the old and new bar rectangles. Painting runs from OnPaint through OnDrawBar to DoDrawBlocks,
 * DoDrawContinuous or DoDrawMarquee, with CalculateBarRectangle and CalculateMarqueeBar1 sizing
 * the filled part. Marquee styles ignore Value: a lazily created timer calls PerformStep, which
 * moves _marqueePosition by Step and wraps or bounces it. Brushes, cached draw objects, the timer
 * and a reusable region are created on demand and released in Dispose.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.Drawing;
using Renvaren.UIElements.Themes;
using System.ComponentModel;
using Renvaren.UIElements.Internals;

namespace Renvaren.UIElements
{
	#region class UIProgressBar

	/// <summary>
	/// This control is used to provide feedback to a user as an application performs a lengthy operation. It can be oriented either horizontally or vertically.
	/// </summary>
	public class UIProgressBar : UILabel
    {
        /// <summary>
        /// Inset between the rectangle OnPaint receives and the background brush bounds;
        /// GetBarRectangle subtracts it as well, so invalidation and painting agree on where the
        /// bar sits.
        /// </summary>
        Thickness m_BarMargins = Thickness.Empty;
        /// <summary>
        /// Inset between the inside of the background border and the bar area, one pixel on each
        /// side by default.
        /// </summary>
        Thickness m_BarPadding = new Thickness(1);
        Orientation m_orientation;
        bool _rightToLeft = false;
        UIRoundedBrush m_progressBackground;
        UIRoundedBrush m_progressFill;
        bool m_showText = true;
        ProgressBarBarStyle _barStyle = ProgressBarBarStyle.Continuous;
        /// <summary>
        /// Shared by every instance as the reference fill: the ProgressFill getter initialises each
        /// new brush from it with Copy, and ShouldSerializeProgressFill and ResetProgressFill
        /// compare against it or copy from it.
        /// </summary>
        static UIRoundedBrush DefaultProgressFill = new UIRoundedBrush(Color.Green);
        /// <summary>
        /// The setters of Value, Minimum and Maximum keep m_minimum &lt;= m_value &lt;= m_maximum;
        /// Increment and PerformStep clamp to the same range.
        /// </summary>
        int m_minimum = 0;
        int m_maximum = 100;
        int m_value = 0;
        /// <summary>
        /// Used twice: as the amount PerformStep adds to the value, and as the pixels the marquee
        /// moves per step.
        /// </summary>
        int m_step = 10;
        ProgressBarMarqueeStyle _marqueeStyle = ProgressBarMarqueeStyle.Move;
        int _marqueeWidth = 20;
        /// <summary>
        /// Offset in pixels of the marquee's leading edge from the start of the bar area along the
        /// bar's axis; Move and Bounce let it go negative while the marquee slides in from the
        /// start.
        /// </summary>
        int _marqueePosition = 0;
        int _barBlockWidth = 10;
        int _barBlockSpace = 2;
        int _marqueeBlockCount = 3;
        /// <summary>
        /// Either +1 or -1; only the Bounce and BounceInside cases of PerformStep flip it.
        /// </summary>
        int _marqueeDirection = 1;
        Timer _marqueeTimer= null;
        /// <summary>
        /// Cached drawing state for each brush; setting Flags.pathUpdated on it marks the stored
        /// geometry as stale after a radius, corner or brush change.
        /// </summary>
        DrawObjects m_progressBackgroundDrawObj = null;
        DrawObjects m_progressFillDrawObj = null;
        /// <summary>
        /// Reused by DoDrawBlocks for non-solid fills, so a region is not allocated on every paint.
        /// </summary>
        System.Drawing.Region _usefulRegion=null;


        /// <summary>
        /// Create a new instance
        /// </summary>
        public UIProgressBar()
        {
            SetFlags((ElementInternalFlags.TransparentMouse | ElementInternalFlags.ClipRoundedBounds | ElementInternalFlags.DoNotOptimizePadding),
                     (ElementInternalFlags.IsFocusable | ElementInternalFlags.ClipContent | ElementInternalFlags.TransparentMouse | ElementInternalFlags.AutoSizeMode | ElementInternalFlags.ClipRoundedBounds | ElementInternalFlags.DoNotOptimizePadding));
            // DisplayText passes the fraction of the range as argument 0, so this format prints a
            // whole percentage; for example 0.42 prints as 42 % in the current culture.
            TextFormat = "{0:P0}";
            m_textAlignment = Alignment.MiddleCenter;
        }


        /// <summary>
        /// Overrides the dispose method
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Managed members are released only when disposing; the timer is disabled before it is
            // disposed, so no further Tick reaches PerformStep.
            if (disposing)
            {
                if (m_progressBackground != null)
                {
                    m_progressBackground.Dispose();
                    m_progressBackground = null;
                }
                if (m_progressFill != null)
                {
                    m_progressFill.Dispose();
                    m_progressFill = null;
                }
                if (m_progressBackgroundDrawObj != null)
                {
                    m_progressBackgroundDrawObj.Empty();
                    m_progressBackgroundDrawObj = null;
                }
                if (m_progressFillDrawObj != null)
                {
                    m_progressFillDrawObj.Empty();
                    m_progressFillDrawObj = null;
                }
                if (_marqueeTimer != null)
                {
                    _marqueeTimer.Enabled = false;
                    _marqueeTimer.Dispose();
                    _marqueeTimer = null;
                }
                if (_usefulRegion != null)
                {
                    _usefulRegion.Dispose();
                    _usefulRegion = null;
                }
            }
            base.Dispose(disposing);
        }


        /// <summary>
        /// Sets the orientation of the progress bar.
        /// </summary>

        public Orientation Orientation
        {
            get { return m_orientation; }
            set
            {
                // Orientation swaps the axis every bar calculation measures along, so the whole
                // control is repainted.
                if (m_orientation != value)
                {
                    m_orientation = value;
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Gets the text displayed in the control.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override string DisplayText
        {
            get
            {
                // The text is cached until Value, Minimum or Maximum clear m_displayText, so
                // String.Format runs once per value change rather than once per paint.
                if (m_displayText == null)
                {
                    // With an empty range the fraction stays 1, which also keeps the division
                    // below from dividing by zero.
                    float relativeValue = 1;
                    if (m_minimum != m_maximum)
                        relativeValue = (float)(m_value - m_minimum) / (float)(m_maximum - m_minimum);

                    // Format arguments are the fraction, the value, the minimum and the maximum;
                    // with min 0, max 200 and value 50 the fraction is 0.25, so "{0:P0}" gives 25
                    // % and "{1}/{3}" gives 50/200.
                    if (TextFormat != null)
                        m_displayText = String.Format(TextFormat, relativeValue, m_value, m_minimum, m_maximum);
                    else
                        m_displayText = "{0:P0}";
                }
                return m_displayText;
            }
        }


        /// -------------------------------------------------------
		/// <summary>
		/// Gets and sets the text of the element
		/// </summary>
		/// <exclude/>
		[Description("Text displayed in the control."), Category("Text"), Browsable(false)]
		public override string Text
		{
			// The text is derived from the value and TextFormat; the setter discards what it is
			// given, so the designer and callers cannot override it.
			get { return DisplayText; }
			set { }
		}
		/// -------------------------------------------------------


        /// <summary>
        /// Determines the format of the control's text.
        /// </summary>
        [Description("The format of the text in the control."), Category("Text"), DefaultValue("{0:P0}")]
        public override string TextFormat
        {
            get { return base.TextFormat; }
            set { base.TextFormat = value; }
        }

        /// <summary>
        /// Determines the bar margins in the control.
        /// </summary>
        public Thickness BarMargins
        {
            get { return m_BarMargins; }
            set
            {
                if (m_BarMargins != value)
                {
                    m_BarMargins = value;
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// ShouldSerializeBarMargins and ResetBarMargins follow the designer naming convention the
        /// designer looks up by property name: margins are stored only when not empty, and a reset
        /// sets them back to empty.
        /// </summary>
        protected virtual bool ShouldSerializeBarMargins()
        {
            return (m_BarMargins != Thickness.Empty);
        }
        public virtual void ResetBarMargins()
        {
            BarMargins = Thickness.Empty;
        }


        /// <summary>
        /// Determines the bar paddings in the control.
        /// </summary>
        public Thickness BarPadding
        {
            get { return m_BarPadding; }
            set
            {
                if (m_BarPadding != value)
                {
                    m_BarPadding = value;
                    Invalidate();
                }
            }
        }

        protected virtual bool ShouldSerializeBarPaddings()
        {
            return (m_BarPadding != Thickness.Empty);
        }
        public virtual void ResetBarPaddings()
        {
            BarPadding = Thickness.Empty;
        }

        /// <summary>
        /// Determines the layout to also be right to left.
        /// </summary>
        public bool RightToLeft
        {
            get { return _rightToLeft; }
            set
            {
                if (_rightToLeft != value)
                {
                    _rightToLeft = value;
                    Invalidate();
                }
            }
        }


        /// <summary>
        /// Determines the style of the progress bar background.
        /// </summary>
        public UIRoundedBrush ProgressBackground
        {
            get
            {
                // Created on first access and subscribed to OnBrushPropertyChanged, so later edits
                // to the brush mark its cached path stale and repaint the control.
                if (m_progressBackground == null)
                {
                    m_progressBackground = new UIRoundedBrush();
                    m_progressBackground.PropertyChanged += new UIBrushEventHandler(OnBrushPropertyChanged);
                }
                return m_progressBackground;
            }
        }
        protected virtual bool ShouldSerializeProgressBackground()
        {
            return !UIBrush.IsNull(m_progressBackground);
        }
        public virtual void ResetProgressBackground()
        {
            // The existing brush object is put into its null state rather than replaced, so the
            // PropertyChanged subscription stays in place.
            ProgressBackground.MakeNULL();
        }


        /// <summary>
        /// Determines the style of the progress fill.
        /// </summary>
        public UIRoundedBrush ProgressFill
        {
            get
            {
                // Created on first access with the shared default's settings and subscribed to
                // OnBrushPropertyChanged in the same way as the background.
                if (m_progressFill == null)
                {
                    m_progressFill = new UIRoundedBrush();
                    m_progressFill.Copy(DefaultProgressFill);
                    m_progressFill.PropertyChanged += new UIBrushEventHandler(OnBrushPropertyChanged);
                }
                return m_progressFill;
            }
        }
        protected virtual bool ShouldSerializeProgressFill()
        {
            // Reading ProgressFill here creates the brush if it does not exist yet, so the
            // comparison always has an object to work with.
            return !ProgressFill.Equals(DefaultProgressFill);
        }
        public virtual void ResetProgressFill()
        {
            ProgressFill.Copy(DefaultProgressFill);
        }


        /// <summary>
        /// Gets or sets the radius of corners.
        /// </summary>
        [Category("Appearance")]
        public int ProgressCornerRadius
        {
            // The corner radius is stored on the background brush; reading it creates that brush
            // on first access.
            get { return ProgressBackground.RoundedCornerRadius; }

            set
            {
                // Calling the ProgressBackground getter in the condition guarantees that
                // m_progressBackground exists before the next line writes to the field directly.
                if (ProgressBackground.RoundedCornerRadius != value)
                {
                    m_progressBackground.RoundedCornerRadius = value;
                    // Marks the background's cached rounded path stale so it is rebuilt with the
                    // new radius on the next paint.
                    if (m_progressBackgroundDrawObj != null)
                        m_progressBackgroundDrawObj.m_flags |= DrawObjects.Flags.pathUpdated;
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Gets or sets which corners are rounded.
        /// </summary>
        [Category("Appearance")]
        public Renvaren.Drawing.RoundedCornerStyles ProgressCornerStyles
        {
            get { return ProgressBackground.RoundedCornerStyles; }

            set
            {
                // As with the radius, the getter call in the condition creates the brush before
                // the field is used below.
                if (ProgressBackground.RoundedCornerStyles != value)
                {
                    m_progressBackground.RoundedCornerStyles = value;
                    if (m_progressBackgroundDrawObj != null)
                        m_progressBackgroundDrawObj.m_flags |= DrawObjects.Flags.pathUpdated;
                    Invalidate();
                }
            }
        }


		/// <summary>
		/// Determines if to display the text in the control.
		/// </summary>
		[DefaultValue(true), Description("This property determines if to display the text in the control."), Category("Text")]
        public bool ShowText
        {
            get { return m_showText; }
            set
            {
                if (m_showText != value)
                {
                    m_showText = value;
                    Invalidate();
                }
            }
        }


        /// <summary>
        /// Determines the bar style of the progress bar.
        /// </summary>
        [Category("Bar"), Description("Specifies the style that is used to indicate the progress of an operation.")]
		public ProgressBarBarStyle BarStyle
		{
			get { return _barStyle; }
            set
            {
                if (_barStyle != value)
                {
                    _barStyle = value;
                    Invalidate();
                }
            }
        }
        protected virtual bool ShouldSerializeBarStyle()
        {
            return _barStyle != ProgressBarBarStyle.Continuous;
        }


        /// <summary>
		/// The value of the ProgressBar.
		/// </summary>
		public int Value
        {
			get { return m_value; }

			set
			{
                // Clamps into the current range before comparing; with min 0 and max 100, setting
                // 150 stores 100 and setting -5 stores 0.
                if ( value < m_minimum)
                    value = m_minimum;
                else if ( value > Maximum)
                    value = Maximum;

				if (m_value != value)
				{
					int oldValue = m_value;
					// The cached text is cleared and the new value stored before InvalidateChange
					// runs, because InvalidateChange reads m_value to work out the new bar
					// rectangle.
					m_displayText = null;
					m_value = value;
					InvalidateChange(oldValue);
				}
            }
        }


        /// <summary> 
        /// Determines the maximum value.
        /// </summary>
        [Category("Data")]
        public int Maximum
        {
            get { return m_maximum; }

            set
            {
                // Raising the maximum is unrestricted, but a value below Minimum is raised to
                // Minimum, so the range can become empty but never inverted.
                if (value < m_minimum)
                    value = m_minimum;

                if (m_maximum != value)
                {
                    m_maximum = value;
                    m_displayText = null;

                    // Assigning the current value through the setter clamps it into the new range;
                    // with value 80, setting Maximum to 50 moves Value to 50.
                    Value = m_value;
                    Invalidate();
                }
            }
        }


        /// <summary>
        /// Determines the minimum value.
        /// </summary>
        [Category("Data")]
        public int Minimum
        {
            get { return m_minimum; }

            set
            {
                // A minimum above Maximum is lowered to Maximum, which keeps the range from
                // inverting.
                if (value > m_maximum)
                    value = m_maximum;

                if (m_minimum != value)
                {
                    m_minimum = value;
                    m_displayText = null;

                    // Reapplies the clamp so the value follows a raised minimum; with value 10,
                    // setting Minimum to 30 moves Value to 30.
                    Value = m_value;
                    Invalidate();
                }
            }
        }

		/// <summary>
		/// Amount to increment the current value of the control by when the PerformStep() method is called.
		/// </summary>
		[Description("The amount to increment the current value of the control by when the PerformStep() method is called."), Category("Data"), DefaultValue(10)]
		public int Step
		{
			get { return m_step; }
			set
			{
				// No validation: a negative step lowers Value in PerformStep and moves the marquee
				// against its current direction.
				m_step = value;
			}
		}


        /// <summary>
        /// Style of the marquee.
        /// </summary>
        [Category("Marquee")]
        [Description("Style of the marquee.")]
        public ProgressBarMarqueeStyle MarqueeStyle
        {
            get { return _marqueeStyle; }
            set
            {
                if (_marqueeStyle != value)
                {
                    _marqueeStyle = value;
                    Invalidate();
                }
            }
        }
        protected virtual bool ShouldSerializeMarqueeStyle()
        {
            return _marqueeStyle != ProgressBarMarqueeStyle.Move;
        }


        /// <summary>
        /// Marquee width.
        /// </summary>
        [Category("Marquee")]
        [Description("Width of the marquee."), DefaultValue(20)]
        public int MarqueeWidth
        {
            get { return _marqueeWidth; }
            set
            {
                // The setter rejects widths below 1, but ScaleElement writes the field directly
                // and is not subject to this check.
                if ( value < 1 )
                    throw new ArgumentOutOfRangeException("MarqueeWidth", "Value of '" + value + "' is not valid for 'MarqueeWidth'. 'MarqueeWidth' must be greater than or equal to 1.");


                if (_marqueeWidth != value)
                {
                    _marqueeWidth = value;
                    Invalidate();
                }
            }
        }


        /// <summary>
        /// Determines the width of the bar block.
        /// </summary>
		[DefaultValue(10), Category("Bar"), Description("This property allows the user to set the width of the block.")]
		public int BarBlockWidth
		{
			get { return _barBlockWidth; }
			set
			{
				// Block width is raised to at least 2 and block space, below, to at least 1, so
				// the block size used as a divisor in the block calculations is at least 3 when
				// set through these setters.
				if (value < 2)
					value = 2;

                if (_barBlockWidth != value)
                {
                    _barBlockWidth = value;
                    Invalidate();
                }
			}
		}


        /// <summary>
        /// Determines the width of the space between the blocks in the progress bar.
        /// </summary>
        [Category("Bar"), DefaultValue(2), Description("This property allows the user to set the space width between blocks.")]
		public int BarBlockSpace
		{
			get { return _barBlockSpace; }
			set
			{
				if (value < 1)
					value = 1;

                if (_barBlockSpace != value)
                {
                    _barBlockSpace = value;
                    Invalidate();
                }
			}
		}


        /// <summary>
        /// Number of marquee blocks.
        /// </summary>
        [Category("Marquee")]
        [Description("Number of blocks of marquee."), DefaultValue(3)]
        public int MarqueeBlockCount
        {
            get { return _marqueeBlockCount; }
            set
            {
                if (value < 1)
                    throw new ArgumentOutOfRangeException("MarqueeBlockCount", "Value of '" + value + "' is not valid for 'MarqueeBlockCount'. 'MarqueeBlockCount' must be greater than or equal to 1.");

                if (_marqueeBlockCount != value)
                {
                    _marqueeBlockCount = value;
                    Invalidate();
                }
            }
        }


        /// <summary>
        /// The speed of the marquee animation, in milliseconds.
        /// </summary>
        [Category("Marquee"), Description("The speed of the marquee animation in milliseconds."), DefaultValue(100)]
        public int MarqueeAnimationSpeed
        {
            // Reading the speed creates the timer if it does not exist yet; the value is the timer
            // interval in milliseconds.
            get { return MarqueeTimer.Interval; }
            set
            {
                // The MarqueeTimer getter in the condition ensures _marqueeTimer exists before the
                // next line writes to it; a Windows Forms timer rejects intervals below 1.
                if (MarqueeTimer.Interval != value)
                {
                    _marqueeTimer.Interval = value;
                }
            }
        }


        /// <summary>
		/// Increments the current value of the ProgressBar.
		/// </summary>
		/// <param name="value">Amount to increment the current value of the control</param>
        public void Increment(int value)
        {
            // Marquee styles do not track a value, so the increment is ignored for them.
            if (_barStyle == ProgressBarBarStyle.MarqueeBlocks || _barStyle == ProgressBarBarStyle.MarqueeContinuous)
                return;

            int oldValue = m_value;
            // The fields are updated directly rather than through Value, so the cached text is
            // cleared here too; with max 100, adding 10 to 95 gives 100 and adding -200 to 50
            // gives the minimum.
            m_value += value;

            if (m_value < m_minimum)
                m_value = m_minimum;
            else if (m_value > m_maximum)
                m_value = m_maximum;

            m_displayText = null;
            InvalidateChange(oldValue);
        }


        /// <summary>
        /// Increments the current value of the ProgressBar.
        /// </summary>
        public void PerformStep()
        {
            // The marquee branch advances the animation and repaints only the bar area; the other
            // branch adds Step to the value like Increment.
            int oldValue = m_value;
			if (_barStyle == ProgressBarBarStyle.MarqueeBlocks || _barStyle == ProgressBarBarStyle.MarqueeContinuous)
			{
				// The bar area is rebuilt from the content rectangle because PerformStep can run
				// from the timer outside painting, when no paint rectangle is available.
				Rectangle barRect = GetBarRectangle();
                System.Drawing.Rectangle oldBar = Rectangle.Empty;
                System.Drawing.Rectangle newBar = Rectangle.Empty;

				int marqueeWidth = _marqueeWidth;
				int maxSize = (int)m_orientation == (int)Orientation.Horizontal ? barRect.Width : barRect.Height;
                // When text is shown the narrower rectangle is not computed, and the whole bar
                // area is repainted instead.
                bool bInvalidateAll = m_showText;

                // GetMarqueeBarRectangle returns false when a MoveInside marquee is split across
                // the end, which has no single rectangle to union, so the whole bar area is
                // repainted.
                if (!bInvalidateAll && !GetMarqueeBarRectangle(barRect, ref oldBar) )
                    bInvalidateAll = true;

                // A block marquee's length is its blocks plus the gaps between them; 3 blocks of
                // width 10 with space 2 give 2 * 12 + 10 = 34.
                if (_barStyle == ProgressBarBarStyle.MarqueeBlocks)
                    marqueeWidth = (_marqueeBlockCount - 1) * (_barBlockWidth + _barBlockSpace) + _barBlockWidth;


                _marqueePosition += (m_step * _marqueeDirection);
                switch (_marqueeStyle)
				{
					// Move: once the marquee passes the far end it jumps back to start fully
					// before the bar and slides in again; with axis 100, length 20 and step 10,
					// position 105 becomes 105 - 120 = -15.
					case ProgressBarMarqueeStyle.Move:
						if (_marqueePosition >= maxSize)
							_marqueePosition -= maxSize + marqueeWidth;
						else if (_marqueePosition <= -marqueeWidth)
							_marqueePosition += maxSize + marqueeWidth;
						break;
					// MoveInside: the position wraps within the axis length, so 95 + 10 = 105
					// becomes 5; DoDrawMarquee draws a marquee crossing the end as two pieces.
					case ProgressBarMarqueeStyle.MoveInside:
						if (_marqueePosition >= maxSize)
							_marqueePosition -= maxSize;
						else if (_marqueePosition < 0)
							_marqueePosition += maxSize;
						break;
					// Bounce: direction reverses once the marquee has fully left the start or its
					// leading edge reaches the end, and the overshoot is reflected back.
					case ProgressBarMarqueeStyle.Bounce:
						if (_marqueePosition < -marqueeWidth)
						{
							_marqueeDirection *= -1;
							// Worked example with length 20: position -25 gives -25 - (20 - 25) =
							// -20, leaving the marquee just outside the start.
							_marqueePosition -= (marqueeWidth + _marqueePosition);
						}
						else if (_marqueePosition >= maxSize)
						{
							_marqueeDirection *= -1;
							// With axis 100, position 105 is pulled back to 100, so the next step
							// in the reversed direction lands on 90 with step 10.
							_marqueePosition -= (_marqueePosition - maxSize);
						}
						break;
					// BounceInside: the marquee turns before any part leaves the bar; position -4
					// becomes 4, and with length 20 on axis 100 position 85 becomes 85 - 5 = 80.
					case ProgressBarMarqueeStyle.BounceInside:
						if (_marqueePosition < 0)
						{
							_marqueeDirection *= -1;
							_marqueePosition *= -1;
						}else if (_marqueePosition + marqueeWidth >= maxSize)
						{
							_marqueeDirection *= -1;
							_marqueePosition -= (_marqueePosition + marqueeWidth) - maxSize;
						}
						break;
				}
                if (!bInvalidateAll && !GetMarqueeBarRectangle(barRect, ref newBar) )
                    bInvalidateAll = true;

                if (!bInvalidateAll)
                {
                    // Union of the old and new marquee rectangles; an old span of 10..30 and a new
                    // span of 20..40 repaint 10..40.
                    barRect.X = newBar.X < oldBar.X ? newBar.X : oldBar.X;
                    barRect.Y = newBar.Y < oldBar.Y ? newBar.Y : oldBar.Y;
                    barRect.Width = (newBar.Right > oldBar.Right ? newBar.Right : oldBar.Right) - barRect.X;
                    barRect.Height = (newBar.Bottom > oldBar.Bottom ? newBar.Bottom : oldBar.Bottom) - barRect.Y;
                }

                Invalidate(barRect);
            }
            else
            {
                // Non-marquee stepping clamps the same way as Increment; a negative Step stops at
                // the minimum.
                m_value += m_step;

                if (m_value  < m_minimum)
                    m_value = m_minimum;
                else if (m_value > m_maximum)
                    m_value = m_maximum;

                m_displayText = null;
                InvalidateChange(oldValue);
            }
        }


        /// <summary>
        /// Timer used to marquee animation.
        /// </summary>
        Timer MarqueeTimer
        {
            // Created disabled with a 100 ms interval; only StartMarquee enables it, and each tick
            // calls PerformStep.
            get
            {
                if (_marqueeTimer == null)
                {
                    _marqueeTimer = new Timer();
                    _marqueeTimer.Tick += new EventHandler(MarqueeTimerTick);
                    _marqueeTimer.Interval = 100;
                    _marqueeTimer.Enabled = false;
                }
                return _marqueeTimer;
            }
        }


        /// <summary>
        /// Starts the marquee animation.
        /// </summary>
        public void StartMarquee()
        {
            // Starting is a no-op for non-marquee bar styles, so the timer is never created or
            // enabled by this method for them.
            if (_barStyle == ProgressBarBarStyle.MarqueeBlocks || _barStyle == ProgressBarBarStyle.MarqueeContinuous)
                MarqueeTimer.Enabled = true;
                
        }


        /// <summary>
        /// Stops the marquee animation.
        /// </summary>
        public void StopMarquee()
        {
            // Stopping does not create a timer when none exists.
            if (_marqueeTimer != null)
                _marqueeTimer.Enabled = false;
        }


        private void MarqueeTimerTick(Object sender, EventArgs e)
        {
            // The BarStyle setter does not touch the timer, so a running timer keeps calling
            // PerformStep after the style changes, and for a non-marquee style each tick adds Step
            // to the value.
            PerformStep();
        }


        #region painting
		/// <exclude/>
        protected override void OnPaint(UIPaintEventArgs e, System.Drawing.Rectangle rect)
        {
            // Background bounds are the paint rectangle minus the bar margins; a 164 x 20
            // rectangle with margins of 2 gives 160 x 16 at (2, 2).
            Rectangle borderOffsetBounds = new Rectangle(
                rect.Left + m_BarMargins.Left, rect.Top + m_BarMargins.Top,
                rect.Width - m_BarMargins.Horizontal, rect.Height - m_BarMargins.Vertical);

            // When the margins consume the area nothing but the text is drawn.
            if (borderOffsetBounds.Width > 0 && borderOffsetBounds.Height > 0)
            {
                int rectOffset = 0;
                // The getter creates the background brush if needed; its border thickness is kept
                // so the bar is placed inside that border.
                if (!ProgressBackground.IsNULL)
                {
                    rectOffset = m_progressBackground.BorderThickness;
                    if (m_progressBackgroundDrawObj == null)
                        m_progressBackgroundDrawObj = new DrawObjects();

                    m_progressBackgroundDrawObj.Draw(e, m_progressBackground, borderOffsetBounds);
                }


                // The bar area is inset again by padding and border on both sides; 160 x 16 with
                // padding 1 and border 1 gives 156 x 12.
                System.Drawing.Rectangle clientRect = new System.Drawing.Rectangle(
                    borderOffsetBounds.Left + m_BarPadding.Left + rectOffset, borderOffsetBounds.Top + m_BarPadding.Top + rectOffset,
                    borderOffsetBounds.Width - m_BarPadding.Horizontal - (2 * rectOffset),
                    borderOffsetBounds.Height - m_BarPadding.Vertical - (2 * rectOffset));
                if (clientRect.Width > 0 && clientRect.Height > 0)
                {
                    OnDrawBar(e, clientRect);
                }
            }

            // Text is drawn last, over the whole paint rectangle, so it sits on top of the bar.
            if (m_showText)
                OnDrawImageAndText(e, rect, DisplayText, ImageToDraw);
        }


        /// <summary>
        /// Narrows clientRect to the filled part for the current m_value and returns false only
        /// when block mode yields no blocks. valueRange is used as a divisor only when m_value &lt;
        /// m_maximum, which cannot hold for an empty range, so an empty range never divides by
        /// zero.
        /// </summary>
        private bool CalculateBarRectangle(ref System.Drawing.Rectangle clientRect, bool bBlocks)
        {
            int valueRange = (m_maximum - m_minimum);

			if (bBlocks)
			{
				int barBlockWidth = _barBlockWidth;
				int barBlockSpace = _barBlockSpace;
				int barBlockSize = (barBlockWidth + barBlockSpace);
				if (m_orientation == Orientation.Horizontal)
				{
					int barRight = clientRect.Right;
					int clientWidth = clientRect.Width;
					int barWidth = clientWidth;
					if (m_value < m_maximum)
					{
						// Multiplication comes before the integer division to keep precision;
						// width 156 with range 0..100 and value 33 gives 156 * 33 / 100 = 51.
						barWidth = barWidth * (m_value - m_minimum) / valueRange;
						// A value just above the minimum that rounds to zero pixels still shows
						// one pixel, so any progress is visible.
						if (barWidth == 0 && m_value > m_minimum)
							barWidth = 1;
					}
					int noOfBlocks;
					// Rounded-up block count; 51 pixels with blocks of 10 plus space 2 give (51 +
					// 11) / 12 = 5 blocks.
					if ((noOfBlocks = (barWidth + barBlockSize - 1) / barBlockSize) <= 0)
						return false;

					// ContinuousBlocks keeps the exact filled length; Blocks extends to whole
					// blocks, here 4 * 12 + 10 = 58, capped at the client width.
					if (_barStyle == ProgressBarBarStyle.ContinuousBlocks)
						clientRect.Width = barWidth;
					else
					{
						if ((clientRect.Width = ((noOfBlocks - 1) * (barBlockWidth + barBlockSpace) + barBlockWidth)) > clientWidth)
							clientRect.Width = clientWidth;
					}

                    // Right-to-left anchors the filled part to the right edge instead of the left.
                    if (_rightToLeft)
                        clientRect.X = barRight - clientRect.Width;
				}
				else
				{
					int barBottom = clientRect.Bottom;
					int clientHeight = clientRect.Height;
					int barHeight = clientHeight;
					// Vertically the bar grows from the bottom by default; with _rightToLeft it
					// stays at the top and grows downward.
					if (m_value < m_maximum)
					{
						barHeight = barHeight * (m_value - m_minimum) / valueRange;
						if (barHeight == 0 && m_value > m_minimum)
							barHeight = 1;
					}
					int noOfBlocks;
					if ((noOfBlocks = (barHeight + barBlockSize - 1) / barBlockSize) <= 0)
						return false;

					if (_barStyle == ProgressBarBarStyle.ContinuousBlocks)
						clientRect.Height = barHeight;
					else
					{
						if ((clientRect.Height = ((noOfBlocks - 1) * (barBlockWidth + barBlockSpace) + barBlockWidth)) > clientHeight)
							clientRect.Height = clientHeight;
					}

                    if (!_rightToLeft)
                        clientRect.Y = barBottom - clientRect.Height;
                    
                }
			}
			else if (m_orientation == Orientation.Horizontal)
            {
                // Continuous styles use the same proportional length, without block rounding, and
                // always return true.
                int barWidth = clientRect.Width;
                if (m_value < m_maximum)
                {
                    barWidth = barWidth * (m_value - m_minimum) / valueRange;
                    if (barWidth == 0 && m_value > m_minimum)
                        barWidth = 1;
                }
                if (_rightToLeft)
                    clientRect = new System.Drawing.Rectangle(clientRect.Right - barWidth, clientRect.Top, barWidth, clientRect.Height);
                else
                    clientRect = new System.Drawing.Rectangle(clientRect.Left, clientRect.Top, barWidth, clientRect.Height);
            }
            else
            {
                // As in block mode, a vertical bar is anchored at the bottom unless _rightToLeft
                // anchors it at the top.
                int barHeight = clientRect.Height;
                if (m_value < m_maximum)
                {
                    barHeight = barHeight * (m_value - m_minimum) / valueRange;
                    if (barHeight == 0 && m_value > m_minimum)
                        barHeight = 1;
                }
                if (_rightToLeft)
                    clientRect = new System.Drawing.Rectangle(clientRect.Left, clientRect.Top, clientRect.Width, barHeight);
                else
                    clientRect = new System.Drawing.Rectangle(clientRect.Left, clientRect.Bottom - barHeight, clientRect.Width, barHeight);
            }
            return true;
        }

        /// <summary>
        /// Sets up rounded clipping for the fill, dispatches to the block, marquee or continuous
        /// painter, then disposes any clip region it created and restores the caller's clip.
        /// </summary>
        private void OnDrawBar(UIPaintEventArgs e, System.Drawing.Rectangle clientRect)
        {
			RoundedCornerStyles roundCorners = 0;
            UIClip roundRectClip = UIClip.Empty;
			UIClip oldClip = e.Clip;
            int cornerRadius = ProgressFill.RoundedCornerRadius;
            if (m_progressFillDrawObj == null)
                m_progressFillDrawObj = new DrawObjects();

            // With no radius on the fill itself, the radius is derived from the background so the
            // fill's corners nest inside the background's rounded border.
            if (cornerRadius <= 0)
            {
                if (!UIBrush.IsNull(m_progressBackground))
                {
                    cornerRadius = m_progressBackground.GetCornerRoundRadius;
                    // The background radius is reduced by its border thickness and the bar padding
                    // so the inner curve lines up with the inner edge of the border.
                    cornerRadius -= (m_progressBackground.BorderThickness + m_BarPadding.All);
                }
                else
                {
                    // Without a visible background brush the control's own corner radius is used,
                    // reduced by its border offset, the bar margins and the padding.
                    cornerRadius = GetCornerRoundRadius - (BorderOffset + m_BarMargins.All + m_BarPadding.All);
                }

                // OnPaint has already read ProgressBackground, so m_progressBackground exists here
                // even when its brush is in the null state.
                if (cornerRadius > 0)
                {
                    // Only corners at the fixed end of the bar stay rounded and the moving edge
                    // stays square: left-to-right horizontal keeps the left corners, default
                    // vertical keeps the bottom ones, and right-to-left keeps the opposite ends.
                    if (_rightToLeft)
                    {
                        if( m_orientation == Orientation.Horizontal)
                            roundCorners = m_progressBackground.RoundedCornerStyles & ~(RoundedCornerStyles.LeftTop | RoundedCornerStyles.LeftBottom);
                        else
                            roundCorners = m_progressBackground.RoundedCornerStyles & ~(RoundedCornerStyles.RightBottom | RoundedCornerStyles.LeftBottom);
                    }
                    else
                    {
                        if (m_orientation == Orientation.Horizontal)
                            roundCorners = m_progressBackground.RoundedCornerStyles & ~(RoundedCornerStyles.RightTop | RoundedCornerStyles.RightBottom);
                        else
                            roundCorners = m_progressBackground.RoundedCornerStyles & ~(RoundedCornerStyles.RightTop | RoundedCornerStyles.LeftTop);
                    }
                }
            }
            // When the fill has its own radius, roundCorners stays 0 and the fill's radius is
            // passed as is.
            if( cornerRadius > 0 )
                m_progressFillDrawObj.InitDraw(e, m_progressFill, roundCorners, cornerRadius);

            // Block styles clip to the part of the current clip that overlaps the filled bar, so
            // the rounded clip covers only what is painted.
            if (_barStyle == ProgressBarBarStyle.Blocks || _barStyle == ProgressBarBarStyle.ContinuousBlocks)
            {
                System.Drawing.Rectangle barRect = clientRect;
                if (CalculateBarRectangle(ref barRect, true))
                {
                    if (cornerRadius > 0)
                    {
                        System.Drawing.Rectangle drawRect = e.Clip.Rectangle;
                        drawRect.Intersect(barRect);
                        roundRectClip = m_progressFillDrawObj.SetClip(e, clientRect, drawRect, true);
                        if (roundRectClip.Region != null)
                            e.SetClip(roundRectClip);
                    }

                    DoDrawBlocks(e, clientRect, barRect, _rightToLeft, roundRectClip);
                }
            }
            else if (_barStyle == ProgressBarBarStyle.MarqueeBlocks || _barStyle == ProgressBarBarStyle.MarqueeContinuous)
            {
                // A marquee can sit anywhere along the track, so its rounded clip covers the whole
                // bar area.
                if (cornerRadius > 0)
                {
                    roundRectClip = m_progressFillDrawObj.SetClip(e, clientRect, true);
                    if (roundRectClip.Region != null)
                        e.SetClip(roundRectClip);
                }
                DoDrawMarquee(e, clientRect, roundRectClip);
            }
            else
            {
                // The continuous calculation returns true in every case, so its result is not
                // checked.
                System.Drawing.Rectangle barRect = clientRect;
                CalculateBarRectangle(ref barRect, false);

                DoDrawContinuous(e, clientRect, barRect, roundRectClip);
            }

            // The clip region created above belongs to this method and is disposed here before the
            // caller's clip is restored.
            if (roundRectClip.Region != null)
                roundRectClip.Region.Dispose();

            e.SetClip(oldClip);

            if (m_progressFillDrawObj.HasRoundClip)
                e.RoundClipCounter--;

        }


		/// <summary>
		/// Draws blocks inside drawRect. A solid fill paints each block with the brush; any other
		/// fill clips away the gaps and draws the brush over the whole clientRect, so a gradient
		/// spans the track rather than repeating in every block.
		/// </summary>
		private void DoDrawBlocks(UIPaintEventArgs e, System.Drawing.Rectangle clientRect, System.Drawing.Rectangle drawRect, bool rtl, UIClip clipRegion)
		{
			Graphics g = e.Graphics;

			int barBlockWidth = _barBlockWidth;
			int barBlockSpace = _barBlockSpace;
			int barBlockSize = (barBlockWidth + barBlockSpace);
			int max = m_orientation == Orientation.Horizontal ? drawRect.Width : drawRect.Height;
            // Rounded-up count of blocks that fit in the filled length; zero length draws nothing.
            int noOfBlocks = (max + barBlockSize - 1) / barBlockSize;
            if (noOfBlocks == 0)
                return;

            int firstBlock = 0;
            int offset = 0;

			// Right-to-left puts the partial block first so whole blocks end flush at the far
			// edge; length 55 with 5 blocks of size 12 gives a first block of 55 - 48 = 7.
			if (rtl)
			{
				firstBlock = max - ((noOfBlocks - 1) * barBlockSize);
                // A leading piece longer than one block becomes blank space plus a full block;
                // length 59 gives 11, so offset 1 and a first block of 10.
                if (firstBlock > barBlockWidth)
                {
                    offset = firstBlock - barBlockWidth;
                    firstBlock = barBlockWidth;
                }
			}

            int pos = 0;
            int block = 0;

			if (m_progressFill.HasSolidFill)
			{
				m_progressFillDrawObj.InitDraw(e, m_progressFill);
				System.Drawing.SolidBrush brush = m_progressFillDrawObj.BackBrush;
                

				if (m_orientation == Orientation.Horizontal)
				{
					Rectangle blockRect = new System.Drawing.Rectangle(drawRect.Left, drawRect.Top, barBlockWidth, drawRect.Height);

					if (rtl)
					{
						if (offset > 0)
						{
							pos += offset;
							blockRect.X = drawRect.Left + pos;
						}
						if (firstBlock > 0)
						{
							blockRect.Width = firstBlock;
							g.FillRectangle(brush, blockRect);
						}
						blockRect.Width = barBlockWidth;
						// After the leading block, the position moves past it and its gap, and the
						// loop continues with the next block.
						pos += firstBlock + barBlockSpace;
						block++;
					}

					int right = drawRect.Width;
					for (; block < noOfBlocks; block++)
					{
                        blockRect.X = drawRect.Left + pos;
                        // A block is drawn at full width while more than a block width remains;
                        // otherwise the last block is cut to the remaining length and the position
                        // jumps to the end.
                        if (right - pos > barBlockWidth)
                        {
                            g.FillRectangle(brush, blockRect);
                            pos += barBlockWidth;
                            if (Width - pos > barBlockSpace)
                                pos += barBlockSpace;
                            else
                                pos = right;
                        }
                        else
                        {
                            blockRect.Width = right - pos;
                            g.FillRectangle(brush, blockRect);
                            pos = right;
                        }
					}
				}
				else
				{
					Rectangle blockRect = new System.Drawing.Rectangle(drawRect.Left, drawRect.Top, drawRect.Width, barBlockWidth);
					if (rtl)
					{
						if (offset > 0)
						{
							pos += offset;
							blockRect.Y = drawRect.Top + pos;
						}
						if (firstBlock > 0)
						{
							blockRect.Height = firstBlock;
							g.FillRectangle(brush, blockRect);
						}
						blockRect.Height = barBlockWidth;
						pos += firstBlock + barBlockSpace;
						block++;
					}

					int bottom = drawRect.Height;
					for (; block < noOfBlocks; block++)
					{
                        // The vertical loop mirrors the horizontal one along Y, using
                        // drawRect.Height as the end.
                        blockRect.Y = drawRect.Top + pos;
                        if (bottom - pos > barBlockWidth)
                        {
                            g.FillRectangle(brush, blockRect);
                            pos += barBlockWidth;
                            if (Height - pos > barBlockSpace)
                                pos += barBlockSpace;
                            else
                                pos = bottom;
                        }
                        else
                        {
                            blockRect.Height = bottom - pos;
                            g.FillRectangle(brush, blockRect);
                            pos = bottom;
                        }
					}
				}               
			}
			else
			{
                // The region starts as the filled rectangle, and each gap between blocks is cut
                // out of it below.
                if (_usefulRegion == null)
                    _usefulRegion = new System.Drawing.Region();

                _usefulRegion.MakeEmpty();
                _usefulRegion.Union(drawRect);

				if (m_orientation == Orientation.Horizontal)
				{
					// Here blockRect has the size of a gap rather than a block, since only gaps
					// are excluded.
					Rectangle blockRect = new System.Drawing.Rectangle(
						drawRect.Left, drawRect.Top, barBlockSpace, drawRect.Height);
					if (rtl)
					{
						if (offset > 0)
						{
							blockRect.Width = offset;
							_usefulRegion.Exclude(blockRect);
							blockRect.Width = barBlockSpace;
							pos += offset;
						}
						pos += firstBlock;
						blockRect.X = drawRect.Left + pos;
						_usefulRegion.Exclude(blockRect);
						pos += barBlockSpace;
						block++;
					}

					int right = drawRect.Width;
					for (; block < noOfBlocks; block++)
					{
						// Steps over a block, then excludes the gap after it; once the next block
						// would not fit, the position jumps to the end.
						if (pos + barBlockWidth < right)
						{
							pos += barBlockWidth;
							blockRect.X = drawRect.Left + pos;
							_usefulRegion.Exclude(blockRect);

							if (pos + barBlockSpace < right)
								pos += barBlockSpace;
							else
								pos = right;
						}
						else
							pos = right;
					}
					// Any remainder past the last whole block is excluded as well, so no partial
					// gap is filled.
					if (right > pos)
					{
						blockRect.X = drawRect.X + pos;
						blockRect.Width = right - pos;
						_usefulRegion.Exclude(blockRect);
					}
				}
				else
				{
					Rectangle blockRect = new System.Drawing.Rectangle(
						drawRect.Left, drawRect.Top, drawRect.Width, barBlockSpace);
					if (rtl)
					{
						if (offset > 0)
						{
							blockRect.Height = offset;
							_usefulRegion.Exclude(blockRect);
							blockRect.Height = barBlockSpace;
							pos += offset;
						}
						pos += firstBlock;
						blockRect.Y = drawRect.Top + pos;
						_usefulRegion.Exclude(blockRect);
						pos += barBlockSpace;
						block++;
					}

					// The vertical pass mirrors the horizontal one along Y.
					int bottom = drawRect.Height;
					for (; block < noOfBlocks; block++)
					{
						if (pos + barBlockWidth < bottom)
						{
							pos += barBlockWidth;
							blockRect.Y = drawRect.Top + pos;
							_usefulRegion.Exclude(blockRect);

							if (pos + barBlockSpace < bottom)
								pos += barBlockSpace;
							else
								pos = bottom;
						}
						else
							pos = bottom;
					}
					if (bottom > pos)
					{
						blockRect.Y = drawRect.Y + pos;
						blockRect.Height = bottom - pos;
						_usefulRegion.Exclude(blockRect);
					}
				}

				// The fill is drawn across the whole clientRect through the region, so only the
				// blocks receive paint.
				g.Clip = _usefulRegion;
				m_progressFillDrawObj.Draw(e, m_progressFill, clientRect);
			}
		}

		/// <summary>
		/// Draws a continuous fill for barRect. A gradient running along the bar's axis is painted
		/// across the whole client area and clipped to the bar, so the colour at each point of the
		/// track stays put as the bar grows.
		/// </summary>
		private void DoDrawContinuous(UIPaintEventArgs e, System.Drawing.Rectangle clientArea, System.Drawing.Rectangle barRect, UIClip clipRegion)
		{
			UIClip roundRectClip = UIClip.Empty;
			UIClip oldClip = clipRegion;

			// check gradient fill direction
			if (UIBrush.IsGradientBrush(m_progressFill))
			{
				bool gradientMatch = false;
				if (m_orientation == Orientation.Horizontal)
					gradientMatch = (m_progressFill.Gradient.FillDirection == Renvaren.Drawing.FillDirection.LeftToRightGradient);
				else
					gradientMatch = (m_progressFill.Gradient.FillDirection == Renvaren.Drawing.FillDirection.TopToBottomGradient);

				if (gradientMatch)
				{
					// clip to the bar and fill the whole client area
					if (oldClip.Region == null)
					{
						// With no clip supplied, a clip of the bar rectangle is created here and
						// disposed once drawing finishes.
						roundRectClip = new UIClip(barRect);					
						oldClip = roundRectClip;
					}
					// From here barRect is the whole client area, which the fill and the border
					// below then use.
					barRect = clientArea;
				}
			}

			if (oldClip.Region != null)
			{
				// The caller's clip is saved and restored around the clipped draw, so the clip set
				// in OnDrawBar is not lost.
				UIClip prevClip = e.Clip;
                e.SetClip(oldClip);
                m_progressFillDrawObj.Draw(e, m_progressFill, barRect);
                e.SetClip(prevClip);

				if (roundRectClip.Region != null)
					roundRectClip.Region.Dispose();
			}
			else
			{
                m_progressFillDrawObj.Draw(e, m_progressFill, barRect);
			}

            // The fill border is drawn around barRect after the fill.
            m_progressFillDrawObj.DrawBorder(e, barRect);
		}

        /// <summary>
        /// Clips the marquee to the bar area for Move, Bounce and BounceInside. A negative position
        /// starts the rectangle at 0 and shortens it by the overhang, setting rtl so block drawing
        /// aligns to the visible trailing end; position -15 with length 34 gives width 19.
        /// </summary>
        private void CalculateMarqueeBar1(ref System.Drawing.Rectangle clientRect, ref bool rtl)
        {
            int newWidth = clientRect.Width;
            int newHeight = clientRect.Height;
            int newLeft = 0;
            int newTop = 0;
            int marqueeWidth = _marqueeWidth;
            rtl = false;

            if (_barStyle == ProgressBarBarStyle.MarqueeBlocks)
                marqueeWidth = (_marqueeBlockCount - 1) * (_barBlockWidth + _barBlockSpace) + _barBlockWidth;

            if (m_orientation == Orientation.Horizontal)
            {
                newLeft = _marqueePosition;
                newWidth = marqueeWidth;
                if (_marqueePosition < 0)
                {
                    newLeft = 0;
                    newWidth += _marqueePosition;
                    rtl = true;
                }
                else if (_marqueePosition + marqueeWidth >= clientRect.Width)
                    newWidth = clientRect.Width - _marqueePosition;
            }
            else
            {
                newTop = _marqueePosition;
                newHeight = marqueeWidth;
                if (_marqueePosition < 0)
                {
                    newTop = 0;
                    newHeight += _marqueePosition;
                    rtl = true;
                }
                else if (_marqueePosition + marqueeWidth >= clientRect.Height)
                    newHeight = clientRect.Height - _marqueePosition;
            }
            clientRect = new System.Drawing.Rectangle(clientRect.Left + newLeft, clientRect.Top + newTop, newWidth, newHeight);
        }

        /// <summary>
        /// Paints the marquee for the current position; only MoveInside can wrap and so may need
        /// two rectangles.
        /// </summary>
        private void DoDrawMarquee(UIPaintEventArgs e, System.Drawing.Rectangle clientRect, UIClip clipRegion)
        {
            switch (_marqueeStyle)
            {
                case ProgressBarMarqueeStyle.Move:
                case ProgressBarMarqueeStyle.Bounce:
                case ProgressBarMarqueeStyle.BounceInside:
                    {
                        bool rtl = false;
                        System.Drawing.Rectangle barRect = clientRect;
                        CalculateMarqueeBar1(ref barRect, ref rtl);

                        if (_barStyle == ProgressBarBarStyle.MarqueeContinuous)
                            DoDrawContinuous(e, clientRect, barRect, clipRegion);
                        else if (_barStyle == ProgressBarBarStyle.MarqueeBlocks )
                            DoDrawBlocks(e, clientRect, barRect, rtl, clipRegion);
                    }
                    break;
                case ProgressBarMarqueeStyle.MoveInside:
                    {

                        int width = clientRect.Width, height = clientRect.Height, size, newLeft = 0, newTop = 0;
                        int newWidth = _marqueeWidth;
                        if (_barStyle == ProgressBarBarStyle.MarqueeBlocks)
                            newWidth = (_marqueeBlockCount - 1) * (_barBlockWidth + _barBlockSpace) + _barBlockWidth;

                        if (m_orientation == Orientation.Horizontal)
                        {
                            size = width;
                            newLeft = _marqueePosition;
                            width = newWidth;
                        }
                        else
                        {
                            size = height;
                            newTop = _marqueePosition;
                            height = newWidth;
                        }


                        // A marquee that ends before the axis end fits in one piece; reaching the
                        // end exactly already takes the split path.
                        if (_marqueePosition + newWidth < size)
                        {
                            System.Drawing.Rectangle barRect = new System.Drawing.Rectangle(clientRect.Left + newLeft, clientRect.Top + newTop, width, height);

                            if (_barStyle == ProgressBarBarStyle.MarqueeContinuous)
                                DoDrawContinuous(e, clientRect, barRect, clipRegion);
                            else if (_barStyle == ProgressBarBarStyle.MarqueeBlocks)
                                DoDrawBlocks(e, clientRect, barRect, false, clipRegion);
                        }
                        else
                        {

                            // Split case: axis 100, length 34 and position 80 give a 14-pixel tail
                            // at the start, drawn right-to-left so its blocks align to its end,
                            // and a head from 80 to the end.
                            int width1 = clientRect.Width, height1 = clientRect.Height;
                            if (m_orientation == Orientation.Horizontal)
                            {
                                width1 = (_marqueePosition + newWidth) - size;
                            }
                            else
                            {
                                height1 = (_marqueePosition + newWidth) - size;
                            }

                            if (_barStyle == ProgressBarBarStyle.MarqueeContinuous)
                            {
                                DoDrawContinuous(e, clientRect, new System.Drawing.Rectangle(clientRect.Left, clientRect.Top, width1, height1), clipRegion);
                                DoDrawContinuous(e, clientRect, new System.Drawing.Rectangle(clientRect.Left + newLeft, clientRect.Top + newTop, clientRect.Width - newLeft, clientRect.Height - newTop), clipRegion);
                            }
                            else if (_barStyle == ProgressBarBarStyle.MarqueeBlocks)
                            {
                                DoDrawBlocks(e, clientRect, new System.Drawing.Rectangle(clientRect.Left, clientRect.Top, width1, height1), true, clipRegion);
                                DoDrawBlocks(e, clientRect, new System.Drawing.Rectangle(clientRect.Left + newLeft, clientRect.Top + newTop, clientRect.Width - newLeft, clientRect.Height - newTop), false, clipRegion);
                            }
                        }
                    }
                    break;
            }
        }


        /// <summary>
        /// Rebuilds the bar area from ContentRectangle for invalidation outside of painting,
        /// subtracting margins, padding and the fill's border thickness.
        /// </summary>
        private System.Drawing.Rectangle GetBarRectangle()
        {
			int borderThickness = m_progressFill != null ? m_progressFill.BorderThickness : 0;
			System.Drawing.Rectangle clientRect = ContentRectangle;
            System.Drawing.Rectangle barRect = new System.Drawing.Rectangle(
                clientRect.Left + m_BarMargins.Left + m_BarPadding.Left + borderThickness,
                clientRect.Top + m_BarMargins.Top + m_BarPadding.Top + borderThickness, 
                clientRect.Width - (m_BarMargins.Horizontal + m_BarPadding.Horizontal + (2*borderThickness)),
                clientRect.Height - (m_BarMargins.Vertical + m_BarPadding.Vertical + (2*borderThickness))
            );
            return barRect;
        }
        private bool GetBarRectangle(int pos, System.Drawing.Rectangle barRect, ref System.Drawing.Rectangle bar)
        {
            // The rectangle is computed for pos, and the current Value is restored afterwards. A
            // pos outside the range, left by a range change, gives none, so the whole bar repaints.
            if (pos < m_minimum || pos > m_maximum)
                return false;
            int curValue = m_value;
            m_value = pos;
            try
            {
            // Block styles report no rectangle when the value yields no blocks, and
            // InvalidateChange then repaints the whole bar area.
            if ( _barStyle == ProgressBarBarStyle.Blocks || _barStyle == ProgressBarBarStyle.ContinuousBlocks)
            {
                bar = barRect;
                if (!CalculateBarRectangle(ref bar, true))
                    return false;
            }
            else if (_barStyle == ProgressBarBarStyle.MarqueeBlocks || _barStyle == ProgressBarBarStyle.MarqueeContinuous)
            {
                // Marquee rectangles depend on _marqueePosition, not on pos.
                return GetMarqueeBarRectangle(barRect, ref bar);
            }
            else
            {
                bar = barRect;
                CalculateBarRectangle(ref bar, false);
            }
            return true;
            }
            finally
            {
                m_value = curValue;
            }
        }

        /// <summary>
        /// Returns false only for a MoveInside marquee that crosses the end, because it is then
        /// drawn as two pieces; the other styles always produce a single clipped rectangle.
        /// </summary>
        private bool GetMarqueeBarRectangle(System.Drawing.Rectangle barRect, ref System.Drawing.Rectangle bar)
        {
            if (_marqueeStyle == ProgressBarMarqueeStyle.MoveInside)
            {
                int width = barRect.Width, height = barRect.Height, size, newLeft = 0, newTop = 0;
                int newWidth = _marqueeWidth;
                if (_barStyle == ProgressBarBarStyle.MarqueeBlocks)
                    newWidth = (_marqueeBlockCount - 1) * (_barBlockWidth + _barBlockSpace) + _barBlockWidth;

                if (m_orientation == Orientation.Horizontal)
                {
                    size = width;
                    newLeft = _marqueePosition;
                    width = newWidth;
                }
                else
                {
                    size = height;
                    newTop = _marqueePosition;
                    height = newWidth;
                }


                if (_marqueePosition + newWidth < size)
                {
                    bar = new Rectangle(barRect.Left + newLeft, barRect.Top + newTop, width, height);
                    return true;
                }
                return false;
            }
            else
            {
                bool rtl = false;
                bar = barRect;
                CalculateMarqueeBar1(ref bar, ref rtl);
                return true;
            }
        }

		/// <summary>
		/// Repaints after a value change. Shown text changes with every value, so the whole control
		/// is repainted; otherwise only the part of the bar that changed.
		/// </summary>
		private void InvalidateChange(int oldPos)
		{
			if (oldPos == m_value)
				return;

			if (m_showText)
			{
				Invalidate();
				return;
			}

			System.Drawing.Rectangle barRect = GetBarRectangle();
			System.Drawing.Rectangle oldBar = System.Drawing.Rectangle.Empty;
            System.Drawing.Rectangle newBar = System.Drawing.Rectangle.Empty;
            // The rectangles come from the old and new values, and their union is repainted.
            // When either one is empty, the whole bar area is repainted instead.
            if( GetBarRectangle(oldPos, barRect, ref oldBar) && GetBarRectangle(m_value,barRect, ref newBar) )
            {
                // Union of the two fills; growing from 51 to 58 pixels wide at the same left edge
                // repaints the 58-pixel span.
                barRect.X = newBar.X < oldBar.X ? newBar.X : oldBar.X;
                barRect.Y = newBar.Y < oldBar.Y ? newBar.Y : oldBar.Y;
                barRect.Width = (newBar.Right > oldBar.Right ? newBar.Right : oldBar.Right) - barRect.X;
                barRect.Height = (newBar.Bottom > oldBar.Bottom ? newBar.Bottom : oldBar.Bottom) - barRect.Y;
            }

            Invalidate(barRect);
        }


        /// <summary>
        /// Marks the cached path of the brush that changed as stale, then repaints the whole
        /// control, since any brush setting can affect the look.
        /// </summary>
        void OnBrushPropertyChanged(object obj, UIBrushEventArgs e)
        {
            if (obj == m_progressBackground)
            {
                if (m_progressBackgroundDrawObj != null)
                    m_progressBackgroundDrawObj.m_flags |= DrawObjects.Flags.pathUpdated;
            }

            if (obj == m_progressFill)
            {
                if (m_progressFillDrawObj != null)
                    m_progressFillDrawObj.m_flags |= DrawObjects.Flags.pathUpdated;
            }

            Invalidate();
        }

        #endregion
        #region UIElement overrides

        /// <exclude/>
        protected internal override Size DefaultSize
        {
            // Default size for new instances; SetDefaultAppearance also resets Size to it.
            get { return new Size(164, 20); }
        }


		/// <exclude/>
		public override Size DesiredSize
		{
			get
			{
				Size desiredSize = DefaultSize;
				// The width is the default; the height is the font height plus two scaled pixels
				// above and below.
				desiredSize.Height = FontHeight + 2 * Constants.DPIScaleY(2);
				return desiredSize;
			}
		}


		/// <exclude/>
        protected override void ScaleElement(SizeF factor, System.Windows.Forms.BoundsSpecified specified)
        {
			// Scales margins, padding, both brushes and the marquee and block sizes; the getters
			// create the brushes if needed.
			m_BarMargins.Scale(factor.Width, factor.Height);
			m_BarPadding.Scale(factor.Width, factor.Height);

		    ProgressBackground.Scale(factor.Width, factor.Height);
            ProgressFill.Scale(factor.Width, factor.Height);
			// These fields are written directly, bypassing the setter checks, and use the width
			// factor whatever the orientation; the int cast truncates, so 10 * 1.25 gives 12.
			_marqueeWidth = (int) (_marqueeWidth*factor.Width);
			
			_barBlockWidth = (int)(_barBlockWidth * factor.Width);
			_barBlockSpace = (int)(_barBlockSpace * factor.Width);

			base.ScaleElement(factor, specified);
        }


        internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
        {
            // Theme colours reach the fill only for a non-default appearance style, and the fill
            // field is passed as it stands.
            if (p.AppearanceStyle != AppearanceStyle.Default )
                p.SetProgressApparence(colors, m_progressFill, -1);
        }

        internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
        {
            // Obtains the style's "ProgressFill" brush entry, resets the size, and applies the
            // style colours to that brush rather than to this control's fill.
            UIRoundedBrush progressFilStyle = style.AddBrushStyle("ProgressFill").Brush;
            Size = DefaultSize;
            p.SetProgressApparence(style.Colors, progressFilStyle, 1); 

            // A negative radius in the style leaves the control's current corner radius unchanged.
            if (style.Colors.RoundCornerRadius >= 0)
                m_roundedCornerRadius = (short) style.Colors.RoundCornerRadius;
        }
        #endregion
    }
    #endregion
}
