namespace Renvaren.UIElements
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	using Renvaren.UIElements.Themes;
	using Renvaren.UIElements.Internals;
	using Renvaren.Drawing;
	using System.Drawing.Imaging;

	/// <summary>
	/// Base <see cref="UIElement"/> for all scrollbars.
	/// </summary>
	public class UIBaseScroller : UIElement
	{
		#region Private Data
		/// <summary>
		/// Margin and thickness scale with screen DPI; the margin is one pixel more than the scaled
		/// value.
		/// </summary>
		private int						_DefaultMargin = Constants.DPIScaleX(2) + 1;
		private int						_Size = Constants.DPIScaleX(5);

		private Orientation				m_bOrientation;
		private int						m_position	= 0;
		private int						m_scrollRange;

		internal DrawObjects			m_trackerDrawObj;
		protected Rectangle			m_trackerRect = Rectangle.Empty;
		private Rectangle				m_restoreArea = Rectangle.Empty;
		#endregion

		#region Construtor
		/// <summary>
		/// Scroller Constructor
		/// </summary>
		/// <param name="parent">Parent of Scrollbar, this must be an <see cref="UIScrollView"/> Element.</param>
		/// <param name="bOrientation">Orientation of the <see cref="UIBaseScroller"/></param>
		public UIBaseScroller(UIScrollView parent, Orientation bOrientation)
			:base()
		{
			m_trackerDrawObj = new DrawObjects();
			m_bOrientation = bOrientation;

			// Marks the scroller as a template that saves and restores the background under
			// itself, since it overlays scrolling content.
			SetFlags(ElementInternalFlags.Template|ElementInternalFlags.SaveBackground|ElementInternalFlags.CanInvalidateTemplate, true);

			ElementLayout layout = new ElementLayout(_DefaultMargin);
			// Horizontal bars sit along the bottom edge, vertical bars along the right edge, with
			// the thickness fixed by the layout.
			if(m_bOrientation == Orientation.Horizontal)
			{
				layout.Height = _Size;
				layout.VerticalAlignment = VAlignment.Bottom;
			}
			else
			{
				layout.Width = _Size;
				layout.HorizontalAlignment = HAlignment.Right;

			}
			this.Layout = layout;
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing && m_trackerDrawObj != null)
			{
				m_trackerDrawObj.Empty();
				m_trackerDrawObj = null;
			}
			base.Dispose(disposing);
		}

		#endregion

		#region public Properties

		/// <summary>
		/// Gets or sets the horizontal or vertical scrolling bar size.
		/// </summary>
		public int ScrollSize
		{
			get 
			{
				// When appearance comes from a style owned by another scroller, that scroller's
				// size is used and the local value is ignored.
				if(VisualizationFromStyle&&m_baseAppearance.Owner is UIBaseScroller)
					return ((UIBaseScroller)m_baseAppearance.Owner).ScrollSize;
				else
					return _Size;
			}
			set
			{
				if(_Size != value)
				{
					_Size = value;
					if(m_bOrientation == Orientation.Horizontal)
					{
						this.Size = new Size(this.Size.Width, _Size);
					}
					else
					{
						this.Size = new Size(_Size, this.Size.Height);
					}
					OnScrollPropertyChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets the orientation for the scroll bar.
		/// </summary>
		public Orientation Orientation
		{
			get { return m_bOrientation; }
			set
			{
				if(m_bOrientation != value)
				{
					m_bOrientation = value;
					OnScrollPropertyChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets the current position of scroll box on the scroll bar.
		/// </summary>
		public int Position
		{
			get { return m_position; }
			set
			{
				if(m_position != value)
				{
					m_position = value;
					OnScrollPropertyChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets the maximum Range value of the scroll bar. 
		/// </summary>
		public int Range
		{
			get
			{
				return m_scrollRange;
			}
			set
			{
				if(m_scrollRange != value)
				{
					m_scrollRange = value;
					OnScrollPropertyChanged();
				}
			}
		}
		#endregion

		#region Event Handlers
		/// <summary>
		/// The Position, Range or Style Property has Changed, Adjust Scroller Trackrect for future drawings
		/// </summary>
		protected virtual void OnScrollPropertyChanged()
		{
			// Clearing the tracker rectangle forces MeasureTracker to run again on the next draw.
			m_trackerRect = Rectangle.Empty;
			Invalidate();
		}
		#endregion

		#region Drawing

		/// <summary>
		/// Measures rectangle of scroll bar in paramter bounds.
		/// </summary>
		/// <param name="bounds">bounds for scroller</param>
		/// <returns>Rectangle in wich can be rendered tracker part of scroller</returns>
		protected virtual Rectangle MeasureTracker(Rectangle bounds)
		{
			return m_trackerRect;
		}


		protected virtual Rectangle MeasureRestorArea()
		{
			// With a normal-state background the whole element is saved; otherwise only the
			// tracker area changes and needs saving.
			if(m_baseAppearance.HasBackground(ElementState.Normal))
			{
				return new Rectangle(0, 0, Width, Height);
			}
			if(m_trackerRect.IsEmpty)
				m_trackerRect = MeasureTracker(this.Bounds);
			return m_trackerRect;
		}

		internal override void SaveBackground(UIPaintEventArgs e, Point pos)
		{
			m_restoreArea = MeasureRestorArea();

			Size restoreSize = m_restoreArea.Size;

			if(_SavedBackground == null)
			{
				// A zero-sized area allocates nothing, so RestoreBackground then does nothing.
				if(restoreSize.Width > 0 && restoreSize.Height > 0)
				{
					_SavedBackground = new VirtualBitmap(restoreSize.Width, restoreSize.Height, PixelFormat.Format16bppRgb565);
				}
			}
			else if(restoreSize.Width > _SavedBackground.Width || restoreSize.Height > _SavedBackground.Height)
			{
				_SavedBackground.Dispose();
				_SavedBackground = new VirtualBitmap(restoreSize.Width, restoreSize.Height, PixelFormat.Format16bppRgb565);
			}

			if(_SavedBackground != null)
			{
				Rectangle rect = m_restoreArea;
				rect.Offset(pos.X, pos.Y);
				_SavedBackground.BlitFrom(e.Graphics, rect, 0, 0);
			}
		}

		internal override bool RestoreBackground(UIPaintEventArgs e, System.Drawing.Point pos)
		{
			if(_SavedBackground != null)
			{
				Rectangle rect = m_restoreArea;
				rect.Offset(pos.X, pos.Y);
				// Only the part inside the current clip is restored. Example: area at 10,10 sized
				// 20x20 and clip from 15,0 gives clip 15,10 sized 15x20 and source 5,0.
				Rectangle clip = Rectangle.Intersect(rect, e.Clip.Rectangle);
				if(!clip.IsEmpty)
				{
					rect = new Rectangle(clip.X - rect.X, clip.Y - rect.Y, clip.Width, clip.Height);
					GraphicsEx.DrawImageEx(e.Graphics, _SavedBackground, clip.X, clip.Y, rect);

					return true;
				}
			}
			return false;
		}

		internal override void DrawElement(UIPaintEventArgs e, Point pos)
		{
			// The tracker is measured lazily here because bounds are only final once layout has
			// run.
			if(m_trackerRect.IsEmpty)
				m_trackerRect = MeasureTracker(this.Bounds);
			base.DrawElement(e, pos);
		}

		/// <summary>
		/// Bypass standard container painting
		/// </summary>
		/// <param name="e">The <see cref="UIPaintEventArgs"/>.</param>
		/// <param name="p">The position of the element.</param>
		protected internal override void OnPaintBackground(UIPaintEventArgs e, System.Drawing.Point p)
		{
			//can not draw background here
		}

		/// <summary>
		/// Sets the position of the scroll bar, and if bInvalidate is specified, invalidates the scroll bar area.
		/// </summary>
		/// <param name="view">Parent of the scroll bar that needs positioning.</param>
		/// <param name="bInvalidate">bInvalidate - Specifies whether to invalidate the enclosing view and the region occupied by the scroll bar after the scroll bar is positioned.
		/// This should be true if further processing to reposition the scroll bar is to occur.</param>
		internal void SetPosition(UIScrollView view, bool bInvalidate)
		{
			if(this.Parent != view)
				SetContainer(null, view);
			Rectangle childRect = view.GetScrollerRectangle(m_bOrientation);
			m_trackerRect = Rectangle.Empty;
			CalculateBounds(childRect);
			if(bInvalidate)
			{
				Rectangle nClientRect = view.ElementToContainer();
				Rectangle nRect = this.Bounds;
				// Bounds are relative to the view, so they are shifted by the view's position in
				// its container before invalidating.
				nRect.Offset(nClientRect.X, nClientRect.Y);
				view.ElementContainer.Invalidate(nRect);
			}
		}

		internal Rectangle RestoreArea { get { return m_restoreArea; } }
		#endregion
	}

	/// <summary>
	/// Shows one dot per page instead of a tracker, with the current page drawn with a different
	/// brush.
	/// </summary>
	public class UIPageIndicator : UIBaseScroller
	{
		#region Private Data
		private DrawObjects							m_selectedTrackerDrawObj;
		private UIBrush								m_selectedDot;
		private UIBrush								m_unselectedDot;
		private int									m_selectedPage = 0;
		private int									m_pageCount = 0;
		private int									m_pageSize = 0;
		private Thickness							m_dotsPadding = new Thickness(Constants.DPIScaleX(1));
		private Rectangle							m_dotsArea = Rectangle.Empty;
		#endregion

		#region Construtor
		public UIPageIndicator(UIScrollView parent, Orientation bOrientation)
			:base(parent, bOrientation)
		{
			this.RegisterAsTemplate(parent);
			m_selectedTrackerDrawObj = new DrawObjects();
			// Setting the size runs OnScrollPropertyChanged, which works out pages from the
			// parent.
			ScrollSize = Constants.DPIScaleX(7);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing && m_selectedTrackerDrawObj != null)
			{
				m_selectedTrackerDrawObj.Empty();
				m_selectedTrackerDrawObj = null;
			}
			base.Dispose(disposing);
		}
		#endregion

		#region Properties
		/// <summary>
		/// Gets the selected page.
		/// </summary>
		public int SelectedPage
		{
			get {	return m_selectedPage; }
			internal set
			{
				if(m_selectedPage != value)
				{
					m_selectedPage = value;
					// Only the dots area is redrawn when the page changes, not the whole element.
					if(!m_trackerRect.IsEmpty)
						this.InvalidateContent(m_trackerRect);
				}
			}
		}

		/// <summary>
		/// Gets the page count.
		/// </summary>
		public int PageCount
		{
			get {return m_pageCount;		}
			internal set
			{
				if(m_pageCount != value)
				{
					m_pageCount = value;
					// The dot layout depends on the page count, so the cached dots area is dropped
					// as well.
					m_dotsArea = m_trackerRect = Rectangle.Empty;
					this.Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets parents context page size.
		/// </summary>
		public int PageSize
		{
			get {	return m_pageSize; }
			internal set
			{
				if(m_pageSize != value)
				{
					m_pageSize = value;
					m_dotsArea = m_trackerRect = Rectangle.Empty;
					this.Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets padding for dot icons.
		/// </summary>
		public Thickness DotsPadding
		{
			get { return m_dotsPadding;	}
			set
			{
				if(m_dotsPadding != value)
				{
					m_dotsPadding = value;
					OnScrollPropertyChanged();
				}
			}
		}

		/// <summary>
		/// Gets for selected(current) page icon.
		/// </summary>
		public UIBrush SelectedDot
		{
			get 
			{
				if(m_selectedDot == null)
				{
					m_selectedDot = 
						new UIRoundedBrush()
						{
							BackColor = System.Drawing.Color.DarkGray, 
							BorderThickness = 1, 
							BorderColor = System.Drawing.Color.Black, 
							RoundedCornerRadius = ScrollSize/2, 
							RoundedCornerStyles = RoundedCornerStyles.TopLeft|RoundedCornerStyles.TopRight|RoundedCornerStyles.BottomLeft|RoundedCornerStyles.BottomRight
						};
				}
				return m_selectedDot;
			}
		}

		/// <summary>
		/// Gets for unselected page(current) page icon.
		/// </summary>
		public UIBrush UnselectedDot
		{
			get 
			{
				if(m_unselectedDot == null)
				{
					// The unselected dot contrasts with the parent: black on a white parent, white
					// otherwise. This needs Parent to be set on first access.
					m_unselectedDot = 
						new UIRoundedBrush()
						{
							BackColor = Parent.BackColor==System.Drawing.Color.White?System.Drawing.Color.Black:System.Drawing.Color.White, 
							BorderThickness = 1, 
							BorderColor = System.Drawing.Color.DarkGray, 
							RoundedCornerRadius = ScrollSize/2, 
							RoundedCornerStyles = RoundedCornerStyles.TopLeft|RoundedCornerStyles.TopRight|RoundedCornerStyles.BottomLeft|RoundedCornerStyles.BottomRight
						};
				}
				return m_unselectedDot;
			}
		}
		#endregion

		#region Event Handlers
		/// <summary>
		/// The Position, Range or Style Property has Changed, Adjust Scroller Trackrect for future drawings
		/// </summary>
		protected override void OnScrollPropertyChanged()
		{
			m_dotsArea = Rectangle.Empty;
			base.OnScrollPropertyChanged();
			if(Parent != null && Parent is UIScrollView)
			{
				UIScrollView parent = Parent as UIScrollView;
				int pageWidth;
				int pageHeight;
				if(Orientation == Orientation.Horizontal)
				{
					// Page size is the content size rounded down to whole grid cells. Example:
					// width 250 with grid 40 gives 6 cells, so a page size of 240.
					pageWidth = parent.ContentSize.Width/parent.GridSize.Width;
					this.PageSize = pageWidth*parent.GridSize.Width;
				}
				else
				{
					pageHeight = parent.ContentSize.Height/parent.GridSize.Height;
					this.PageSize = pageHeight*parent.GridSize.Height;
				}
			}
			// Page count is rounded down: a range of 1000 with page size 240 gives 4 pages.
			this.PageCount = m_pageSize>0?this.Range/m_pageSize:0;
			// Adding half a page rounds the position to the nearest page: position 130 with page
			// size 240 gives page 1.
			this.SelectedPage = m_pageSize>0?(this.Position + m_pageSize / 2) / m_pageSize:0;
		}
		#endregion

		#region Drawing
		/// <summary>
		/// Measures rectangle of scroll bar in paramter bounds.
		/// </summary>
		/// <param name="bounds">bounds for scroller</param>
		/// <returns>Rectangle in wich can be rendered tracker part of scroller</returns>
		protected override Rectangle MeasureTracker(Rectangle bounds)
		{
			if(m_dotsArea.IsEmpty)
			{
				Thickness padding = Padding;
				int pageCount = PageCount;
				if(pageCount <= 0)
					m_dotsArea = Rectangle.Empty;

				int dotSize = ScrollSize;
				int pageWidth = bounds.Width - padding.Horizontal;
				int pageHeight = bounds.Height - padding.Vertical;
				
				if(Orientation == Orientation.Horizontal)
				{
					// Dots are centred along the bar with padding only between them. Example: 3
					// dots of size 7 with horizontal padding 2 span 7*3+2*2 = 25.
					int dotsWidth =  dotSize*pageCount + m_dotsPadding.Horizontal*(pageCount-1);
					m_dotsArea = new Rectangle((pageWidth - dotsWidth)/2, padding.Top, dotsWidth, pageHeight);
				}
				else
				{
					int dotsHeight = dotSize*pageCount + m_dotsPadding.Vertical*(pageCount-1);
					m_dotsArea = new Rectangle(padding.Left, (pageHeight - dotsHeight)/2, pageWidth, dotsHeight);
				}
			}
			return m_dotsArea;
		}

		/// <summary>
		/// Called when it is necessary to paint the <b>UIElement</b>.
		/// </summary>
		/// <param name="e">PaintEventArgs</param>
		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
		{
			base.OnPaint(e, rect);
			int pageCount = PageCount;
			if(pageCount <= 0)
				return;

			// The dots area is relative to the element, so it is moved to the paint rectangle
			// before clip testing.
			Rectangle dotsArea = m_dotsArea;
			dotsArea.Offset(rect.X,rect.Y);
			if(e.Clip.Rectangle.IntersectsWith(dotsArea))
			{
				Graphics g = e.Graphics;
				int dotSize = ScrollSize;
				Point pos = dotsArea.Location;

				// Each dot advances by its size plus the padding along the bar's direction.
				int step = dotSize;

				if(Orientation == Orientation.Horizontal)
					step+=m_dotsPadding.Horizontal;
				else
					step+=m_dotsPadding.Vertical;

				for(int i=0; i<pageCount;i++)
				{
					Rectangle iconRect = new Rectangle(pos.X, pos.Y, dotSize, dotSize);
					if(i == SelectedPage)
						m_selectedTrackerDrawObj.Draw(e, this.SelectedDot, iconRect);
					else
						m_trackerDrawObj.Draw(e, this.UnselectedDot, iconRect);
	
					if(Orientation == Orientation.Horizontal)
						pos.X += step;
					else
						pos.Y += step;
				}
			}
		}
		#endregion

		/// <summary>
		/// Left empty so styles apply no default appearance to the page indicator.
		/// </summary>
		internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
		{
		}
	}
}
