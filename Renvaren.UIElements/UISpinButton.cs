using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Renvaren.Drawing;
using Renvaren.UIElements.Internals;
using Renvaren.UIElements.Themes;

namespace Renvaren.UIElements {
    /// <summary>
    /// UISpinButton is a user interface element that handles user input.
    /// </summary>
    public class UISpinButton : UIButton {
        /// <summary>
        /// Defines default adornment type for element.
        /// </summary>
        public Renvaren.UIElements.AdornmentType DefaultAdornmentType;
        /// <summary>
        /// Right arrow is the starting adornment.
        /// </summary>
        AdornmentType m_adornmentType = AdornmentType.RightArrow;
        /// <summary>
        /// Triangle size in pixels; it is rescaled in ScaleElement.
        /// </summary>
        int m_adornmentSize = 8;

        /// <summary>
        /// Reference into RoundCornerCache for the cached triangle bitmap; 0 means no reference is
        /// held.
        /// </summary>
        short m_triangelIndex;
        System.Windows.Forms.Timer m_timer;
        /// <summary>
        /// Timings in milliseconds: a first repeat after 500, then every 100; after 20 ticks the
        /// step grows by one.
        /// </summary>
        int m_repeatDelay = 500, m_repeatRate = 100, m_repeatIncreaseRate = 20, m_repeatCount = 0, m_increaseRate = 1;

        /// <summary>
        /// Initializes a new instance of the <see cref="UISpinButton"/> class.
        /// </summary>
        public UISpinButton() {
            m_timer = new System.Windows.Forms.Timer();
            // The timer runs only between Start and Stop, that is, while the button is held.
            m_timer.Enabled = false;
            m_timer.Tick += new EventHandler(OnTimerTick);
        }

        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="UISpinButton" /> and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing) {
            if (disposing)  {
                // dispose managed resources
                if (m_timer != null) {
                    m_timer.Dispose();
                    m_timer = null;
                }
            }
            // Releases the cached triangle reference so the shared cache entry can be freed.
            if (m_triangelIndex > 0)
                RoundCornerCache.DelRef(ref m_triangelIndex);
            base.Dispose(disposing);
        }

        /// <summary>
        /// Performs the work of scaling the entire <see cref="Element"/> and any children.
        /// </summary>
        /// <param name="factor">A factor by which to scale the control.</param>
        /// <param name="specified"><see cref="BoundsSpecified"/> object that determines which parts of the control are to be scaled.</param>
        protected override void ScaleElement(SizeF factor, BoundsSpecified specified) {
            if (specified != BoundsSpecified.None) {
                // Scales by width only; for example, size 8 at factor 1.5 becomes 12. The cached
                // bitmap is dropped so it is rebuilt at the new size.
                m_adornmentSize = (int)(m_adornmentSize * factor.Width);
                if (m_triangelIndex > 0)
                    RoundCornerCache.DelRef(ref m_triangelIndex);
            }

            base.ScaleElement(factor, specified);
        }

