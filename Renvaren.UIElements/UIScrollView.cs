using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using Renvaren.UIElements.Controls;
using Renvaren.Drawing;
using Renvaren.Drawing.VectorRendering;
using Renvaren.UIElements.Internals;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Holds a large content area.
	/// </summary>
	[Designer(typeof(Renvaren.UIElements.Design.UIScrollViewDesigner), typeof(IDesigner))]
	public class UIScrollView : UIControl
	{
		#region Construction and clean up
		/// <summary>
		/// Constructor
		/// </summary>
		public UIScrollView()
		{
			// X = -1 cannot match a valid scroll position, so the first ScrollDC after
			// construction sees a difference from the last drawn position.
			m_lastDrawPosition.X = -1;
			SetFlags(ElementInternalFlags.ClipContent, true);
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="src">Source UIScrollView object.</param>
		public UIScrollView(UIScrollView src)
		{
			Copy(src);
			if (src != null)
			{
				UIScrollView UIScrollView_src = (UIScrollView)src;
				m_touchScrollSensitivity = UIScrollView_src.m_touchScrollSensitivity;
				m_touchScrollDirection = UIScrollView_src.m_touchScrollDirection;
				m_scrollPosition = UIScrollView_src.m_scrollPosition;
				m_touchScrollFriction = UIScrollView_src.m_touchScrollFriction;
				m_scrollViewFlags = UIScrollView_src.m_scrollViewFlags;
				m_viewOrigin = UIScrollView_src.m_viewOrigin;
				m_snapMode = UIScrollView_src.m_snapMode;
				m_gridSize = UIScrollView_src.m_gridSize;
				m_documentSize = UIScrollView_src.m_documentSize;
				m_docMinSize = UIScrollView_src.m_docMinSize;
				// Indicator state depends on this instance's own layout and must be worked out
				// again, so these flags are not copied.
				m_scrollViewFlags &= ~(ScrollViewFlags.DrawScrollers | ScrollViewFlags.HasScrollers); // never copy DrawScrollers and HasScrollers flags
			}
		}

		/// <summary>
		/// Cleans up internal UIElements.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (m_autoScrolling != null)
				{
					// The handler is detached before disposal so a late ScrollFinished cannot call
					// StopScroll on a disposed view.
					m_autoScrolling.ScrollFinished -= new EventHandler(OnScrollFinished);
					m_autoScrolling.Dispose();
					m_autoScrolling = null;
					m_scrollHelper = null;
					SetFlags(ElementInternalFlags.IsScrolling, false);
				}
				CloseScrollHelper();
				if (m_horizontalScroller != null)
					m_horizontalScroller.Dispose();
				if (m_verticalScroller != null)
					m_verticalScroller.Dispose();
				if (m_autoHideTimer != null)
					m_autoHideTimer.Dispose();
			}
			m_autoScrolling = null;
			m_horizontalScroller = null;
			m_verticalScroller = null;
			m_autoHideTimer = null;
			base.Dispose(disposing);
		}
		#endregion

		#region Style settings
		/// <summary>
		/// Called when UIElement.ScaleElement has been invoked.
		/// </summary>
		/// <param name="factor">Factor specifying the magnitude of the scaling.</param>
		/// <param name="specified">Boundaries that are specified (cannot be null).</param>
		protected override void ScaleElement(SizeF factor, BoundsSpecified specified)
		{
			// Sensitivity is scaled only by the width factor; the document minimum size is scaled
			// separately per axis.
			m_touchScrollSensitivity = (int)(m_touchScrollSensitivity * factor.Width);
			DocumentMinSize = new Size((int)(m_docMinSize.Width * factor.Width), (int)(m_docMinSize.Height * factor.Height));
			base.ScaleElement(factor, specified);
		}

		/// <summary>
		/// Gets or sets the way how the content behaves at document edges.
		/// </summary>
		/// <value>Zero to disable bounce on any side, BounceMode values to enable bounce on specific side</value>
		[Category("Scrollbars"),
		DescriptionAttribute("Specifies the bounce mode on document edges.")]
		public BounceMode BounceMode
		{
			get { return m_bounceMode; }
			set { m_bounceMode = value; }
		}

		/// <summary>
		/// Indicates whether the BounceMode property should be persisted.
		/// </summary>
		/// <returns>True if the value of the BounceMode property is not its default value; otherwise, false</returns>
		protected virtual bool ShouldSerializeBounceMode()
		{
			return BounceMode != BounceMode.BothSides;
		}
        
		/// <summary>
		/// Resets the BounceMode property to its default value.
		/// </summary>
		public virtual void ResetBounceMode()
		{
			BounceMode = BounceMode.BothSides;
		}

		/// <summary>
		/// Indicates whether content is currently scrolling.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public bool IsScrolling
		{
			get { return HasFlags(ElementInternalFlags.IsScrolling); }
		}

		/// <summary>
		/// Indicates whether content is currently in transition.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		protected bool IsAnimating
		{
			get { return HasFlags(ElementInternalFlags.IsAnimating);}
		}
       
		/// <summary>
		/// Gets or sets the current scroll position. 
		/// Scroll position defines the offset from the document origin and not from ViewOrigin.
		/// </summary>
		/// <value>The current scroll position.</value>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public Point ScrollPosition
		{
			get { return m_scrollPosition; }
			set
			{
				StopScroll();
				SetScrollPosition(value, ScrollType.None);
			}
		}

		/// <summary>
		/// Enable/Disable touch scroll.
		/// </summary>
		[Description("Enable/Disable touch scroll."),
		Category("Scrollbars")]
		public bool EnableScroll
		{
			// Touch scrolling is refused while spinning mode is on, even when EnableScroll is set.
			get { return ((m_scrollViewFlags & (ScrollViewFlags.EnableScroll | ScrollViewFlags.SpinningMode)) == ScrollViewFlags.EnableScroll) && IsEnabledVisible; }
			set { SetFlags(ScrollViewFlags.EnableScroll, value); }
		}

		/// <summary>
		/// Indicates in which direction content can scroll.
		/// </summary>
		protected internal ScrollDirection TouchScrollDirection
		{
			get { return m_touchScrollDirection; }
			set
			{
				if (m_touchScrollDirection != value)
				{
					StopScroll();
					m_touchScrollDirection = value;
					OnScrollPropertyChanged();
					UpdateScrollIndicators();
				}
			}
		}
        
		/// <summary>
		/// Gets the size of document. 
		/// </summary>
		/// <value>The document size. If not set, document size equals the element size. </value>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public Size DocumentSize
		{
			get { return m_documentSize; }
		}


		/// <summary>
		/// Gets the point where content should start painting from.
		/// </summary>
		/// <value>The view origin. If not set, content starts painting from the upper left corner.</value>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public Point ViewOrigin
		{
			get { return m_viewOrigin; }
		}
        
		/// <summary>
		/// gets the size of unit which page is scrolling by
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Size GridSize
		{
			get { return m_gridSize; }
		}
        
		/// <summary>
		/// Specifies the minimum size of document. UIScrollView component doesn't allow to set DocumentSize to a size smaller then DocumentMinSize.
		/// </summary>
		[Description("Get or set the smallest size of content area."), 
		Category("Layout")]
		public Size DocumentMinSize
		{
			get { return m_docMinSize; }
			set
			{
				if (m_docMinSize != value)
				{
					m_docMinSize = value;
					// The document is grown only when it falls below the new minimum; raising the
					// minimum never shrinks the document.
					if (m_documentSize.Width != m_docMinSize.Width || m_documentSize.Height != m_docMinSize.Height)
						OnDocumentMinSizeChanged();
				}
			}
		}
        
		/// <summary>
		/// Called when DocumentSize of scroll view has changed automaticaly (not intentionally).
		/// </summary>
		protected virtual void OnDocumentMinSizeChanged()
		{
			Size docSize = m_documentSize;
			if (docSize.Width < m_docMinSize.Width)
				docSize.Width = m_docMinSize.Width;
			if (docSize.Height < m_docMinSize.Height)
				docSize.Height = m_docMinSize.Height;
			if (docSize != m_documentSize)
				SetDocument(docSize);
		}

		/// <summary>
		/// Specifies the behavior of scrollbar.
		/// </summary>
		/// <remarks>The value set by this property indicate whether scrolling stopping at element boundaries or by defined units (smooth or page view).</remarks>
		/// <value>ScrollSnapMode.None stopes scrolling at element boundaries, ScrollSnapMode.SnapToGrid lets scroll smoothly, ScrollSnapMode.SnapToPage displays page indicator instead.</value>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public ScrollSnapMode SnapMode
		{
			get { return m_snapMode; }
			set
			{
				if (m_snapMode != value)
				{
					StopScroll();
					m_snapMode = value;
					OnScrollPropertyChanged();
				}
			}
		}

		/// <summary>
		/// Specifies the physical friction that influences the speed of scrolling.
		/// </summary>
		[Category("Scrollbars"),
		DescriptionAttribute("Specifies the physical friction that influences the speed of scrolling.")]
		public int TouchScrollFriction
		{
			get { return m_touchScrollFriction; }
			set {
				// Zero is rejected as well as negative values; unlike sensitivity, friction must
				// be strictly positive.
				if (value <= 0) throw new ArgumentException("Value must be a positive number.");
				if (m_touchScrollFriction != value)
					m_touchScrollFriction = value;
			}
		}

		/// <summary>
		/// UI Parametric value that defines the ability of the UIElement component to recognize pen up/down gestures as mouse gestures .
		/// </summary>
		[Description("Parametric value for touch scroll."),
		Category("Scrollbars")]
		public int TouchScrollSensitivity
		{
			get { return m_touchScrollSensitivity; }
			set
			{
				if (value < 0)
					throw new ArgumentException("Value must be a positive number.");
				m_touchScrollSensitivity = value;
			}
		}

		/// <summary>
		/// Panorama view is a special image mode in which image is scrolling in a different speed than content.
		/// </summary>
		/// <value>No parameter.</value>
		[Category("Appearance"), Description("Panorama view is a special image mode in which image is scrolling in a different speed than content.")]
		public bool PanoramaView
		{
			get { return (m_scrollViewFlags & ScrollViewFlags.PanoramaView) == ScrollViewFlags.PanoramaView; }
			set
			{
				UIBrush backgroundBrush = null; 
				if (value)
				{
					backgroundBrush = m_baseAppearance.GetBackground(ElementState.Normal);
					if (backgroundBrush == null || backgroundBrush.Image == null)
						throw new ArgumentException("Background.Image must be defined for PanoramaView.");
				}

				// The image layout is forced to None only when panorama is switched on, because
				// the panorama code positions the image itself.
				if (SetFlags(ScrollViewFlags.PanoramaView, value))
				{
					if (value)
						backgroundBrush.ImageLayout = ImageLayout.None;
					Invalidate();
				}
			}
		}
		#endregion

		#region Miscellaneous
		/// <summary>
		/// Sets the size of inner document.
		/// </summary>
		/// <param name="rows">Amount of rows that defines vertical doc. size as: rows * rowHeight.</param>
		/// <param name="cols">Amount of columns that defines horizontal doc. size as: cols * colWidth.</param>
		/// <param name="rowHeight">Specifies the height of single unit in scroll grid (vertical).</param>
		/// <param name="colWidth">Specifies the width of single unit in scroll grid (horizontal).</param>
		/// <param name="viewOrigin">Specifies the origin of document. (where content starts painting from)</param>
		/// <returns>True if documents size has been properly set, False otherwise.</returns>
		protected bool SetDocument(int rows, int cols, int rowHeight, int colWidth, Point viewOrigin)
		{
			m_viewOrigin = viewOrigin;
			return SetDocument(rows, cols, rowHeight, colWidth);
		}

		/// <summary>
		/// Sets the size of inner document.
		/// </summary>
		/// <param name="rows">Amount of rows that defines vertical doc. size as: rows * RowHeight.</param>
		/// <param name="cols">Amount of columns that defines horizontal doc. size as: cols * ColumnWidth.</param>
		/// <returns>True if documents size has been properly set, False otherwise.</returns>
		protected bool SetDocument(int rows, int cols)
		{
			return SetDocument(rows, cols, m_gridSize.Height, m_gridSize.Width);
		}

		/// <summary>
		/// Sets the size of inner document.
		/// </summary>
		/// <param name="docSize">Specifies the size of document as a single unit. (document's size equals docSize)</param>
		/// <returns>True if documents size has been properly set, False otherwise.</returns>
		protected internal bool SetDocument(Size docSize)
		{
			// A plain size is stored as a 1x1 grid, so grid snapping on such a document works at
			// single-pixel steps.
			return SetDocument(docSize.Height, docSize.Width, 1, 1);
		}

		/// <summary>
		/// Checks if element is visibile and updates autoscroll objects
		/// </summary>
		/// <param name="e">Event parameters</param>
		protected internal override void OnVisibleChanged(EventArgs e)
		{
			if (!IsEnabledVisible && !TouchScrollHelper.NoActiveScrollers)
				StopScroll();
			base.OnVisibleChanged(e);
		}

		/// <summary>
		/// Sets the Visible property of scrollers to false and resets flags.
		/// </summary>
		internal void ResetScrollers()
		{
			if (m_horizontalScroller != null)
			{
				m_horizontalScroller.Visible = false;
				m_horizontalScroller.SetFlags(ElementInternalFlags.RecalculateBounds, true);
			}
			if (m_verticalScroller != null)
			{
				m_verticalScroller.Visible = false;
				m_verticalScroller.SetFlags(ElementInternalFlags.RecalculateBounds, true);
			}
			SetFlags(ScrollViewFlags.HasScrollers, false);
			CloseScrollHelper();
		}
		#endregion

		#region Layout and rendering
		internal void CorrectDocumentHeight(int docHeight)
		{
			if (docHeight < m_docMinSize.Height)
				docHeight = m_docMinSize.Height;

			// bSetDocumentLocked stops a document size change that is already under way from being
			// re-entered through UpdateScrollIndicators.
			if (docHeight != m_documentSize.Height && !bSetDocumentLocked)
			{
				bSetDocumentLocked = true;
				m_documentSize.Height = docHeight;
				UpdateScrollIndicators();
				bSetDocumentLocked = false;
			}
		}
		/// <summary>
		/// Sets the size of inner document.
		/// </summary>
		/// <param name="rows">Amount of rows that defines vertical doc. size as: rows * rowHeight</param>
		/// <param name="cols">Amount of columns that defines horizontal doc. size as: cols * colWidth</param>
		/// <param name="rowHeight">Specifies the height of single unit in scroll grid (vertical)</param>
		/// <param name="colWidth">Specifies the width of single unit in scroll grid (horizontal)</param>
		/// <returns>True if documents size has been properly set, False otherwise</returns>
		internal bool SetDocument(int rows, int cols, int rowHeight, int colWidth)
		{
			if (colWidth <= 0) throw new ArgumentException("Column width must be a positive number.");
			if (rowHeight <= 0) throw new ArgumentException("Row height must be a positive number.");

			// Example: 10 rows of 40 and 3 columns of 100 give a 300x400 document, enlarged to
			// DocumentMinSize where that is bigger.
			Size docSize = new Size(cols * colWidth, rows * rowHeight);
			if (docSize.Width < m_docMinSize.Width)
				docSize.Width = m_docMinSize.Width;
			if (docSize.Height < m_docMinSize.Height)
				docSize.Height = m_docMinSize.Height;

			// Returns false without changes when the size (after applying the minimum) and the
			// grid are both unchanged.
			if (docSize == m_documentSize && m_gridSize.Width == colWidth && m_gridSize.Height == rowHeight)
				return false;

			// A nested call during an update only reports true and changes nothing. Indicators are
			// reset and scrolling stopped before the sizes change, and the position is revalidated
			// against the new bounds.
			if (!bSetDocumentLocked)
			{
				bSetDocumentLocked = true;
				ResetScrollers();
				StopScroll();

				m_gridSize.Width = colWidth;
				m_gridSize.Height = rowHeight;
				m_documentSize = docSize;
				OnScrollPropertyChanged();
				m_scrollPosition = ValidateScrollPosition(m_scrollPosition);
				UpdateScrollIndicators();
				bSetDocumentLocked = false;
			}
			return true;
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public bool SpinningStarted
		{
			get { return ((m_scrollViewFlags & ScrollViewFlags.SpinningMode) != 0); }
		}

		public void StartSpinning()
		{
			if ((m_scrollViewFlags & ScrollViewFlags.SpinningMode) == 0)
			{
				m_scrollViewFlags |= ScrollViewFlags.SpinningMode;
				Invalidate();
			}
		}

		public void StopSpinning()
		{
			if ((m_scrollViewFlags & ScrollViewFlags.SpinningMode) != 0)
			{
				m_scrollViewFlags &= ~ScrollViewFlags.SpinningMode;
				Invalidate();
			}
		}

		internal virtual bool CanScrollInLoop()
		{
			return (m_scrollViewFlags & ScrollViewFlags.LoopScrollEnabled) == ScrollViewFlags.LoopScrollEnabled;
		}
		internal void EnableScrollInLoop(bool enable)
		{
			if (SetFlags(ScrollViewFlags.LoopScrollEnabled, enable))
			{
				Invalidate();
			}
		}
		internal void ValidateLoopScroll()
		{
			if (CanScrollInLoop())
			{
                
				// An axis that cannot scroll is pinned to 0. A negative position is wrapped by
				// adding one document length, so the negative case only handles overshoot of less
				// than one document. Example: Y = -30 with height 500 becomes 470.
				if ((TouchScrollDirection & ScrollDirection.Vertical) != ScrollDirection.Vertical)
					m_scrollPosition.Y = 0;
				else if (m_scrollPosition.Y < 0)
					m_scrollPosition.Y = m_scrollPosition.Y + m_documentSize.Height;
				else if (m_scrollPosition.Y >= m_documentSize.Height && m_documentSize.Height > 0)
					m_scrollPosition.Y = m_scrollPosition.Y % m_documentSize.Height;

				if ((TouchScrollDirection & ScrollDirection.Horizontal) != ScrollDirection.Horizontal)
					m_scrollPosition.X = 0;
				else if (m_scrollPosition.X < 0)
					m_scrollPosition.X = m_scrollPosition.X + m_documentSize.Width;
				else if (m_scrollPosition.X >= m_documentSize.Width && m_documentSize.Width > 0)
					m_scrollPosition.X = m_scrollPosition.X % m_documentSize.Width;
			}
		}
		internal virtual Point ValidateScrollPosition(Point scrollPosition)
		{
			// Looped scrolling has no bounds to clamp to; ValidateLoopScroll wraps the position
			// instead.
			if (!CanScrollInLoop())
			{
				Size contentSize = ContentRectangle.Size;

				// validate y coordinate
				if ((TouchScrollDirection & ScrollDirection.Vertical) != ScrollDirection.Vertical || scrollPosition.Y < 0)
					scrollPosition.Y = 0;
				else
				{
					// The view origin takes up visible space, so the usable height is reduced by
					// it before computing the largest scroll offset.
					contentSize.Height -= m_viewOrigin.Y;
					int max = m_documentSize.Height - contentSize.Height;
					// When the document is no taller than the view, max becomes zero instead
					// of negative.
					if (max < 0)
						max = 0;

					if (m_snapMode == ScrollSnapMode.SnapToGrid)
					{
						int gridSize = m_gridSize.Height;
						max = (max + gridSize - 1) / gridSize;
						max *= gridSize;
					}

					if (scrollPosition.Y > max)
						scrollPosition.Y = max;
				}

				// validate x coordinate
				if ((TouchScrollDirection & ScrollDirection.Horizontal) != ScrollDirection.Horizontal || scrollPosition.X < 0)
					scrollPosition.X = 0;
				else
				{
					contentSize.Width -= m_viewOrigin.X;
					int max = m_documentSize.Width - contentSize.Width;
					if (max < 0)
						max = 0;

					if (m_snapMode == ScrollSnapMode.SnapToGrid)
					{
						int gridSize = m_gridSize.Width;
						max = (max + gridSize - 1) / gridSize;
						max *= gridSize;
					}

					if (scrollPosition.X > max)
						scrollPosition.X = max;
				}
			}
			return scrollPosition;
		}

		/// <summary>
		/// Draws UI element on the screen.
		/// </summary>
		/// <param name="e">Event parameters.</param>
		/// <param name="pos">Specifies the position of element in device context relative to DC origin.</param>
		internal override void DrawElement(UIPaintEventArgs e, System.Drawing.Point pos)
		{
			lock(m_lockDraw)
			{
				base.DrawElement(e, pos);
				if (HasFlags(ScrollViewFlags.DrawScrollers | ScrollViewFlags.HasScrollers))
					DrawScrollers(e, pos);
				if (SpinningStarted)
				{
					Rectangle bounds = e.Clip.Rectangle;
					bounds.Intersect(Bounds);
					// While spinning, the visible part of the element is dimmed with half alpha.
					ElementContainer.ApplyAlpha(e.Graphics, bounds, 128);
				}
				m_lastDrawPosition = m_scrollPosition;
			}
		}

		/// <summary>
		/// Draws horizontal and/or vertical scroller
		/// </summary>
		/// <param name="e">Event arguments</param>
		/// <param name="pos">Draw location</param>
		private void DrawScrollers(UIPaintEventArgs e, Point pos)
		{
			if (HasFlags(ScrollViewFlags.HasScrollers))
			{
				if (HasHorizontalScroller)
				{
					Rectangle rect = m_horizontalScroller.Bounds;
					rect.Offset(pos.X, pos.Y);
					// After RestoreBackground has cleared the indicator areas, the indicators must
					// be redrawn even if they lie outside the current clip.
					if (m_backgroundWasRestored || e.Clip.Rectangle.IntersectsWith(rect))
						m_horizontalScroller.DrawElement(e, rect.Location);
				}
				if (HasVerticalScroller)
				{
					Rectangle rect = m_verticalScroller.Bounds;
					rect.Offset(pos.X, pos.Y);
					if (m_backgroundWasRestored || e.Clip.Rectangle.IntersectsWith(rect))
						m_verticalScroller.DrawElement(e, rect.Location);
				}
			}
			// The restore flag only applies to the next indicator draw and is reset here.
			m_backgroundWasRestored = false;
		}
		
		/// <summary>
		/// Fills background rectangle
		/// </summary>
		/// <param name="e">Event arguments</param>
		/// <param name="p">Paint relative offset</param>
		protected internal override void OnPaintBackground(UIPaintEventArgs e, Point p)
		{
			if (m_actualDrawObjects.HasFiil)
			{
				if (PanoramaView)
				{
					UIBrush backgroundBrush = m_actualDrawObjects.FillBrush; 
					UIBrush image = backgroundBrush;
					if (backgroundBrush != null && image.Image != null)
					{
						// The panorama offset starts at the origin instead of the paint offset, so
						// an axis with no scroll shows the image from its top-left corner.
						p = Point.Empty;

						//horizontal scrolling
						if (m_scrollPosition.X > 0)
						{
							Rectangle bounds = Bounds;
							int width = bounds.Width;

							// Units of view area
							double observableViewPort = image.Image.Width - width;
							double observableInContent = m_documentSize.Width - width;

							if (observableViewPort > 0 && observableInContent > 0)
							{
								// Which part (value 1) of available space (observableViewPort)
								p.X = (int)(m_scrollPosition.X * (observableViewPort / observableInContent));

								if (p.X > observableViewPort)
									p.X = (int)observableViewPort;
							}
						}

						//vertical scrolling
						if (m_scrollPosition.Y > 0)
						{
							int height = Bounds.Height;
							// Units of view area
							double observableViewPort = image.Image.Height - height;
							double observableInContent = m_documentSize.Height - height;
                        
							if (observableViewPort > 0 && observableInContent > 0)
							{
								// Which part (value 1) of available space (observableViewPort)
								p.Y = (int)(m_scrollPosition.Y * (observableViewPort / observableInContent));

								if (p.Y > observableViewPort)
									p.Y = (int)observableViewPort;
							}
						}
						m_actualDrawObjects.m_flags |= Internals.DrawObjects.Flags.PaintOnContainer;
					}
				}
				m_actualDrawObjects.FillRectangle(e, Bounds, p, true);
			}
		}

		/// <summary>
		/// Called when element size has changed.
		/// </summary>
		/// <param name="newCtrlSize">Total sizeof element [Width, Height].</param>
		protected override void OnResize(Size newCtrlSize)
		{
			// Any helper is closed because its cached rectangles would be stale after a resize; it
			// is recreated without refresh only if one existed before.
			bool bHasScrollHelper = (m_scrollHelper != null);
			CloseScrollHelper();
			base.OnResize(newCtrlSize);
			Point p = ValidateScrollPosition(m_scrollPosition);
			if (p != m_scrollPosition)
				SetScrollPosition(p, false);
			if (HasVerticalScroller)
				m_verticalScroller.SetPosition(this, false);
			if (HasHorizontalScroller)
				m_horizontalScroller.SetPosition(this, false);
			if (bHasScrollHelper)
				GetScrollHelper(false);
			UpdateScrollIndicators();
		}

		/// <summary>
		/// UIScrollView calls this method to notify that element's layout has been changed.
		/// </summary>
		/// <param name="arg">EventArgs.</param>
		protected override void OnLayoutChanged(EventArgs arg)
		{
			ResetScrollers();
			base.OnLayoutChanged(arg);
			UpdateScrollIndicators();
		}

		/// <summary>
		/// Required for scroll view to work in auto sized panel.
		/// </summary>
		/// <param name="gx">The System.Drawing.Graphics to use for painting.</param>
		/// <param name="availableSize">The available size that parent can give to the child.</param>
		/// <returns>The desired size for scroll view.</returns>
		protected internal override System.Drawing.Size Measure(System.Drawing.Graphics gx, System.Drawing.Size availableSize)
		{
			return CorrectMeasure(m_documentSize);
		}
		#endregion

		#region Touch scroll
		internal bool Moved()
		{
			return m_lastDrawPosition.X != m_scrollPosition.X || m_lastDrawPosition.Y != m_scrollPosition.Y;
		}

		/// <summary>
		/// Occurs when touch scroll has started, continues or finished on element.
		/// </summary>
		public event UIScrollEventHandler TouchScroll
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { m_TouchScroll += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { m_TouchScroll -= value; }
		}

		/// <summary>
		/// Raises the TouchScroll event.
		/// </summary>
		/// <param name="e">Event arguments.</param>
		protected internal virtual void OnTouchScroll(UIScrollEventArgs e)
		{
			if (HasFlags(ElementInternalFlags.StyleInitialized))
			{
				if (m_TouchScroll != null)
					m_TouchScroll(this, e);

				// When auto-hide is on, the indicators are re-evaluated each time the helper
				// starts or stops scrolling on an axis. An immediate container update is forced
				// only during Scroll, not at Start.
				if (e.Type == ScrollType.Start || e.Type == ScrollType.Scroll)
					if (AutoHideScrollers && m_scrollBars != ScrollBars.None && m_autoScrolling != null)
						if (HasVerticalScroller != m_autoScrolling.IsScrollingVertically || HasHorizontalScroller != m_autoScrolling.IsScrollingHorizontally)
							if (UpdateScrollIndicators() && e.Type != ScrollType.Start)
								ElementContainer.Update();
				if (e.Type == ScrollType.Start)
				{
					GetScrollHelper(true);
					SetFlags(ElementInternalFlags.IsScrolling, true);
				}
				if (e.Type == ScrollType.End)
					SetFlags(ElementInternalFlags.IsScrolling, false);
				// The screen is shifted only when the position actually differs from the last
				// drawn one; the helper is closed after that final shift at End.
				if (m_lastDrawPosition.X != m_scrollPosition.X || m_lastDrawPosition.Y != m_scrollPosition.Y)
					ScrollDC();
				if (e.Type == ScrollType.End)
					CloseScrollHelper();
			}
		}

		protected virtual void OnScrollPropertyChanged()
		{
			// A direction of 0 pins both axes. A vertical-only direction pins X, a horizontal-only
			// one pins Y, and a negative position on a free axis is clamped to 0.
			if (m_touchScrollDirection == 0)
			{
				m_scrollPosition.X = m_scrollPosition.Y = 0;
			}
			else if (m_touchScrollDirection == ScrollDirection.Vertical)
			{
				m_scrollPosition.X = 0;
			}
			else if (m_scrollPosition.X < 0)
			{
				m_scrollPosition.X = 0;
			}

			if (m_touchScrollDirection == ScrollDirection.Horizontal)
			{
				m_scrollPosition.Y = 0;
			}
			else if (m_scrollPosition.Y < 0)
			{
				m_scrollPosition.Y = 0;
			}
		}
		/// <summary>
		/// Stops touch scroll.
		/// </summary>
		public virtual void StopScroll()
		{
			if (m_autoScrolling != null)
			{
				m_autoScrolling.ScrollFinished -= new EventHandler(OnScrollFinished);
				// Closing without finishing leaves the content where it is instead of settling it
				// to a snapped or bounced position.
				m_autoScrolling.Close(false);
				m_autoScrolling.Dispose();
				m_autoScrolling = null;
				if (AutoHideScrollers)
					StartAutohideScrollerTimer();
			}
			m_scrollHelper = null;
			SetFlags(ElementInternalFlags.IsScrolling, false);
		}

		/// <summary>
		/// Called when touch scroll direction has been changed.
		/// </summary>
		internal void OnTouchScrollDirectionChanged()
		{
			if (m_autoScrolling != null && UpdateScrollIndicators())
			{
				if (m_scrollHelper != null)
					m_scrollHelper.UpdateBackBuffer();
				else
					ElementContainer.Update();
			}
		}
		/// <summary>
		/// Called by TouchScrollHelper object after finishing its operations.
		/// </summary>
		/// <param name="sender">Event source.</param>
		/// <param name="e">Event arguments.</param>
		private void OnScrollFinished(object sender, EventArgs e)
		{
			StopScroll();
			if (AutoHideScrollers)
				StartAutohideScrollerTimer();
		}
        
		internal void AddScrollOffset(ref Rectangle r)
		{
			Point p = m_scrollPosition;
			if (m_documentSize.Width > 0)
			{
				if (p.X < 0)
				{
					// Adding 20 document lengths turns a negative offset non-negative before the
					// modulo, because C# % keeps the sign of the dividend. Example: X = -30, width
					// 500 gives -30 + 10000 = 9970, and 9970 % 500 = 470. Offsets below -20 widths
					// stay negative.
					p.X += 20 * m_documentSize.Width;
				}
				p.X %= m_documentSize.Width;
			}
			if (m_documentSize.Height > 0)
			{
				if (p.Y < 0)
				{
					p.Y += 20 * m_documentSize.Height;
				}
				p.Y %= m_documentSize.Height;
			}
			r.Offset(m_viewOrigin.X - p.X, m_viewOrigin.Y - p.Y);
		}

		internal Point AddScrollOffset(Point point)
		{
			Point p = m_scrollPosition;
            
			Point cl = ContentLocation;
            
			if (m_documentSize.Width > 0)
			{
				if (p.X < 0)
				{
					p.X += 20 * m_documentSize.Width;
				}
				p.X %= m_documentSize.Width;
			}
			if (m_documentSize.Height > 0)
			{
				if (p.Y < 0)
				{
					p.Y += 20 * m_documentSize.Height;
				}
				p.Y %= m_documentSize.Height;
			}

			// This inverts AddScrollOffset(ref Rectangle): it maps a point from view coordinates
			// back into document coordinates, also removing the content location.
			point.X += -m_viewOrigin.X + p.X - cl.X;
			point.Y += -m_viewOrigin.Y + p.Y - cl.Y;
			return point;
		}

		internal override void TransformToContainer(ref Point point)
		{
			base.TransformToContainer(ref point);
			point.X += m_viewOrigin.X - m_scrollPosition.X;
			point.Y += m_viewOrigin.Y - m_scrollPosition.Y;
		}
		internal override void TransformFromContainer(ref Point point)
		{
			base.TransformFromContainer(ref point);
			point.X -= m_viewOrigin.X - m_scrollPosition.X;
			point.Y -= m_viewOrigin.Y - m_scrollPosition.Y;
		}
        
		/// <summary>
		/// Checks if gesture currently supported by component.
		/// </summary>
		internal bool GestureEnabled(GestureDirection gesture)
		{
			if (EnableScroll && m_touchScrollDirection != 0)
			{
				Size contentSize = ContentRectangle.Size;
				Size docSize = DocumentSize;
				if ((gesture & GestureDirection.VerticalTouch) != 0)
				{
					// check vertical gesture
					if (contentSize.Height < docSize.Height) return true;
					else if ((m_bounceMode & BounceMode.AlwaysVertical) != 0 && (m_touchScrollDirection & ScrollDirection.Vertical) != 0) return true;
				}
				if ((gesture & GestureDirection.HorizontalTouch) != 0)
				{
					// check horizontal gesture
					if (contentSize.Width < docSize.Width) return true;
					else if ((m_bounceMode & BounceMode.AlwaysHorizontal) != 0 && (m_touchScrollDirection & ScrollDirection.Horizontal) != 0) return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Called when mouse button was pressed down.
		/// </summary>
		/// <param name="e">Event parameters.</param>
		protected internal override void OnMouseDown(UIMouseEventArgs e)
		{
			// Touching while a scroll is running cancels the click, so stopping a fling does not
			// also activate the item under the finger.
			if (m_autoScrolling != null)
				e.ClickCanceled = true;
			base.OnMouseDown(e);
		}
		/// <summary>
		/// Called when mouse gesture was recognized.
		/// </summary>
		/// <param name="e">Event parameters.</param>
		/// <param name="gesture">Gesture which has caused this event.</param>
		protected internal override void OnMouseGestureStarted(UIMouseEventArgs e, GestureDirection gesture)
		{
			// A pending layout update is applied first so the content rectangle and document size
			// are current when the gesture begins.
			if (HasFlags(ElementInternalFlags.LayoutUpdated))
			{
				SetFlags(ElementInternalFlags.LayoutUpdated, false);
				DoLayoutUpdate();
			}
			// A gesture is only taken up when it began inside the content rectangle; a gesture
			// that began on the border or padding is not handled here.
			if (ContentRectangle.Contains(e.MouseDownLocation))
			{
				Capture = true;
				if (m_autoScrolling != null)
					m_autoScrolling.OnContinueScroll(e, gesture);
				else
				{
					m_autoScrolling = new TouchScrollHelper(this, TouchScrollDirection, m_touchScrollFriction);
					m_autoScrolling.ScrollFinished += new EventHandler(OnScrollFinished);
					m_autoScrolling.OnGestureStarted(e, gesture);
				}
			}
		}
		/// <summary>
		/// Called when mouse has moved over UIElement.
		/// </summary>
		/// <param name="e">Event parameters.</param>
		protected internal override void OnMouseMove(UIMouseEventArgs e)
		{
			if (m_autoScrolling != null)
				m_autoScrolling.OnMouseMove(e);
			base.OnMouseMove(e);
		}
		/// <summary>
		/// Called when mouse button was released.
		/// </summary>
		/// <param name="e">Event parameters.</param>
		protected internal override void OnMouseUp(UIMouseEventArgs e)
		{
			Capture = false;
			if (m_autoScrolling != null)
				m_autoScrolling.OnMouseUp(e);
			base.OnMouseUp(e);
		}
        
		/// <summary>
		/// Scrolls to show the specified rectangle of the scrolled content area.
		/// </summary>
		public bool EnsureVisible(Rectangle r)
		{
			Point ptScrollPos = ScrollPosition;
			Size szContentSize = ContentSize;
			// Each axis moves only as far as needed: left/top alignment when the rectangle starts
			// before the view, right/bottom alignment when it ends past it.
			if (r.X < ptScrollPos.X)
				ptScrollPos.X = r.X;
			else if (r.Right > (ptScrollPos.X + szContentSize.Width))
				ptScrollPos.X = r.Right - szContentSize.Width;
			if (r.Y < ptScrollPos.Y)
				ptScrollPos.Y = r.Y;
			else if (r.Bottom > (ptScrollPos.Y + szContentSize.Height))
				ptScrollPos.Y = r.Bottom - szContentSize.Height;
			if (ptScrollPos != ScrollPosition)
			{
				ScrollPosition = ptScrollPos;
				Invalidate();
				return true;
			}
			return false;
		}
        
		/// <summary>
		/// Resets the scroll position to origin.
		/// </summary>
		public virtual void ResetScrollPosition()
		{
			if (m_scrollPosition.X != 0 || m_scrollPosition.Y != 0)
				SetScrollPosition(Point.Empty, ScrollType.None);
			HideAutoScrollers();
		}

		internal void SilentScrollPositionChange(Point value)
		{
			if (m_scrollPosition != value)
			{
				StopScroll();
				// SelectionNtfLocked is set only around this one position change so that selection
				// notifications are held back for it; the flag is cleared right afterwards.
				m_scrollViewFlags |= ScrollViewFlags.SelectionNtfLocked;
				SetScrollPosition(value, ScrollType.None);
				m_scrollViewFlags &= ~ScrollViewFlags.SelectionNtfLocked;
			}
		}

		/// <summary>
		/// Sets the current scroll position.
		/// </summary>
		/// <param name="value">Scroll position.</param>
		/// <param name="bValidate">Indicates whether the scroll position will be validated.</param>
		internal bool SetScrollPosition(Point value, bool bValidate)
		{
			if (m_scrollPosition != value)
			{
				if (bValidate)
				{
					// Correct scroll position. if scrollPosition.X isn't on a gridline, ValidateScrollPosition() ensures that scrollbar thumb will be proper.
					value = ValidateScrollPosition(value);
				}
				else
				{
					// With bounce disabled, an unvalidated position is clamped hard to the visible
					// range so a drag cannot pass the document edges. With bounce enabled the
					// position may overshoot temporarily.
					if (this.BounceMode == 0)
					{
						// correctly stop scrolling at the end of visible area
						Size csize = ContentSize;
						int max = m_documentSize.Width - csize.Width;
						if (value.X > max)
							value.X = max;
						if (value.X < 0)
							value.X = 0;
						max = m_documentSize.Height - csize.Height;
						if (value.Y > max)
							value.Y = max;
						if (value.Y < 0)
							value.Y = 0;
					}
					if ((TouchScrollDirection & ScrollDirection.Vertical) != ScrollDirection.Vertical)
						value.Y = 0;
					if ((TouchScrollDirection & ScrollDirection.Horizontal) != ScrollDirection.Horizontal)
						value.X = 0;
				}
				// move content by updating position of the element's scrollers
				if (HasFlags(ElementInternalFlags.StyleInitialized))
				{
					if (ElementContainer != null)
					{
						// Painting is locked while both indicator positions are updated so the
						// container does not repaint between the horizontal and the vertical
						// change.
						ElementContainer.PaintLocked = true; 
						if (m_horizontalScroller != null)
							m_horizontalScroller.Position = value.X;
						if (m_verticalScroller != null)
							m_verticalScroller.Position = value.Y;
						ElementContainer.PaintLocked = false;
					} 
					else
					{
						if (m_horizontalScroller != null)
							m_horizontalScroller.Position = value.X;
						if (m_verticalScroller != null)
							m_verticalScroller.Position = value.Y;
					}
				}

				int removedScrollValueX = m_scrollPosition.X - value.X;
				int removedScrollValueY = m_scrollPosition.Y - value.Y;
				if (removedScrollValueX != 0 || removedScrollValueY != 0)
				{
					m_scrollPosition = value;
					return true;
				}
			}
			return false;
		}

		internal bool SetScrollPosition(Point value, ScrollType type)
		{
			Point last = m_scrollPosition;
			// Only ends and programmatic changes (End or None) are validated; Start and
			// in-progress Scroll positions may pass the edges so that bounce works.
			bool result = SetScrollPosition(value, type == ScrollType.End || type == ScrollType.None);
			// Start and End are always reported, even when the position did not change, so
			// listeners always receive matching begin and end notifications.
			if (result || type == ScrollType.Start || type == ScrollType.End)
			{
				// One event-args object is reused for every notification, so handlers must not
				// keep a reference to it.
				if (m_scrollEvent == null)
					m_scrollEvent = new UIScrollEventArgs(type, last, m_scrollPosition);
				else
					m_scrollEvent.Set(type, last, m_scrollPosition);
				OnTouchScroll(m_scrollEvent);
			}
			return result;
		}

		/// <summary>
		/// Sets the current scroll position with animation.
		/// </summary>
		/// <param name="value">Scroll position.</param>
		/// <param name="animationTime">Animation time in milliseconds.</param>
		public virtual void SetScrollPosition(Point value, int animationTime)
		{
			if (m_scrollPosition == value)
				return;

			// Animation is skipped when the time is zero or negative or the container is not
			// visible, and the position jumps straight to the target instead.
			if (animationTime <= 0 || ElementContainer == null || !ElementContainer.Visible)
			{
				SetScrollPosition(value, ScrollType.None);
				return;
			}
			// The target is validated before animating so the animation never runs toward an
			// out-of-range position.
			value = ValidateScrollPosition(value);
			if (m_scrollPosition != value)
			{
				ScrollAnimationHelper smoothScroller = new ScrollAnimationHelper((uint)animationTime);
				smoothScroller.AnimateElement(this, value);
				smoothScroller.DoAnimation();
			}
		}
		#endregion

		#region Events and handlers
		/// <summary>
		/// Called when element lost its focus.
		/// </summary>
		protected internal override void OnLostFocus()
		{
			Control container = ElementContainer;
			base.OnLostFocus();
			// The container is captured before the base handler runs; scrolling stops only if the
			// container or its parent has been hidden.
			if (m_autoScrolling != null && container != null)
				if (!container.Visible || (container.Parent != null && !container.Parent.Visible))
					StopScroll();
		}
		#endregion

		#region Utility methods
		/// <summary>
		/// Paints back all invalid areas before continuing paint.
		/// </summary>
		/// <param name="e">Event parameters.</param>
		/// <param name="pos">Specifies the position of PaintEventArgs.Graphics in display units of the element.</param>
		/// <returns>True if didn't returned before drawing, False otherwise.</returns>
		internal override bool RestoreBackground(UIPaintEventArgs e, Point pos)
		{
			bool res = base.RestoreBackground(e, pos);
			if (HasHorizontalScroller)
			{
				Rectangle rect = m_horizontalScroller.Bounds;
				Point p = rect.Location;
				p.Offset(pos.X, pos.Y);
				res |= m_horizontalScroller.RestoreBackground(e, p);
			}
			if (HasVerticalScroller)
			{
				Rectangle rect = m_verticalScroller.Bounds;
				Point p = rect.Location;
				p.Offset(pos.X, pos.Y);
				res |= m_verticalScroller.RestoreBackground(e, p);
			}
			return res;
		}
        
		/// <summary>
		/// Does the device context scrolling.
		/// </summary>
		private void ScrollDC()
		{
			//device context scrolling
			Point diff = m_lastDrawPosition;
			diff.X -= m_scrollPosition.X;
			diff.Y -= m_scrollPosition.Y;

			if (diff.X == 0 && diff.Y == 0)
				return;

			Controls.UIElementControl ctrl = ElementContainer;
			if (ctrl == null || ctrl.IsDisposed || !IsEnabledVisible)
				return;
			if (IsTemplate || !ctrl.CanScroll)
				return;

			// Without a helper, a one-off position change (not animating or touch scrolling) is
			// repainted through the normal invalidate/update path rather than building a helper
			// just for one frame.
			if (m_scrollHelper == null)
			{
				if (HasFlags(ElementInternalFlags.IsAnimating) || HasFlags(ElementInternalFlags.IsScrolling))
					GetScrollHelper(true);
				else
				{
					Invalidate();
					ctrl.Update();
					return;
				}
			}

			// DrawScrollHelper in background
			ScrollHelper drawHelper = m_scrollHelper;
			
			Rectangle scrolledRect = drawHelper.m_elementClip;
			// Shifting pixels with ScrollDC only works for motion along one axis; a diagonal step
			// (both diff.X and diff.Y non-zero) falls back to repainting the whole clipped area
			// instead.
			bool bUseScrollDC = drawHelper.m_bUseScrollDC && (diff.X == 0 || diff.Y == 0);
			scrolledRect.Intersect(drawHelper.m_clientRectInContainer);

			// scroll view
			using (Graphics parentGx = ctrl.CreateGraphics())
			{
				VirtualBackBuffer backBuffer = drawHelper.m_backBuffer;
				Rectangle drawRectToPaint = scrolledRect;
				
				// When fast scrolling is possible but the container's back buffer does not hold
				// valid pixels for this element, the buffer is rebuilt first, because shifting
				// stale pixels would show old content.
				if (bUseScrollDC && !ctrl.HasValidBackBuffer(drawHelper.m_elementClip))
				{
					Rectangle clipRect = drawHelper.m_elementClip;
					ctrl.UpdateBackBuffer(backBuffer, ref clipRect, parentGx);
				} 
				else
				{
					Graphics gx = backBuffer != null ? ctrl.GetBackBufferGraphics(backBuffer, drawHelper.m_elementClip) : parentGx;
					bool bHasScrollers = HasFlags(ScrollViewFlags.HasScrollers);
					UIPaintEventArgs pe = UIPaintEventArgs.Create(gx, drawHelper.m_elementClip, parentGx);
					pe.IntersectClip(drawHelper.m_roundedClipRegion);
					if (!bUseScrollDC)
					{
						// no fast scroll
						if (bHasScrollers || PanoramaView)
							drawRectToPaint = scrolledRect = drawHelper.m_elementClip;
						if (drawHelper.m_fillColor.A != 0)
							using (Brush b = new SolidBrush(drawHelper.m_fillColor))
								gx.FillRectangle(b, scrolledRect);
						pe.IntersectClip(scrolledRect);
						drawHelper.m_drawElement.DrawElement(pe, drawHelper.m_drawElementOrigin);
						pe.Dispose();
					} 
					else
					{
						if (bHasScrollers)
						{
							drawRectToPaint = drawHelper.m_elementClip;
							// With indicators present, the area under them is restored before
							// shifting so the shifted pixels do not carry the indicator along with
							// the content.
							m_backgroundWasRestored = RestoreBackground(pe, drawHelper.m_elementRectInContainer.Location);
						}
						Rectangle r = scrolledRect;
						// On success, scrolledRect becomes the strip uncovered by the shift, so
						// only that strip is filled and redrawn below.
						if (ScrollDCApi.ScrollDC(gx, diff.X, diff.Y, scrolledRect, scrolledRect, out r))
							scrolledRect = r;
						if (drawHelper.m_fillColor.A != 0)
							using (Brush b = new SolidBrush(drawHelper.m_fillColor))
								gx.FillRectangle(b, scrolledRect);
						
						UIClip saveClip = pe.Clip;
						UIClip clip = new UIClip(pe, scrolledRect);
						pe.SetClip(clip);
						if (bHasScrollers)
						{
							// DrawScrollers is cleared while the content is drawn so the
							// indicators are not painted inside the narrow uncovered strip; they
							// are then drawn once with the full clip restored.
							SetFlags(ScrollViewFlags.DrawScrollers, false);
							drawHelper.m_drawElement.DrawElement(pe, drawHelper.m_drawElementOrigin);
							SetFlags(ScrollViewFlags.DrawScrollers, true);
							pe.SetClip(saveClip);
							DrawScrollers(pe, drawHelper.m_elementRectInContainer.Location);
						}
						else
						{
							drawHelper.m_drawElement.DrawElement(pe, drawHelper.m_drawElementOrigin);
							pe.SetClip(saveClip);
						}
						pe.Dispose();
						if (clip.Region != null)
							clip.Region.Dispose();
					}
				}

				// When a back buffer was used, only drawRectToPaint is copied to the screen; this
				// is the uncovered strip for fast scrolling, or the whole clip when indicators or
				// a full repaint were involved.
				if (parentGx != null && backBuffer != null)
					GraphicsEx.DrawImageEx(parentGx, backBuffer.GetImage(ctrl), drawRectToPaint.X, drawRectToPaint.Y, drawRectToPaint);
			}
		}

		/// <summary>
		/// Returns the ScrollHelper with updated values needed for touchscroll.
		/// </summary>
		/// <param name="bNeedRefresh">If true refreshes the helper's content.</param>
		/// <returns>Valid ScrolHelper object.</returns>
		internal ScrollHelper GetScrollHelper(bool bNeedRefresh)
		{
			if (m_scrollHelper == null)
				m_scrollHelper = new ScrollHelper(this, bNeedRefresh);
			return m_scrollHelper;
		}

		/// <summary>
		/// Closes ScrollHelper object.
		/// </summary>
		internal void CloseScrollHelper()
		{
			if (m_scrollHelper != null)
			{
				m_scrollHelper.Close();
				m_scrollHelper = null;
			}
			SetFlags(ElementInternalFlags.IsScrolling, false);
		}
		#endregion

		#region Scrollbars
		/// <summary>
		/// Gets or sets whether scrollbars are hidden when not in use.
		/// </summary>
		[Category("Scrollbars")]
		public bool AutoHideScrollers
		{
			get { return (m_scrollViewFlags & ScrollViewFlags.AutoHideScrollers) == ScrollViewFlags.AutoHideScrollers; }
			set { if (SetFlags(ScrollViewFlags.AutoHideScrollers, value)) UpdateScrollIndicators(); }
		}

		/// <summary>
		/// Indicates which kind of scrollbars to display.
		/// </summary>
		[Category("Scrollbars")]
		public ScrollBars ScrollBarsVisibility
		{
			get { return m_scrollBars; }
			set
			{
				if (m_scrollBars != value)
				{
					m_scrollBars = value;
					UpdateScrollIndicators();
					// Turning an axis off disposes its indicator after the indicators are updated,
					// so a new one is created if the axis is turned back on.
					if ((m_scrollBars & ScrollBars.Horizontal) == 0 && m_horizontalScroller != null)
					{
						m_horizontalScroller.Dispose();
						m_horizontalScroller = null;
					}
					if ((m_scrollBars & ScrollBars.Vertical) == 0 && m_verticalScroller != null)
					{
						m_verticalScroller.Dispose();
						m_verticalScroller = null;
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets the horizontal scroll bar size.
		/// </summary>
		[Category("Scrollbars")]
		public int HorizontalScrollBarSize
		{
			get 
			{ 
				if (m_horizontalScroller == null) 
					CreateScroller(Orientation.Horizontal); 
				// Reading the size creates a hidden indicator on demand, even if horizontal scroll
				// bars are turned off.
				return m_horizontalScroller.Height; 
			}
			set
			{
				if (HorizontalScrollBarSize != value)
				{
					HorizontalScroller.Height = value;
					Invalidate();
				}
			}
		} 

		/// <summary>
		/// Gets or sets the vertical scroll bar size.
		/// </summary>
		[Category("Scrollbars")]
		public int VerticalScrollBarSize
		{ 
			get 
			{ 
				if (m_verticalScroller == null) 
					CreateScroller(Orientation.Vertical); 
				return m_verticalScroller.Width; 
			}
			set
			{
				if (VerticalScrollBarSize != value)
				{
					VerticalScroller.Width = value;
					Invalidate();
				}
			}
		} 

		/// <summary>
		/// Gets an indication whether element has horizontal scrollbar.
		/// </summary>
		/// <value>True if element shows horizontal scrollbar, false otherwise.</value>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public bool HasHorizontalScroller
		{
			get { return (m_horizontalScroller != null) && m_horizontalScroller.ElementIsVisible; }
		}

		/// <summary>
		/// Gets an indication whether element has vertical scrollbar.
		/// </summary>
		/// <value>True if element shows vertical scrollbar, false otherwise.</value>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HasVerticalScroller
		{
			get { return (m_verticalScroller != null) && m_verticalScroller.ElementIsVisible; }
		}


		/// <summary>
		/// Returns the UIScrollbar object that represents horizontal scrollbar
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public UIBaseScroller HorizontalScroller
		{
			get
			{
				if (m_horizontalScroller == null && (m_scrollBars & ScrollBars.Horizontal) != 0)
				{
					// Page snapping uses a page indicator for the horizontal axis; the vertical
					// axis always gets a scroll indicator.
					if (m_snapMode == ScrollSnapMode.SnapToPage)
						m_horizontalScroller = new UIPageIndicator(this, Orientation.Horizontal);
					else
						m_horizontalScroller = new UIScrollIndicator(this, Orientation.Horizontal);
					m_horizontalScroller.Range = m_documentSize.Width;
				}
				return (m_horizontalScroller);
			}
			set
			{
				if (m_horizontalScroller != value)
				{
					m_horizontalScroller = value;
					if (m_horizontalScroller != null)
					{
						m_horizontalScroller.Orientation = Orientation.Horizontal;
						m_horizontalScroller.SetContainer(null, this);
					}
					UpdateScrollIndicators();
				}
			}
		}

		/// <summary>
		/// Returns the UIElement object that represents vertical scrollbar
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public UIBaseScroller VerticalScroller
		{
			get
			{
				if (m_verticalScroller == null && (m_scrollBars & ScrollBars.Vertical) != 0)
					CreateScroller(Orientation.Vertical);
				return m_verticalScroller;
			}
			set
			{
				if (m_verticalScroller != value)
				{
					m_verticalScroller = value;
					if (m_verticalScroller != null)
					{
						m_verticalScroller.Orientation = Orientation.Vertical;
						m_verticalScroller.SetContainer(null, this);
					}
					UpdateScrollIndicators();
				}
			}
		}
        
		/// <summary>
		/// Creates default scroller if scrollbars are enabled.
		/// </summary>
		/// <param name="orientation">Horizontal if scrollbar should be created, Vertical otherwise.</param>
		/// <returns>UIScrollbar or UIPageIndicator if conditions above are true, null otherwise.</returns>
		protected virtual UIBaseScroller CreateScroller(Orientation orientation)
		{
			if (orientation == Orientation.Horizontal)
			{
				if (m_snapMode == ScrollSnapMode.SnapToPage)
					m_horizontalScroller = new UIPageIndicator(this, orientation);
				else
					m_horizontalScroller = new UIScrollIndicator(this, orientation);
				m_horizontalScroller.Range = m_documentSize.Width;
				m_horizontalScroller.Visible = false;
				return m_horizontalScroller;
			}
			else
			{
				m_verticalScroller = new UIScrollIndicator(this, orientation);
				m_verticalScroller.Range = m_documentSize.Height;
				m_verticalScroller.Visible = false;
				return m_verticalScroller;
			}
		}
        
		/// <summary>
		/// Specifies the rectangle (size and location) of scroll indicator.
		/// </summary>
		/// <param name="scroller">Orientation of requested scrollbar.</param>
		/// <returns>The size and location of specified scrollbar.</returns>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public virtual Rectangle GetScrollerRectangle(Orientation scroller)
		{
			int borderOffset = BorderOffset;
			Size layoutSize = Size;
			if (scroller == Orientation.Horizontal)
				return new Rectangle(borderOffset + Padding.Left, borderOffset, layoutSize.Width - 2 * borderOffset - Padding.Horizontal, layoutSize.Height - 2 * borderOffset);
			else
				return new Rectangle(borderOffset, borderOffset + Padding.Top, layoutSize.Width - 2 * borderOffset, layoutSize.Height - 2 * borderOffset - Padding.Vertical);
		}

		/// <summary>
		/// Calculates and updates visibility, size and location of scroll indicators (horizontal and vertical).
		/// </summary>
		/// <returns>
		/// False if none of scroll indicators has been modified, True otherwise.
		/// Return types can be used to force display update by calling the Invalidate() method of the parent control.
		/// </returns>
		internal bool UpdateScrollIndicators()
		{
			if (m_scrollBars == ScrollBars.None && !HasFlags(ScrollViewFlags.HasScrollers))
				return false;
			if (IsLayoutSuspended || !HasFlags(ElementInternalFlags.StyleInitialized))
				return false;

			UIElementControl container = ElementContainer;
			bool bDrawHorizontal = false;
			bool bDrawVertical = false;
			bool bHorChanged = false;
			bool bVerChanged = false;
			// Indicator positions are applied immediately only when no touch scroll is in
			// progress; during a scroll, ScrollDC draws them.
			bool bImmediateUpdate = !IsScrolling;
			if (m_autoHideTimer != null && m_autoHideTimer.Enabled)
				m_autoHideTimer.Enabled = false;

			if (m_scrollBars != ScrollBars.None)
			{
				Size contentSize = ContentSize;
				if ((m_scrollBars & ScrollBars.Horizontal) != 0)
					bDrawHorizontal = m_documentSize.Width > contentSize.Width && (m_scrollBars & ScrollBars.Horizontal) != 0;
				if ((m_scrollBars & ScrollBars.Vertical) != 0)
					bDrawVertical = m_documentSize.Height > contentSize.Height && (m_scrollBars & ScrollBars.Vertical) != 0;
				// With auto-hide, indicators appear only on the axes the touch helper is
				// scrolling, and are hidden while animating or when no helper exists.
				if (AutoHideScrollers)
				{
					if (IsAnimating || m_autoScrolling == null)
						bDrawHorizontal = bDrawVertical = false;
					else if (m_autoScrolling != null)
					{
						if (!m_autoScrolling.IsScrollingHorizontally)
							bDrawHorizontal = false;
						if (!m_autoScrolling.IsScrollingVertically)
							bDrawVertical = false;
					}
					else if (IsAnimating || m_autoScrolling == null || !m_autoScrolling.IsScrolling)
						bDrawHorizontal = bDrawVertical = false;
				}
			}

			if (container != null)
				container.PaintLocked = true;

			if (!bDrawHorizontal && HasHorizontalScroller)
			{
				HorizontalScroller.Visible = false;
				bHorChanged = true;
			}
			if (!bDrawVertical && HasVerticalScroller)
			{
				VerticalScroller.Visible = false;
				bVerChanged = true;
			}

			// HasScrollers reflects whether at least one indicator should be visible after this
			// update.
			SetFlags(ScrollViewFlags.HasScrollers, bDrawVertical | bDrawHorizontal);
			if (HasFlags(ScrollViewFlags.HasScrollers))
			{
				// When both indicators show, each one is shortened by the other's thickness so
				// they do not overlap in the corner.
				int removeVerticalOffsetForHorizontalScroller = 0;
				int removeHorizontalOffsetForVerticalScroller = 0;
				if (bDrawVertical)
					if (bDrawHorizontal)
					{
						Size horSize = HorizontalScroller.Size;
						removeHorizontalOffsetForVerticalScroller = horSize.Height;
						removeVerticalOffsetForHorizontalScroller = VerticalScroller.Size.Width;
					}
				if (bDrawHorizontal)
				{
					UIBaseScroller scroller = HorizontalScroller;
					scroller.Range = m_documentSize.Width;
					scroller.Position = m_scrollPosition.X;
					scroller.Margin = new Thickness(scroller.Margin) { Right = scroller.Margin.Left + removeVerticalOffsetForHorizontalScroller};
					scroller.SetFlags(ElementInternalFlags.RecalculateBounds, true);
					scroller.Visible = true;
					bHorChanged = true;
				}
				if (bDrawVertical)
				{
					UIBaseScroller scroller = VerticalScroller;
					scroller.Range = m_documentSize.Height;
					scroller.Position = m_scrollPosition.Y;
					scroller.Margin = new Thickness(scroller.Margin) { Bottom = scroller.Margin.Top + removeHorizontalOffsetForVerticalScroller};
					scroller.SetFlags(ElementInternalFlags.RecalculateBounds, true);
					scroller.Visible = true;
					bVerChanged = true;
				}

			}

			if (container != null)
			{
				bool res = false;
				container.PaintLocked = false;
				//immediately update position of scrollers
				if (bVerChanged && m_verticalScroller != null)
				{
					m_verticalScroller.SetPosition(this, bImmediateUpdate);
					res = true;
				}
				if (bHorChanged && m_horizontalScroller != null)
				{
					m_horizontalScroller.SetPosition(this, bImmediateUpdate);
					res = true;
				}
				// Returns true whenever an indicator's visibility or placement was applied, so
				// callers know to refresh the container.
				return res;
			}
			return false;
		}
		/// <summary>
		/// The timer is only started while an indicator is visible.
		/// </summary>
		private void StartAutohideScrollerTimer()
		{
			if (HasVerticalScroller || HasHorizontalScroller)
			{
				if (m_autoHideTimer == null)
				{
					m_autoHideTimer = new Timer();
					// Indicators are hidden one second after scrolling stops.
					m_autoHideTimer.Interval = 1000;
					m_autoHideTimer.Tick += new EventHandler(OnAutoHideTimer);
				}
				m_autoHideTimer.Enabled = true;
			}
		}
		void OnAutoHideTimer(object sender, EventArgs e)
		{
			HideAutoScrollers();
		}
		internal void HideAutoScrollers()
		{
			if ( m_autoHideTimer != null)
				m_autoHideTimer.Enabled = false;
			if (UpdateScrollIndicators())
				ElementContainer.Update();
		}
		#endregion

		#region Flags and members
		/// <summary>
		/// Sets the flags.
		/// </summary>
		internal bool SetFlags(ScrollViewFlags flag, bool bSet)
		{
			// flags compares
			bool bFlag = (m_scrollViewFlags & flag) == flag;
			// Returns true only when the flag actually changed, so callers can skip invalidation
			// when nothing changed.
			if (bFlag != bSet)
			{
				if (bSet)
					m_scrollViewFlags |= flag;
				else
					m_scrollViewFlags &= ~flag;
				return true;
			}
			return false;
		}
		internal bool HasFlags(ScrollViewFlags flag)
		{
			// With a combined mask every bit must be set; DrawScrollers | HasScrollers is true
			// only when both are set.
			return (m_scrollViewFlags & flag) == flag;
		}
		#endregion

		#region Data Members
		ScrollSnapMode m_snapMode;
		bool bSetDocumentLocked;
		UIScrollEventHandler m_TouchScroll;
		internal TouchScrollHelper m_autoScrolling;
		internal UIScrollEventArgs m_scrollEvent;
		bool m_backgroundWasRestored;
		ScrollHelper m_scrollHelper;
		UIBaseScroller m_horizontalScroller;
		UIBaseScroller m_verticalScroller;
		Timer m_autoHideTimer;
		BounceMode m_bounceMode = BounceMode.BothSides;
		ScrollDirection m_touchScrollDirection = ScrollDirection.Both;
		Point m_scrollPosition = Point.Empty;
		Point m_viewOrigin = Point.Empty;
		Size m_gridSize = new Size(1, 1);
		Size m_docMinSize = Size.Empty;
		Size m_documentSize = Size.Empty;
		int m_touchScrollSensitivity = 10;
		int m_touchScrollFriction = 10;
		object m_lockDraw = new object();
		Point m_lastDrawPosition = Point.Empty;
		ScrollBars m_scrollBars = ScrollBars.Both;
		internal ScrollViewFlags m_scrollViewFlags = ScrollViewFlags.DrawScrollers | ScrollViewFlags.AutoHideScrollers | ScrollViewFlags.EnableScroll;

		internal class ScrollHelper
		{
			public VirtualBackBuffer m_backBuffer = null;
			public UIScrollView m_element = null;
			public UIElement m_drawElement = null;
			public Rectangle m_elementRectInContainer, m_clientRectInContainer, m_elementClip;
			public Region m_roundedClipRegion = null;
			public Point m_drawElementOrigin = new Point();
			public Color m_fillColor = Color.Transparent;
			public bool m_bUseScrollDC = true;

			public ScrollHelper(UIScrollView element, bool bNeedRefresh)
			{
				Controls.UIElementControl parent = element.ElementContainer;
				m_element = element;

				StopParentScrolls();
				StopChildScrolls(m_element);

				// ElementToContainer fills m_elementClip through the ref argument and returns the
				// element's rectangle in container coordinates; both are needed before the
				// fast-scroll decisions below.
				m_elementRectInContainer = m_element.ElementToContainer(ref m_elementClip);
				m_drawElement = FindDrawElement(element);
				if (m_drawElement == m_element)
					m_drawElementOrigin = m_elementRectInContainer.Location;
				else
					m_drawElementOrigin = m_drawElement.ElementToContainer().Location;
				Point clp = m_elementRectInContainer.Location;
				Rectangle contentRect = m_element.ContentRectangle;
				clp.Offset(contentRect.Left, contentRect.Top);
				m_clientRectInContainer = new Rectangle(clp.X, clp.Y, contentRect.Width, contentRect.Height);

				// Rounded corners on the content rectangle rule out pixel shifting, because
				// shifted pixels would cross the rounded edge.
				if (m_bUseScrollDC)
					m_bUseScrollDC = !m_element.RectContainRoundedCorners(contentRect);

				// Fast scrolling is only used when the element lies entirely on the primary
				// screen; otherwise pixels shifted from off-screen would be undefined.
				Rectangle scr = parent.RectangleToScreen(m_elementClip);
				Rectangle scrRec = Screen.PrimaryScreen.Bounds;
				if (!scrRec.Contains(scr))
					m_bUseScrollDC = false;

				if (parent != null && !parent.IsDisposed)
					m_backBuffer = VirtualBackBufferManager.GetBackBuffer("BackBuffer");
				// The bNeedRefresh argument is overwritten here: the buffer is refreshed only when
				// fast scrolling is on and the container's back buffer is not valid for this
				// element, whatever the caller passed.
				bNeedRefresh = false;
				if (m_bUseScrollDC && !parent.HasValidBackBuffer(m_elementRectInContainer))
					bNeedRefresh = true;
				if (bNeedRefresh)
					UpdateBackBuffer();
			}

			private void StopParentScrolls()
			{
				// Starting a scroll here stops any ancestor scroll view that is scrolling, so
				// nested views never drag at the same time.
				for (UIElement e = m_element.Parent; e != null; e = e.Parent)
				{
					if (e is UIScrollView)
						if (((UIScrollView)e).IsScrolling)
							((UIScrollView)e).StopScroll();
				}
			}
			/// <summary>
			/// Checks whether the element is covered by some sibling element.
			/// </summary>
			/// <param name="parent">Element's parent.</param>
			/// <param name="ctrl">Element to check if is cowered.</param>
			/// <returns>True if element is coverd, false otherwise.</returns>
			private bool IsCoveredByElement(UIPanel parent, UIElement ctrl)
			{
				Size sz = ctrl.ContentSize;
				Rectangle cr = new Rectangle(0, 0, sz.Width, sz.Height);
				foreach (UIElement child in parent.Children)
					if (child != ctrl && child.ElementIsVisible && child.Bounds.IntersectsWith(cr))
						return true;
				return false;
			}
			private void StopChildScrolls(UIElement e)
			{
				if (e is UIPanel)
				{
					UIPanel p = (UIPanel)e;
					if (p.HasChildren)
						for (int i = 0; i < p.Children.Count && !TouchScrollHelper.NoActiveScrollers; i++)
						{

							UIElement c = p.Children[i];

							if (c is UIRollerPanel)
								((UIRollerPanel)c).StopScroll();
							else if (c is UIScrollView)
								((UIScrollView)c).StopScroll();
						}
				}
			}
			/// <summary>
			/// Walks up the parent chain to find the element whose background has to be redrawn
			/// under scrolled content. An opaque back color ends the walk at that element;
			/// gradients and most images also end it but switch off fast scrolling.
			/// </summary>
			UIElement FindDrawElement(UIElement element)
			{
				while (element != null)
				{
					UIBrush draw = element.ActualDrawObjects.FillBrush;
					if (draw != null)
					{
						if (UIBrush.IsGradientBrush(draw))
						{
							m_bUseScrollDC = false;
							break;
						}
						else if (draw.Image != null)
						{
							if (draw.ImageLayout == ImageLayout.Tile)
							{
								// A tiled image with no padding on the scroll view itself still
								// allows fast scrolling; a tiled image on any ancestor, or one
								// with padding, does not.
								if (element.Padding == Thickness.Empty && m_element == element)
									break;
								m_bUseScrollDC = false;
								break;
							}
							Color c = draw.BackColor;
							if (c.A == 255 || draw.ImageBrushProperties.RepeatBlockSize != Size.Empty)
							{
								m_bUseScrollDC = false;
								break;
							}

							// image will be drawed over first visible parent's back buffer
							m_bUseScrollDC = false;
							break;
						}
						else if (element.ActualDrawObjects.BackColor.A == 255)
							break;
					}
					if (element.Parent == null)
					{
						// When the root is reached without finding an opaque fill, the container's
						// parent back color is used to clear the uncovered area before drawing.
						m_fillColor = m_element.ElementContainer.ParentBackColor;
						break;
					}
					element = element.Parent;
				}
				return element;
			}
			public void Close()
			{
				if (m_roundedClipRegion != null)
				{
					m_roundedClipRegion.Dispose();
					m_roundedClipRegion = null;
				}
			}
			internal void UpdateBackBuffer()
			{
				UIElementControl container = m_element.ElementContainer;
				if (m_backBuffer != null)
				{
					Rectangle clip = m_elementRectInContainer;
					container.UpdateBackBuffer(m_backBuffer, ref clip, null);
				}
				else
				{
					container.Invalidate(m_elementRectInContainer);
					container.Update();
				}
			}
		}
		#endregion
	}
}
