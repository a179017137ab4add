/*
 * Draws and operates a scroll bar glyph just outside the right or bottom edge of a design-surface
 * element, keeping a Windows Forms style range of Minimum, Maximum, SmallChange, LargeChange and
 * Value. SetBounds must be called first: it places the paint and hit rectangles and creates the
 * auto-repeat timer. GetElementRectangles turns the hit rectangle and the current range into
 * arrow, track and thumb rectangles, and painting through ScrollBarRenderer, hit testing and thumb
 * dragging all work from that one layout. OnMouseDown records which part was hit. Arrows and track
 * then step Value at once and again on each timer tick, while a pressed thumb follows OnMouseMove
 * until OnMouseUp clears the state. Changes made through Value and the mouse handlers ask the
 * owning behavior to invalidate the hit rectangle.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

namespace Renvaren.UIElements.Design.Behavior
{
    /// <summary>
    /// Implementation of glyph for scroll bar
    /// </summary>
    public class ScrollbarGlyph : SelectionGlyph, IDisposable
    {
        /// <summary>
        /// Shortest thumb length in pixels. A track shorter than this gets no thumb, and the grip
        /// is drawn only on thumbs longer than this.
        /// </summary>
        private const int MinimumThumbSize = 16;
        /// <summary>
        /// Thickness of the clickable strip. Because arrows are as long as the strip is thick, this
        /// is also each arrow's length unless the bar is too short for both.
        /// </summary>
        private const int ScrollbarSize = 16;

        private ScrollbarGlyphType m_scrollbarGlyphType;

        /// <summary>
        /// Owning behavior, used only to request repaints of the hit rectangle. It is checked for
        /// null before each use.
        /// </summary>
        private ScrollbarBehavior m_scrollbarBehavior;
        /// <summary>
        /// Raw hover flag set from GetHitTest. The MouseOver property also treats any pressed
        /// region as hovered.
        /// </summary>
        private bool m_mouseOver = false;
        /// <summary>
        /// Part of the bar captured at mouse-down. It stays fixed until OnMouseUp resets it to
        /// None, so the timer and the drag keep acting on that part.
        /// </summary>
        private ScrollbarHitRegion m_scrollbarHitRegion;

        /// <summary>
        /// Thumb offset in pixels from the start of the track. It is seeded by the hit test at
        /// mouse-down, moved by drags, and read by GetElementRectangles only while the thumb is
        /// pressed.
        /// </summary>
        private int m_thumbPos = 0;

        /// <summary>
        /// Pointer position at the previous drag step. Each move adds the distance from this point
        /// to the thumb offset.
        /// </summary>
        private Point m_thumbMousePos = Point.Empty;
        /// <summary>
        /// Auto-repeat timer. It is null until SetBounds runs, which is why each use checks for
        /// null.
        /// </summary>
        private Timer m_mouseTimer;

        /// <summary>
        /// With these defaults the range holds 101 values (0 to 100), LargeChange stays 16, and the
        /// highest reachable Value is 100 - 16 + 1 = 85.
        /// </summary>
        private int m_minimum = 0;
        private int m_maximum = 100;
        private int m_smallChange = 1;
        private int m_largeChange = 16;
        private int m_value = 0;

        /// <summary>
        /// Scrollbar glyph constructor
        /// </summary>
        /// <param name="type">Scrollbar glyph type (Horizontal/Vertical)</param>
        /// <param name="behavior">Scrollbar behavior, that uses this glyph</param>
        public ScrollbarGlyph(ScrollbarGlyphType type, ScrollbarBehavior behavior)
            : base(behavior)
        {
            m_scrollbarGlyphType = type;
            m_scrollbarBehavior = behavior;
            // The glyph shows the ordinary arrow pointer over its hit area instead of a resize
            // cursor.
            m_hitTestCursor = Cursors.Default;
        }

        /// <summary>
        /// Finalizes this object. 
        /// </summary>
        ~ScrollbarGlyph()
        {
            // When called from the finalizer, disposing is false, so the timer is not touched.
            // Only references are dropped.
            this.Dispose(false);
        }

        #region IDisposable Members
        /// <summary>
        /// Releases glyph resources
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Dispose glyph resources
        /// </summary>
        /// <param name="disposing">Specify if resources are disposing</param>
        protected virtual void Dispose(bool disposing)
        {
            // The timer is stopped and disposed only on an explicit Dispose. Subscribers to
            // ValueChanged are released in both paths.
            if (disposing && m_mouseTimer != null)
            {
                m_mouseTimer.Enabled = false;
                m_mouseTimer.Dispose();
            }
            m_mouseTimer = null;
            ValueChanged = null;
        }

        #endregion

        /// <summary>
        /// Initialize bounds used to paint glyph and to test for mouse pointer.
        /// </summary>
        /// <param name="elementBounds">Element bounds to initialize glyph bounds</param>
        public void SetBounds(Rectangle elementBounds)
        {
            // Gap between the element edge and the clickable strip, reserved for the selection
            // handles. It is derived from Utils constants.
            int anchorOffsets = Utils.HANDLESIZE * 3 - Utils.HANDLEOVERLAP * 2;

            Rectangle paintBounds;
            Rectangle hitBounds;

            // The vertical bar sits to the right of the element and the horizontal bar below it.
            // The paint rectangle covers the gap plus the strip, while the hit rectangle is only
            // the outer ScrollbarSize-thick strip.
            if (m_scrollbarGlyphType == ScrollbarGlyphType.Vertical)
            {
                paintBounds = new Rectangle(elementBounds.Right, elementBounds.Top, ScrollbarSize +
                    anchorOffsets, elementBounds.Height);
                hitBounds = new Rectangle(elementBounds.Right + anchorOffsets, elementBounds.Top, ScrollbarSize, elementBounds.Height);
            }
            else
            {
                paintBounds = new Rectangle(elementBounds.Left, elementBounds.Bottom, elementBounds.Width, ScrollbarSize + anchorOffsets);
                hitBounds = new Rectangle(elementBounds.Left, elementBounds.Bottom + anchorOffsets, elementBounds.Width, ScrollbarSize);
            }

            m_bounds = paintBounds;
            m_hitBounds = hitBounds;

            // Each call creates a fresh timer, disabled until an arrow or track press enables it.
            m_mouseTimer = new Timer();
            m_mouseTimer.Tick += new EventHandler(this.MouseTimerTick);
            // A 100 ms interval gives about ten repeated steps per second while a press is held.
            m_mouseTimer.Interval = 100;
            m_mouseTimer.Enabled = false;
        }

        /// <summary>
        /// Get cursor based on hit test result.
        /// </summary>
        /// <param name="p">Current mouse position</param>
        /// <returns>Cursor used to paint mouse pointer.</returns>
        public override Cursor GetHitTest(Point p)
        {
            // A non-null cursor from the base hit test means the pointer is over the glyph, and
            // that drives the hot state of every part.
            Cursor res = base.GetHitTest(p);
            if (res != null)
                this.MouseOver = true;
            else
                this.MouseOver = false;

            return res;
        }

        /// <summary>
        /// Hit test bounds
        /// </summary>
        public Rectangle HitTestBounds
        {
            get { return m_hitBounds; }
        }

        #region Scroll bar parameters
        /// <summary>
        /// Minimum value of scroll bar
        /// </summary>
        public int Minimum
        {
            get { return m_minimum; }
            set
            {
                // Raising Minimum drags Maximum and Value up with it, so Minimum <= Value and
                // Minimum <= Maximum hold. ValueChanged is not raised here.
                if (value > m_maximum)
                    m_maximum = value;
                if (value > m_value)
                    m_value = value;
                m_minimum = value;
            }
        }
        /// <summary>
        /// Maximum value of scroll bar
        /// </summary>
        public int Maximum
        {
            get { return m_maximum; }
            set
            {
                // Lowering Maximum pulls Minimum and Value down with it. Value is not re-clamped
                // against Maximum - LargeChange + 1 here, and no event is raised.
                if (value < m_minimum)
                    m_minimum = value;
                if (value < m_value)
                    m_value = value;
                m_maximum = value;
            }
        }
        /// <summary>
        /// Small change
        /// </summary>
        public int SmallChange
        {
            // The effective small step never exceeds the effective large step. For example,
            // SmallChange 20 with LargeChange 16 reads back as 16.
            get { return m_smallChange >= this.LargeChange ? this.LargeChange : m_smallChange; }
            set
            {
                if (value < 0) value = 0;
                m_smallChange = value;
            }
        }
        /// <summary>
        /// Large change
        /// </summary>
        public int LargeChange
        {
            get
            {
                // The large step is capped at the number of values in the range. For example,
                // Minimum 0 and Maximum 10 give a range of 11, so a stored 16 reads back as 11.
                int scrollRange = (m_maximum - m_minimum) + 1;
                return (m_largeChange >= scrollRange) ? scrollRange : m_largeChange;
            }
            set
            {
                if (value < 0) value = 0;
                m_largeChange = value;
            }
        }
        /// <summary>
        /// Current scroll bar value
        /// </summary>
        public int Value
        {
            get { return m_value; }
            set
            {
                // Value is clamped to [Minimum, Maximum - LargeChange + 1], the last position
                // where a full page still fits. The Minimum test comes second, so it wins when
                // that upper bound falls below Minimum.
                if (value > this.Maximum - this.LargeChange + 1) value = this.Maximum - this.LargeChange + 1;
                if (value < this.Minimum) value = this.Minimum;

                // Assigning an unchanged value does nothing, so holding an arrow at either end
                // raises no events and requests no repaints.
                if (value != m_value)
                {
                    m_value = value;
                    this.OnValueChanged(EventArgs.Empty);

                    if (this.m_scrollbarBehavior != null)
                        this.m_scrollbarBehavior.Invalidate(this.HitTestBounds, this);
                }
            }
        }
        /// <summary>
        /// Set scroll bar value 
        /// </summary>
        /// <param name="value">Scroll bar Value</param>
        public void SetValue(int value)
        {
            // Same clamp as the Value setter, but it raises no ValueChanged event and requests no
            // repaint. Use it to sync the glyph silently.
            if (value > this.Maximum - this.LargeChange + 1) value = this.Maximum - this.LargeChange + 1;
            if (value < this.Minimum) value = this.Minimum;
            m_value = value;
        }
        #endregion

        #region Scroll Bar Event(s)
        /// <summary>
        /// Occurs when the value of the scroll bar changes 
        /// </summary>
        public event EventHandler ValueChanged;
        /// <summary>
        /// Raises the ValueChanged event
        /// </summary>
        /// <param name="e">Event params</param>
        protected virtual void OnValueChanged(EventArgs e)
        {
            if (ValueChanged != null)
                ValueChanged(this, EventArgs.Empty);
        }
        #endregion

        /// <summary>
        /// Paint glyph
        /// </summary>
        /// <param name="pe">Parameters used by paint operations</param>
        public override void Paint(PaintEventArgs pe)
        {
            // The frame drawn by Utils over the whole paint rectangle comes first, and the scroll
            // bar parts are drawn on top of it inside the hit rectangle.
            Utils.DrawScrollbarGlyph(pe.Graphics, this.Bounds, this.HitTestBounds, m_scrollbarGlyphType);
            DrawScrollBar(pe.Graphics);
        }

        /// <summary>
        /// Draw scroll bar using visual style
        /// </summary>
        /// <param name="gr">Graphics object</param>
        protected virtual void DrawScrollBar(Graphics gr)
        {
            Rectangle leftUpArrow = Rectangle.Empty,
                rightDownArrow = Rectangle.Empty,
                track = Rectangle.Empty,
                lowTrack = Rectangle.Empty,
                highTrack = Rectangle.Empty,
                thumb = Rectangle.Empty;

            this.GetElementRectangles(out leftUpArrow, out rightDownArrow, out track, out lowTrack, out highTrack, out thumb);


            // Parts that GetElementRectangles left empty are skipped. For example, a bar too short
            // for both arrows draws only shrunken arrows and no track or thumb.
            if (!leftUpArrow.IsEmpty)
                ScrollBarRenderer.DrawArrowButton(gr,
                    leftUpArrow, this.LeftUpArrowState);

            if (!rightDownArrow.IsEmpty)
                ScrollBarRenderer.DrawArrowButton(gr,
                    rightDownArrow, this.RightDownArrowState);

            if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
            {
                if (!lowTrack.IsEmpty)
                    ScrollBarRenderer.DrawLeftHorizontalTrack(gr,
                        lowTrack, this.LowTrackState);
                if (!highTrack.IsEmpty)
                    ScrollBarRenderer.DrawRightHorizontalTrack(gr,
                        highTrack, this.HighTrackState);

                if (!thumb.IsEmpty)
                {
                    ScrollBarRenderer.DrawHorizontalThumb(gr,
                        thumb, this.ThumbState);
                    // The grip lines are drawn only when the thumb is longer than its 16-pixel
                    // minimum.
                    if (thumb.Width > MinimumThumbSize)
                        ScrollBarRenderer.DrawHorizontalThumbGrip(gr,
                            thumb, this.ThumbState);
                }
            }
            else
            {
                if (!lowTrack.IsEmpty)
                    ScrollBarRenderer.DrawUpperVerticalTrack(gr,
                        lowTrack, this.LowTrackState);
                if (!highTrack.IsEmpty)
                    ScrollBarRenderer.DrawLowerVerticalTrack(gr,
                        highTrack, this.HighTrackState);

                if (!thumb.IsEmpty)
                {
                    ScrollBarRenderer.DrawVerticalThumb(gr,
                        thumb, this.ThumbState);
                    if (thumb.Height > MinimumThumbSize)
                        ScrollBarRenderer.DrawVerticalThumbGrip(gr,
                            thumb, this.ThumbState);

                }
            }
        }

        /// <summary>
        /// Get scroll bar element rectangles
        /// </summary>
        /// <param name="leftUpArrow">Left/Up arrow rectangle</param>
        /// <param name="rightDownArrow">Right/Down arrow rectangle</param>
        /// <param name="track">Track rectangle</param>
        /// <param name="lowTrack">Low track rectangle</param>
        /// <param name="highTrack">High part of track rectangle</param>
        /// <param name="thumb">Thumb rectangle</param>
        protected virtual void GetElementRectangles(out Rectangle leftUpArrow, out Rectangle rightDownArrow,
            out Rectangle track, out Rectangle lowTrack, out Rectangle highTrack, out Rectangle thumb)
        {
            // All parts are laid out inside the hit rectangle, so what is drawn matches exactly
            // what GetHitTest and ScrollbarHitTest respond to.
            Rectangle rect = this.HitTestBounds;
            int thumbHeight = 0;

            leftUpArrow = Rectangle.Empty;
            rightDownArrow = Rectangle.Empty;
            track = Rectangle.Empty;
            lowTrack = Rectangle.Empty;
            highTrack = Rectangle.Empty;
            thumb = Rectangle.Empty;

            if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
            {
                int scrollbarWidth = rect.Width;
                int upDownSize = rect.Height, leftRightSize = rect.Height;
                // Despite its name, thumbHeight is the track length along the scrolling axis: the
                // bar length minus two square arrows. The vertical branch below mirrors this with
                // width and height swapped.
                thumbHeight = scrollbarWidth - (upDownSize + leftRightSize);
                // When the bar is shorter than two arrows, the shortfall is split between them.
                // For example, with a width of 20 and a height of 16, the shortfall is -12, so
                // each arrow becomes 10 long. With a width of 25, -7/2 truncates to -3, giving
                // arrows of 13 and 12.
                if (thumbHeight < 0)
                {
                    upDownSize += thumbHeight / 2;
                    leftRightSize = rect.Width - upDownSize;
                }

                leftUpArrow = new Rectangle(rect.Left, rect.Top, upDownSize, rect.Height);
                rightDownArrow = new Rectangle(rect.Right - leftRightSize, rect.Top, leftRightSize, rect.Height);
                // With no room for a track, the method returns early, leaving track, thumb and
                // both track halves empty.
                if (thumbHeight < 0)
                    return;
                track = new Rectangle(leftUpArrow.Right, rect.Top, thumbHeight, rect.Height);
            }
            else
            {
                int scrollbarHeight = rect.Height;
                int upDownSize = rect.Width, leftRightSize = rect.Width;
                thumbHeight = scrollbarHeight - (upDownSize + leftRightSize);
                if (thumbHeight < 0)
                {
                    upDownSize += thumbHeight / 2;
                    leftRightSize = rect.Height - upDownSize;
                }

                leftUpArrow = new Rectangle(rect.Left, rect.Top, rect.Width, upDownSize);
                rightDownArrow = new Rectangle(rect.Left, rect.Bottom - leftRightSize, rect.Width, leftRightSize);
                if (thumbHeight < 0)
                    return;
                track = new Rectangle(rect.Left, leftUpArrow.Bottom, rect.Width, thumbHeight);
            }

            // Default split point at the middle of the track, used when no thumb fits. The thumb
            // is then empty, so each track half gets half the length.
            int thumbRange = thumbHeight / 2;


            // A thumb is shown only when the track is at least 16 pixels long and a page step
            // exists.
            if (thumbHeight >= MinimumThumbSize && this.LargeChange > 0)
            {
                int scrollRange = this.Maximum - this.Minimum + 1;
                // The thumb length is proportional to the page's share of the range, clamped to
                // [16, track length]. For example, with a track of 168, LargeChange 16 and a range
                // of 101, 16*168/101 = 26.
                int thumbSize = this.LargeChange * thumbHeight / scrollRange;
                if (thumbSize < MinimumThumbSize)
                    thumbSize = MinimumThumbSize;
                if (thumbSize > thumbHeight)
                    thumbSize = thumbHeight;

                int thumbPos = 0;
                // Number of value positions the thumb can take. When it is 0, a page covers the
                // whole range and the thumb stays at offset 0.
                int thumbValueRange = scrollRange - this.LargeChange;
                if (thumbValueRange > 0)
                {
                    // While the thumb is pressed, its drag offset is used directly. Otherwise the
                    // offset follows Value. For example, (168-26)*40/85 = 66 for Value 40 in the
                    // example above.
                    if (this.ScrollbarHitRegion == ScrollbarHitRegion.Thumb)
                        thumbPos = m_thumbPos;
                    else
                        thumbPos = ((thumbHeight - thumbSize) * (this.Value - this.Minimum) / thumbValueRange);
                }

                // Keeps the thumb inside the track. During a drag, the clamped offset is written
                // back so further moves start from the visible position.
                if ((thumbPos + thumbSize) > thumbHeight)
                {
                    thumbPos = thumbHeight - thumbSize;
                    if (this.ScrollbarHitRegion == ScrollbarHitRegion.Thumb)
                        m_thumbPos = thumbPos;
                }


                if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
                {
                    thumb = new Rectangle(track.Left + thumbPos, track.Top, thumbSize, track.Height);
                }
                else
                {
                    thumb = new Rectangle(track.Left, track.Top + thumbPos, track.Width, thumbSize);
                }
                // The split point is the thumb's centre. Subtracting half the thumb length below
                // gives a low track that ends at the thumb's leading edge. For example, 66+13 = 79
                // gives a low track of 79-13 = 66, and the high track is 168-66-26 = 76 long.
                thumbRange = thumbPos + (thumbSize / 2);
            }

            if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
            {
                lowTrack = new Rectangle(track.Left, track.Top, thumbRange - thumb.Width / 2, track.Height);
                highTrack = new Rectangle(lowTrack.Right + thumb.Width, track.Top,
                    thumbHeight - lowTrack.Width - thumb.Width, track.Height);
            }
            else
            {
                lowTrack = new Rectangle(track.Left, track.Top, track.Width, thumbRange - thumb.Height / 2);
                highTrack = new Rectangle(track.Left, lowTrack.Bottom + thumb.Height, track.Width,
                    thumbHeight - lowTrack.Height - thumb.Height);
            }
        }

        /// <summary>
        /// Function called when mouse button is pressed on hit test bounds
        /// </summary>
        /// <param name="p">Mouse cursor position</param>
        public virtual void OnMouseDown(Point p)
        {
            // The pressed region and the thumb's pixel offset are captured together, so a drag
            // starts from where the thumb is drawn.
            m_scrollbarHitRegion = this.ScrollbarHitTest(p, out m_thumbPos);

            switch (this.ScrollbarHitRegion)
            {
                // Arrow and track presses step Value at once. The timer then repeats the same step
                // until OnMouseUp. Small steps come from the arrows, and page steps from the track
                // halves.
                case ScrollbarHitRegion.LeftUpArrow:
                    this.Value -= this.SmallChange;
                    if (m_mouseTimer != null)
                        m_mouseTimer.Enabled = true;
                    break;
                case ScrollbarHitRegion.RightDownArrow:
                    this.Value += this.SmallChange;
                    if (m_mouseTimer != null)
                        m_mouseTimer.Enabled = true;
                    break;
                case ScrollbarHitRegion.TrackLow:
                    this.Value -= this.LargeChange;
                    if (m_mouseTimer != null)
                        m_mouseTimer.Enabled = true;
                    break;
                case ScrollbarHitRegion.TrackHigh:
                    this.Value += this.LargeChange;
                    if (m_mouseTimer != null)
                        m_mouseTimer.Enabled = true;
                    break;
                // A thumb press changes no value. It only records the pointer as the reference for
                // the drag deltas in OnMouseMove.
                case ScrollbarHitRegion.Thumb:
                    m_thumbMousePos = p;
                    break;
            }

            // Repaints so the hit part is drawn pressed even when Value did not change, for
            // example when pressing an arrow at the end of the range.
            if (this.ScrollbarHitRegion != ScrollbarHitRegion.None && this.m_scrollbarBehavior != null)
                this.m_scrollbarBehavior.Invalidate(this.HitTestBounds, this);
        }
        /// <summary>
        /// Function called when mouse pointer is moved on hit test bounds
        /// </summary>
        /// <param name="p">Mouse cursor position</param>
        public virtual void OnMouseMove(Point p)
        {
            // Moves matter only while the thumb is pressed. Hovering is handled through GetHitTest
            // instead.
            if (this.ScrollbarHitRegion == ScrollbarHitRegion.Thumb)
            {
                this.ScrollToMousePosition(p.X, p.Y);
                // The reference point is updated after scrolling because ScrollToMousePosition
                // needs the previous position to compute the delta.
                m_thumbMousePos = p;

                if (this.m_scrollbarBehavior != null)
                    this.m_scrollbarBehavior.Invalidate(this.HitTestBounds, this);
            }
        }
        /// <summary>
        /// Function called when mouse button is released on hit test bounds
        /// </summary>
        public virtual void OnMouseUp()
        {
            // Stopping the timer and clearing the region ends any repeat or drag. The repaint then
            // returns every part to its hot or normal look.
            if (m_mouseTimer != null)
                m_mouseTimer.Enabled = false;

            m_scrollbarHitRegion = ScrollbarHitRegion.None;
            m_thumbMousePos = Point.Empty;

            if (this.m_scrollbarBehavior != null)
                this.m_scrollbarBehavior.Invalidate(this.HitTestBounds, this);
        }

        //
        // Timer tick event
        //
        private void MouseTimerTick(object sender, EventArgs e)
        {
            // Repeats the action of the region captured at mouse-down. The pointer is not
            // re-tested on each tick, so paging continues until the mouse is released or Value
            // reaches its clamp, where the setter stops further changes.
            switch (this.ScrollbarHitRegion)
            {
                case ScrollbarHitRegion.LeftUpArrow:
                    this.Value -= this.SmallChange;
                    break;
                case ScrollbarHitRegion.RightDownArrow:
                    this.Value += this.SmallChange;
                    break;
                case ScrollbarHitRegion.TrackLow:
                    this.Value -= this.LargeChange;
                    break;
                case ScrollbarHitRegion.TrackHigh:
                    this.Value += this.LargeChange;
                    break;
            }
        }
        //
        // Calculate scroll bar hit region from mouse point
        //
        /// <summary>
        /// Hit test operation that check where in scroll bar was mouse point located.
        /// </summary>
        /// <param name="p">Mouse position</param>
        /// <param name="thumbPos">Thumb position cached value used to sync dragging (thumb is a little below to the mouse position)</param>
        /// <returns>Scroll bar element on mouse point position</returns>
        protected ScrollbarHitRegion ScrollbarHitTest(Point p, out int thumbPos)
        {
            thumbPos = 0;
            Rectangle leftUpArrow, rightDownArrow, track, lowTrack, highTrack, thumb;

            this.GetElementRectangles(out leftUpArrow, out rightDownArrow, out track, out lowTrack, out highTrack, out thumb);


            // Arrows are tested first, then the thumb, then the track halves. The thumb is
            // adjacent to both halves, and Rectangle.Contains excludes the right and bottom edges,
            // so each point lands in one part.
            if (leftUpArrow.Contains(p))
                return ScrollbarHitRegion.LeftUpArrow;

            if (rightDownArrow.Contains(p))
                return ScrollbarHitRegion.RightDownArrow;

            // For a thumb hit, the offset is measured from the low track's start, which is also
            // the track's start.
            if (thumb.Contains(p))
            {
                if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
                {
                    thumbPos = thumb.Left - lowTrack.Left;
                }
                else
                {
                    thumbPos = thumb.Top - lowTrack.Top;
                }

                return ScrollbarHitRegion.Thumb;
            }

            if (lowTrack.Contains(p))
                return ScrollbarHitRegion.TrackLow;

            if (highTrack.Contains(p))
                return ScrollbarHitRegion.TrackHigh;

            // Points in the hit rectangle but outside every part, such as a collapsed layout's
            // empty track, report None, and mouse-down then does nothing.
            return ScrollbarHitRegion.None;
        }

        //
        // Scroll to absolute position by mouse position
        //
        private void ScrollToMousePosition(int x, int y)
        {
            Rectangle leftUpArrow,
                rightDownArrow,
                track,
                lowTrack,
                highTrack,
                thumb;

            this.GetElementRectangles(out leftUpArrow, out rightDownArrow, out track, out lowTrack, out highTrack, out thumb);


            // Only the coordinate along the scrolling axis is checked, so the drag continues even
            // if the pointer leaves the bar sideways. The thumb offset moves by the pointer's
            // travel since the last step and cannot go below 0.
            if (this.RectangleContains(track, x, y))
            {
                if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
                {
                    m_thumbPos += (x - m_thumbMousePos.X);
                }
                else if(m_scrollbarGlyphType == ScrollbarGlyphType.Vertical)
                {
                    m_thumbPos += (y - m_thumbMousePos.Y);
                }

                if (m_thumbPos < 0)
                    m_thumbPos = 0;
            }


            // Dragging over an arrow snaps to the matching end: the lowest value with offset 0, or
            // the highest reachable value with the thumb against the track's far end.
            if (this.RectangleContains(leftUpArrow, x, y))
            {
                this.Value = this.Minimum;
                m_thumbPos = 0;
            }
            else if (this.RectangleContains(rightDownArrow, x, y))
            {
                // Maximum - LargeChange + 1 is the same upper bound the Value setter clamps to.
                this.Value = this.Maximum - this.LargeChange + 1;
                if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
                {
                    m_thumbPos = track.Width - thumb.Width;
                }
                else if(m_scrollbarGlyphType == ScrollbarGlyphType.Vertical)
                {
                    m_thumbPos = track.Height - thumb.Height;
                }
            }


            // Converts the thumb offset into a value. thumbPosition holds the track length and
            // thumbSize the thumb length along the axis.
            if (this.RectangleContains(track, x, y))
            {
                int scrollRange = this.Maximum - this.Minimum + 1;
                int thumbSize = 1;
                // Count of value positions past Minimum that the thumb can represent, matching
                // thumbValueRange in GetElementRectangles.
                int maxThumbPosition = scrollRange - this.LargeChange;
                int thumbPosition = 1;

                if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
                {
                    thumbPosition = track.Width;
                    thumbSize = thumb.Width;
                }
                else if(m_scrollbarGlyphType == ScrollbarGlyphType.Vertical)
                {
                    thumbPosition = track.Height;
                    thumbSize = thumb.Height;
                }

                // When the previous pointer position lay outside the track, for example when
                // coming back from an arrow, the thumb is re-centred under the pointer instead of
                // moved by a delta.
                if (!this.RectangleContains(track, m_thumbMousePos.X, m_thumbMousePos.Y))
                {

                    if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
                    {
                        m_thumbPos = x - track.Left - thumb.Width / 2;
                    }
                    else
                    {
                        m_thumbPos = y - track.Top - thumb.Height / 2;
                    }

                    if (m_thumbPos < 0)
                        m_thumbPos = 0;
                }

                // thumbValueRange is the number of pixels the thumb can travel. Its ratio to
                // maxThumbPosition maps pixels to values.
                int thumbValueRange = thumbPosition - thumbSize;
                if (thumbValueRange > 0)
                {
                    // Adds half a value's worth of pixels so the division rounds instead of
                    // truncating. For example, with 142 pixels of travel and 10 positions, step =
                    // 142/10/2 = 7, and offset 66 gives (73*10)/142 = 5 instead of 660/142 = 4.
                    // When the track is too short for any travel, the value is set to 0, which the
                    // setter then clamps.
                    int step = thumbValueRange / maxThumbPosition / 2;
                    this.Value = this.Minimum + ((m_thumbPos + step) * maxThumbPosition) / thumbValueRange;
                }
                else
                    this.Value = 0;
            }
        }
        //
        // Helper function to check point inside rectangle
        //
        private bool RectangleContains(Rectangle r, int x, int y)
        {
            // Tests only the scrolling axis and includes both end coordinates, unlike
            // Rectangle.Contains. A point on the border between an arrow and the track therefore
            // counts for both.
            if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
            {
                return x >= r.Left && x <= r.Right;
            }
            else
            {
                return y >= r.Top && y <= r.Bottom;
            }
        }

        private bool MouseOver
        {
            // The bar counts as hovered while any part is pressed, so it stays hot during a press
            // even if the pointer leaves.
            get { return this.ScrollbarHitRegion != ScrollbarHitRegion.None || m_mouseOver; }
            set
            {
                // Repaints only when the combined hovered state flips. Changes to the raw flag
                // during a press cause no repaint because the getter already returns true.
                bool oldValue = this.MouseOver;
                if (m_mouseOver != value)
                {
                    m_mouseOver = value;
                    if (this.MouseOver != oldValue && this.m_scrollbarBehavior != null)
                        this.m_scrollbarBehavior.Invalidate(this.HitTestBounds, this);
                }
            }
        }
        /// <summary>
        /// Current scroll bar piece under mouse pointer
        /// </summary>
        protected ScrollbarHitRegion ScrollbarHitRegion
        {
            get { return m_scrollbarHitRegion; }
        }
        /// <summary>
        /// The pressed part shows its pressed state. While the pointer is anywhere over the bar, or
        /// any part is pressed, the other parts show hot, and otherwise normal. The four properties
        /// below follow the same rule.
        /// </summary>
        protected ScrollBarArrowButtonState LeftUpArrowState
        {
            get
            {
                if (this.ScrollbarHitRegion == ScrollbarHitRegion.LeftUpArrow)
                {
                    if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
                    {
                        return ScrollBarArrowButtonState.LeftPressed;
                    }
                    else
                    {
                        return ScrollBarArrowButtonState.UpPressed;
                    }
                }
                else if (this.MouseOver)
                {
                    if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
                    {
                        return ScrollBarArrowButtonState.LeftHot;
                    }
                    else
                    {
                        return ScrollBarArrowButtonState.UpHot;
                    }
                }
                else
                {
                    if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
                    {
                        return ScrollBarArrowButtonState.LeftNormal;
                    }
                    else
                    {
                        return ScrollBarArrowButtonState.UpNormal;
                    }
                }
            }
        }
        protected ScrollBarArrowButtonState RightDownArrowState
        {
            get
            {
                if (this.ScrollbarHitRegion == ScrollbarHitRegion.RightDownArrow)
                {
                    if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
                    {
                        return ScrollBarArrowButtonState.RightPressed;
                    }
                    else
                    {
                        return ScrollBarArrowButtonState.DownPressed;
                    }
                }
                else if (this.MouseOver)
                {
                    if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
                    {
                        return ScrollBarArrowButtonState.RightHot;
                    }
                    else
                    {
                        return ScrollBarArrowButtonState.DownHot;
                    }
                }
                else
                {
                    if (m_scrollbarGlyphType == ScrollbarGlyphType.Horizontal)
                    {
                        return ScrollBarArrowButtonState.RightNormal;
                    }
                    else
                    {
                        return ScrollBarArrowButtonState.DownNormal;
                    }
                }
            }
        }

        /// <summary>
        /// The low track is the stretch between the left or top arrow and the thumb. It shows
        /// pressed while paging toward Minimum.
        /// </summary>
        protected ScrollBarState LowTrackState
        {
            get
            {
                if (this.ScrollbarHitRegion == ScrollbarHitRegion.TrackLow)
                {
                    return ScrollBarState.Pressed;
                }
                else if (this.MouseOver)
                {
                    return ScrollBarState.Hot;
                }
                else
                {
                    return ScrollBarState.Normal;
                }
            }
        }

        /// <summary>
        /// The high track is the stretch between the thumb and the right or bottom arrow. It shows
        /// pressed while paging toward Maximum.
        /// </summary>
        protected ScrollBarState HighTrackState
        {
            get
            {
                if (this.ScrollbarHitRegion == ScrollbarHitRegion.TrackHigh)
                {
                    return ScrollBarState.Pressed;
                }
                else if (this.MouseOver)
                {
                    return ScrollBarState.Hot;
                }
                else
                {
                    return ScrollBarState.Normal;
                }
            }
        }
        /// <summary>
        /// The thumb shows pressed for the whole drag, from mouse-down on the thumb until
        /// OnMouseUp.
        /// </summary>
        protected ScrollBarState ThumbState
        {
            get
            {
                if (this.ScrollbarHitRegion == ScrollbarHitRegion.Thumb)
                {
                    return ScrollBarState.Pressed;
                }
                else if (this.MouseOver)
                {
                    return ScrollBarState.Hot;
                }
                else
                {
                    return ScrollBarState.Normal;
                }
            }
        }
    }
}