        /// <summary>
        /// gets or sets AdornmentType value.
        /// </summary>
        [Category("Appearance")]
        public Renvaren.UIElements.AdornmentType AdornmentType {
            get { return m_adornmentType; }
            set {
                if (m_adornmentType != value) {
                    m_adornmentType = value;
                    // The cached triangle has the old shape, so the reference is released and
                    // rebuilt on the next paint.
                    if (m_triangelIndex > 0)
                        RoundCornerCache.DelRef(ref m_triangelIndex);
                    // Text and arrow adornments have different desired sizes.
                    if (AutoSize)
                        ResetAutoSizeValue();
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Determines if the AdornmentType property value needs to be serialized.
        /// </summary>
        /// <returns></returns>
        protected virtual bool ShouldSerializeAdornmentType() {
            // DefaultAdornmentType is a public field, so what is treated as default can differ
            // from the initial RightArrow.
            return m_adornmentType != DefaultAdornmentType;
        }

        /// <summary>
        /// Sets Adornment size (in pixels). Only for AdornmentType triangle.
        /// </summary>
        [Category("Appearance"), DefaultValue(8)]
        public int AdornmentSize {
            get { return m_adornmentSize; }
            set {
                if (m_adornmentSize != value) {
                    // Releases the triangle cached at the old size before the size changes.
                    if (m_triangelIndex > 0)
                        RoundCornerCache.DelRef(ref m_triangelIndex);
                    m_adornmentSize = value;
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Gets or sets number of millisecond before element value will begin to change.
        /// </summary>
        [Category("Behavior"), DefaultValue(500)]
        public int RepeatDelay {
            get { return m_repeatDelay; }
            set {
                if (m_repeatDelay != value) {
                    m_repeatDelay = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the interval at which the Stop button value changes.
        /// </summary>
        [Category("Behavior"), DefaultValue(100)]
        public int RepeatRate {
            get { return m_repeatRate; }
            set {
                if (m_repeatRate != value) {
                    m_repeatRate = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the increase the element value.
        /// </summary>
        [Category("Behavior"), DefaultValue(20)]
        public int RepeatIncreaseRate {
            get { return m_repeatIncreaseRate; }
            set {
                if (m_repeatIncreaseRate != value) {
                    m_repeatIncreaseRate = value;
                }
            }
        }


        /// <summary>
        /// Gets a default size of the element.
        /// </summary>
        protected internal override Size DefaultSize { get { return new Size(23, 23); } }

        /// <summary>
        /// Gets desired size of the element.
        /// </summary>
        public override Size DesiredSize {
            get {
                if (AdornmentType == AdornmentType.Text)
                    return base.DesiredSize;
                // Non-text adornments keep a fixed size and ignore content size.
                return DefaultSize;
            }
        }

        /// <summary>
        /// Method starts the timer.
        /// </summary>
	    public void Start() {
            // Each press starts again at a step of 1.
            m_repeatCount = 0;
            m_increaseRate = 1;
            // The first tick waits for RepeatDelay; OnTimerTick then switches to RepeatRate.
            m_timer.Interval = m_repeatDelay;
            m_timer.Enabled = true;
            // Raises one change at once so a single click changes the value without waiting for
            // the timer.
            OnSpinChanged(new UISpinChangedEventArgs(m_increaseRate));
	    }

        /// <summary>
        /// Method stops the timer.
        /// </summary>
	    public void Stop() {
            m_timer.Enabled = false;
	    }

        /// <summary>
        /// Occurs when the <see cref="UISpinButton"/> changes.
        /// </summary>
        public event UISpinChangedEventHandler SpinChanged;

        /// <summary>
        /// Raises the SpinChanged event.
        /// </summary>
        protected virtual void OnSpinChanged(UISpinChangedEventArgs e) {
            if (SpinChanged != null)
                SpinChanged(this, e);
        }

        private void OnTimerTick(object sender, EventArgs e) {
            m_repeatCount++;
            // The step grows every RepeatIncreaseRate ticks; with defaults, 20 ticks at 100 ms, so
            // the step rises by 1 about every 2 seconds held.
            if (m_repeatCount >= m_repeatIncreaseRate) {
                m_increaseRate++;
                m_repeatCount = 0;
            }
            OnSpinChanged(new UISpinChangedEventArgs(m_increaseRate));
            // Replaces the initial delay with the repeat rate after the first tick.
            m_timer.Interval = m_repeatRate;
        }

        /// <summary>
        /// Paints the <see cref="UISpinButton"/> on the specified display surface.
        /// </summary>
        /// <param name="e">A <see cref="UIPaintEventArgs"/> which provides painting routines.</param>
        /// <param name="rect">A <see cref="Rectangle"/> specifying the area to paint.</param>
        protected override void OnPaint(UIPaintEventArgs e, Rectangle rect) {
            CacheItemType type = CacheItemType.Undefined;
            switch (AdornmentType) {
                case AdornmentType.Text:
                    base.OnPaint(e, rect);
                    return;
                // triangles... 
                case AdornmentType.RightArrow: type = CacheItemType.TriangleRight; goto case AdornmentType.None;
                case AdornmentType.UpArrow: type = CacheItemType.TriangleUp; goto case AdornmentType.None;
                case AdornmentType.LeftArrow: type = CacheItemType.TriangleLeft; goto case AdornmentType.None;
                case AdornmentType.DownArrow: type = CacheItemType.TriangleDown; goto case AdornmentType.None;
                // scaleble texts..
                case AdornmentType.Plus: goto case AdornmentType.Minus;
                case AdornmentType.Minus:
                    // Plus and Minus draw a scalable character and use the same pressed offset as
                    // the base button.
                    if (IsPressed) {
                        rect.X += PressedContentOffset;
                        rect.Y += PressedContentOffset;
                    }
                    this.OnDrawImageAndText(e, rect, (AdornmentType == AdornmentType.Plus) ? "+" : "-", ImageToDraw);
                    return;
                default:
                case AdornmentType.None:
                    // image triangle
                    if (type != CacheItemType.Undefined) {
                        // Colour priority: disabled text colour first, then pressed text colour,
                        // then the normal foreground colour.
                        Color c = (!Enabled) ? DisabledText.ForeColor : ((IsPressed) ? PressedText.ForeColor : ForeColor);
                        Image img = TriangleImage(type, c, m_adornmentSize);
                        Size sz = rect.Size;
                        // The triangle is skipped when it has no width or does not fit the content
                        // area, so it is never clipped.
                        if (img != null && img.Width > 0 && img.Width <= sz.Width && img.Height <= sz.Height) {
                            // Centres the image; for example, a 23-wide area with an 8-wide image
                            // gives x = Left + 7.
                            int x = rect.Left + (sz.Width - img.Width) / 2;
                            int y = rect.Top + (sz.Height - img.Height) / 2;

                            GraphicsEx.DrawImageEx(e.Graphics, img, x, y);
                        }
                    }
                    break;
            }
        }

        private Bitmap TriangleImage(CacheItemType type, Color triangelColor, int width) {
            // Takes a cache reference on first use; a reference that no longer matches the size,
            // colour or type is released and replaced.
            if (m_triangelIndex == 0)
                m_triangelIndex = RoundCornerCache.TriangleAddRef(width, triangelColor, type);
            else if (!RoundCornerCache.IsValidTriangle(m_triangelIndex, width, triangelColor, type)) {
                RoundCornerCache.DelRef(ref m_triangelIndex);
                m_triangelIndex = RoundCornerCache.TriangleAddRef(width, triangelColor, type);
            }
            // A non-positive index means the cache returned nothing, and no image is drawn.
            return (m_triangelIndex > 0) ? ((BitmapItem)RoundCornerCache.Get(m_triangelIndex)).TriangleBmp : null;
        }

        /// <inheritdoc />
		protected internal override void OnMouseDown(UIMouseEventArgs e) {
            // Starts repeating before the base handler runs so the first change fires on press.
            Start();
			base.OnMouseDown(e);
		}

        /// <inheritdoc />
		protected internal override void OnMouseUp(UIMouseEventArgs e) {
            // Stops the timer first so no tick can fire after the release.
            Stop();
			base.OnMouseUp(e);
		}

        /// <inheritdoc />
		internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style) {
			// ---- preset default properties for the button ----
			p.SetButtonApparence(style.Colors, 1);
			TextAlignment = Renvaren.Drawing.Alignment.Default;
			// ----- end ----
		}
    }
}
