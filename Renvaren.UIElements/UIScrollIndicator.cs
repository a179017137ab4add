using System;
using System.Windows.Forms;
using Renvaren.UIElements.Themes;
using System.Drawing;

namespace Renvaren.UIElements
{
    /// <summary>
    /// Used for <see cref="UIScrollView"/>
    /// </summary>
    /// <remarks><para>
    /// Used for drawing the indicator bar for the <see cref="UIScrollView"/>.
    /// </para>
    /// </remarks>
    public class UIScrollIndicator : UIBaseScroller
    {
        UIBrush m_trackerBkgnd;
        int m_minValue;
        /// <summary>
        /// Minimum tracker length in scaled pixels; a track shorter than this hides the tracker.
        /// </summary>
        int _MinTrackSize = Constants.DPIScaleX(20);

        /// <summary>
        /// Creates new <see cref="UIScrollIndicator"/>
        /// </summary>
        /// <param name="parent">The parent <see cref="VisibleElement"/>, must be <see cref="UIScrollView"/></param>
        /// <param name="bOrientation">Specifies the orientation (horizontal or vertical) of the <see cref="UIScrollIndicator"/>.</param>
        public UIScrollIndicator(UIScrollView parent, Orientation bOrientation)
            : base(parent, bOrientation)
        {
        }

        /// <summary>
        /// Gets the brush for drawing the track.
        /// </summary>
        public UIBrush Tracker
        {
            get
            {
                // Created on first use as a rounded brush with a one-pixel border.
                if (m_trackerBkgnd == null)
                {
                    m_trackerBkgnd = new UIRoundedBrush();
                    ((Renvaren.UIElements.UIRoundedBrush)this.m_trackerBkgnd).RoundedCornerRadius = Constants.DPIScaleX(2);
                    ((Renvaren.UIElements.UIRoundedBrush)this.m_trackerBkgnd).RoundedCornerStyles = Renvaren.Drawing.RoundedCornerStyles.All;
                    ((Renvaren.UIElements.UIRoundedBrush)this.m_trackerBkgnd).BackColor = System.Drawing.Color.FromArgb(1073741824);
                    ((Renvaren.UIElements.UIRoundedBrush)this.m_trackerBkgnd).BorderColor = System.Drawing.Color.FromArgb(0,0,0);
                    ((Renvaren.UIElements.UIRoundedBrush)this.m_trackerBkgnd).BorderThickness = 1;
                }
                return m_trackerBkgnd;
            }
        }

        /// <summary>
        /// Gets or sets the minimum value.
        /// </summary>
        public int MinValue
        {
            get { return m_minValue; }
            set
            {
                // Setting the same value again raises no change notification.
                if (m_minValue != value)
                {
                    m_minValue = value;

                    OnScrollPropertyChanged();
                }
            }
        }

        /// <summary>
        /// When overriden in a base class, tracker is measured in owner client rectangle (bounds).
        /// </summary>
        protected override Rectangle MeasureTracker(Rectangle bounds)
        {
            Thickness padding = Padding;
       
            // c1 is the usable track length, c2 the visible content extent and range the
            // scrollable extent. For example, c1=100, c2=200, range=800 gives trackSize
            // 100*200/800=25; with position=300 and MinValue 0, trackPos = 300*75/600 = 37.
            int range = Range - m_minValue;
            int position = Position;

            int width = bounds.Width - padding.Horizontal;
            int height = bounds.Height - padding.Vertical;

            int c1, c2;
            if (Orientation == Orientation.Horizontal)
            {
                c1 = width;
                c2 = Parent != null ? Parent.ContentRectangle.Width : width;                
            }
            else
            {
                c1 = height;
                c2 = Parent != null ? Parent.ContentRectangle.Height : height;                
            }

            // No tracker when nothing scrolls (range not larger than the visible extent) or the
            // track is too short to fit the minimum size.
            if (range <= 0 || range <= c2 || c1 < _MinTrackSize)
                return Rectangle.Empty;
            
            //compute ratio      

            int trackSize = (c1 * c2) / range;

            if(trackSize < _MinTrackSize)
                trackSize = _MinTrackSize;

            int trackPos = ((position - m_minValue) * (c1 - trackSize)) / (range - c2);

            // Before the start the tracker is pinned at 0 and shrunk by the part scrolled above
            // MinValue.
            if (trackPos < 0)
            {
                trackPos = 0;
                trackSize = (trackSize * (c2 - (m_minValue - position))) / c2;
            }
            else if (trackPos + trackSize > c1)
            {
                trackSize = (trackSize * (Range - position)) / c2;
                trackPos = c1 - trackSize;
            }

            // A negative size or an offset beyond the track collapses the tracker to one pixel.
            if (trackSize < 0 || trackPos > c1)
            {
                trackSize = 1;
            }


            if (Orientation == Orientation.Horizontal)
            {
                return new Rectangle(padding.Left + trackPos, padding.Top,
                    trackSize, height);
            }
            else
            {
                return new Rectangle(padding.Left,
                    padding.Top + trackPos, width, trackSize);
            }
        }

        /// <summary>
        /// Paints the control.
        /// </summary>
        /// <param name="e">Event parameter for drawing.</param>
        /// <param name="rect">Bounds of this control.</param>
        protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
        {
            base.OnPaint(e, rect);

            if (!UIBrush.IsNull(Tracker))
            {
                // The tracker rectangle is relative to this element, so it is shifted by Location
                // to paint in the parent's coordinates.
                Rectangle trackRect = m_trackerRect;
                Point offset = Location;               
                trackRect.Offset(offset.X, Location.Y);

                m_trackerDrawObj.Draw(e, m_trackerBkgnd, trackRect);
            }
        }
        internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
        {
        }
    }
}
