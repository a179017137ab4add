using System;
using System.ComponentModel;
using System.Drawing;
using Renvaren.Drawing;

namespace Renvaren.UIElements {

/**
*   Element layout in terms of respective alignments of element's left, inner top, right and bottom edges and thier margins and of element's size.
*   Enables inner aligment to left/top/right/bottom/center/stretch and width/height to fixed value or resizing with container resizing.
*/ 
	[Serializable]
	[TypeConverter(typeof(Renvaren.UIElements.Design.ElementLayoutConverter))]
	public struct ElementLayout {
		//! Initializes a new layout instance with all margins set to value specified and alignment to Stretch.
		public ElementLayout(int margin) {
			_HorizontalAlign	=	HAlignment.Stretch;
			_VerticalAlign		=	VAlignment.Stretch;
			_Margin				=	new Thickness(margin);
			// Empty size means the element takes its extent from stretching rather than a fixed
			// width or height.
			_Size				=	System.Drawing.Size.Empty;;
		}

		//! Initializes a new layout instance with horizontal and vertical margins set to value specified and alignment to Stretch.
		public ElementLayout(int marginX, int marginY) {
			_HorizontalAlign	=	HAlignment.Stretch;
			_VerticalAlign		=	VAlignment.Stretch;
			_Margin				=	new Thickness( marginX, marginY );
			_Size				=	System.Drawing.Size.Empty;;
		}
		
		//! Initializes a new layout instance with margins set to value specified and alignment to Stretch.
		public ElementLayout(Thickness margin) {
			_HorizontalAlign	=	HAlignment.Stretch;
			_VerticalAlign		=	VAlignment.Stretch;
			_Margin				=	margin;
			_Size				=	System.Drawing.Size.Empty;;
		}
		
        /// <summary>
        /// Initializes a new layout instance.
        /// Alignment: Stretch
        /// </summary>
        /// <param name="leftMargin">Left margin</param>
        /// <param name="topMargin">Top margin</param>
        /// <param name="rightMargin">Right margin</param>
        /// <param name="bottomMargin">Bottom margin</param>
        public ElementLayout(int leftMargin, int topMargin, int rightMargin, int bottomMargin) {
			_Margin			=	new Thickness( leftMargin, topMargin, rightMargin, bottomMargin );
			_Size			=	System.Drawing.Size.Empty;;
			_HorizontalAlign=	HAlignment.Stretch;
			_VerticalAlign	=	VAlignment.Stretch;
		}
	
        /// <summary>
        /// Initializes a new layout instance.
        /// </summary>
        /// <param name="hAlignment">Horizontal alignment</param>
        /// <param name="vAlignment">Vertical alignment</param>
        /// <param name="leftMargin">Left margin</param>
        /// <param name="topMargin">Top margin</param>
        /// <param name="rightMargin">Right margin</param>
        /// <param name="bottomMargin">Bottom margin</param>
        /// <param name="width">Element width</param>
        /// <param name="height">Element height</param>
		public ElementLayout(HAlignment hAlignment, VAlignment vAlignment, int leftMargin, int topMargin, int rightMargin, int bottomMargin, int width, int height) {
			_Margin	=	new Thickness( leftMargin, topMargin, rightMargin, bottomMargin );
			_Size	=	new System.Drawing.Size(width, height);
			_HorizontalAlign	=	hAlignment;
			_VerticalAlign		=	vAlignment;
		}

        /// <summary>
        /// Initializes a new layout instance.
        /// </summary>
        /// <param name="hAlignment">Horizontal alignment</param>
        /// <param name="vAlignment">Vertical alignment</param>
        /// <param name="margin">Element margins</param>
        /// <param name="size">Element size</param>
		public ElementLayout(HAlignment hAlignment, VAlignment vAlignment, Thickness margin, System.Drawing.Size size) {
			_Margin	=	margin;
			_Size	=	size;
			_HorizontalAlign	=	hAlignment;
			_VerticalAlign		=	vAlignment;
		}

        /// <summary>
        /// Initializes a new layout instance.
        /// Alignment: Left+Top
        /// </summary>
        /// <param name="bounds">Element bounds</param>
		public ElementLayout(System.Drawing.Rectangle bounds) {
			// Right and bottom margins come out equal to the left and top here, though Left+Top
			// alignment only reads left and top.
			_Margin	=	new Thickness( bounds.Left, bounds.Top );
			_Size	=			bounds.Size;
			_HorizontalAlign	=	 HAlignment.Left;
			_VerticalAlign		=	 VAlignment.Top;
		}

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="layout">Layout to be copy from</param>
        public ElementLayout(ElementLayout layout) {
			_HorizontalAlign	=	layout._HorizontalAlign;
			_VerticalAlign		=	layout._VerticalAlign;
			_Margin				=	layout._Margin;
			_Size				=	layout._Size;
		}

        /// <summary>
        /// Initializes a new layout instance.
        /// </summary>
        /// <param name="hAlignment">Horizontal alignment</param>
        /// <param name="vAlignment">Vertical alignment</param>
        /// <param name="leftMargin">Left margin</param>
        /// <param name="topMargin">Top margin</param>
        /// <param name="rightMargin">Right margin</param>
        /// <param name="bottomMargin">Bottom margin</param>
        /// <param name="width">Element width</param>
        /// <param name="height">Element height</param>
		internal ElementLayout(int hAlignment, int vAlignment, int leftMargin, int topMargin, int rightMargin, int bottomMargin, int width, int height) {
			_Margin	=	new Thickness( leftMargin, topMargin, rightMargin, bottomMargin );
			_Size				=			 new System.Drawing.Size(width, height);
			_HorizontalAlign	=	 (HAlignment) hAlignment;
			_VerticalAlign		=	 (VAlignment) vAlignment;
		}

        //! Determines element's bounds inside its container.
		public Rectangle GetBounds(Rectangle parent) {
			// Starts at the parent's own corner, so results are in the parent's coordinate space
			// rather than relative to it.
			Rectangle bounds = new Rectangle(parent.Left, parent.Top, _Size.Width, _Size.Height);
			ModifyRect(ref bounds, parent.Size);
			return bounds;
		}
		
        //! Determines element's bounds for given parent's size.
		public Rectangle GetBounds(Size parent) {
			Rectangle bounds = new Rectangle(0, 0, _Size.Width, _Size.Height);
			ModifyRect(ref bounds, parent);
			return bounds;
		}
		
		//! Determines element's bounds for given parent's size.
		public Rectangle GetBounds(Point p, Size parent) {
			Rectangle bounds = new Rectangle(p.X, p.Y, _Size.Width, _Size.Height);
			ModifyRect(ref bounds, parent);
			return bounds;
		}

        /// <summary>
        /// Offsets rect from its starting origin per alignment, then clamps negative width or
        /// height to zero; because the struct is passed by value to callers, _Size writes here
        /// stay on the caller's copy.
        /// </summary>
        private void ModifyRect(ref Rectangle rect, Size parent) {
			HAlignment	align	=	_HorizontalAlign;
			switch ( align ) {
				case		HAlignment.Left:
					rect.X		+=	_Margin.Left;
					break;
				case HAlignment.Right:
					// Right alignment counts from the parent's right edge: parent 200, right
					// margin 10, width 50 puts X at 140 past the origin.
					rect.X		+=	(parent.Width - _Margin.Right - _Size.Width);
					break;
				case HAlignment.Center:
                    // Centre ignores margins; a parent 200 wide and an element 50 wide start at
                    // offset 75 from the origin passed in.
                    rect.X += (parent.Width - _Size.Width) / 2;
					break;
				case	HAlignment.Stretch:
					rect.X += _Margin.Left;
                    // Stretch writes the computed width back into _Size of this struct copy, so
                    // the stored size follows the parent; a parent narrower than both margins
                    // gives a negative width that is clamped to 0 below.
                    rect.Width = _Size.Width = parent.Width - _Margin.Horizontal ;
					break;						
			}
            {
                VAlignment align1 = _VerticalAlign;
                switch (align1)
                {
                    case VAlignment.Top:
                        rect.Y += _Margin.Top;
                        break;
                    case VAlignment.Bottom:
                        rect.Y += (parent.Height - _Margin.Bottom - _Size.Height);
                        break;
                    case VAlignment.Center:
                        rect.Y += (parent.Height - _Size.Height) / 2;
                        break;
                    case VAlignment.Stretch:
                        rect.Y += _Margin.Top;
                        // Same as horizontal stretch: the stored height becomes parent height
                        // minus top and bottom margins, e.g. parent 100 with margins 10 and 5
                        // gives 85.
                        rect.Height = _Size.Height = parent.Height - _Margin.Vertical;
                        break;
                }
            }
			if (rect.Width < 0)
				rect.Width = 0;
			if (rect.Height < 0)
				rect.Height = 0;
		}

        /// <summary>
        /// Layout horizontal alignment to parent container.
        /// </summary>
        [RefreshProperties(RefreshProperties.All)]
		public HAlignment HorizontalAlignment {
			get {
				return _HorizontalAlign;
			}
			set {
				_HorizontalAlign = value;
			}
		}

        /// <summary>
        /// Layout vertical alignment to parent container.
        /// </summary>
        [RefreshProperties(RefreshProperties.All)]
		public VAlignment VerticalAlignment {
			get {
				return _VerticalAlign;
			}
			set {
				_VerticalAlign = value;
			}
		}

		/// <summary>
		/// Margins the element must respect.
		/// Depending on its alignment, the children will use margin.Left/margin.Top or margin.Right/margin.Bottom.
		/// </summary>
		[Browsable(false)]
		public Thickness Margin {
			get {
				return _Margin;
			}
			set {
				_Margin = value;
			}
		}

        /// <summary>
        /// Element position as left/top corner.
        /// </summary>
        public Point Location {
			get {
				return new Point(_Margin.Left, _Margin.Top);
			}
			set {
				// Setting a location also switches alignment to Left+Top, so the element stops
				// following the right or bottom edge.
				_Margin.Left = value.X;
				_Margin.Top = value.Y;
                _HorizontalAlign = HAlignment.Left;
				_VerticalAlign = VAlignment.Top;
			}
		}
				
		[Browsable(false)]
		public Size Size {
			get {
				return _Size;
			}
			set {
				Width = value.Width;
				Height = value.Height;
			}
		}
		
		public static implicit operator Size(ElementLayout layout) {
			return layout.Size;
		}

        /// <summary>
        /// Left margin coordinate
        /// </summary>
        [RefreshProperties(RefreshProperties.All)]
		public int LeftMargin {
			get {
				return _Margin.Left;
			}
			set {
				_Margin.Left = value;
            }
		}

        /// <summary>
        /// Right margin coordinate
        /// </summary>
        [RefreshProperties(RefreshProperties.All)]
        public int RightMargin {
			get {
				return _Margin.Right;
			}
			set {
				_Margin.Right = value;
            }
		}

        /// <summary>
        /// Top margin coordinate
        /// </summary>
        [RefreshProperties(RefreshProperties.All)]
        public int TopMargin {
			get {
				return _Margin.Top;
			}
			set {
				_Margin.Top = value;
            }
		}

        /// <summary>
        /// Bottom margin coordinate
        /// </summary>
        [RefreshProperties(RefreshProperties.All)]
        public int BottomMargin {
			get {
				return _Margin.Bottom;
			}
			set {
				_Margin.Bottom = value;
            }
		}

        /// <summary>
        /// Moves element.
        /// </summary>
        /// <param name="oldPos">old position</param>
        /// <param name="newPos">new position</param>
        public void Move(Point oldPos, Point newPos) {
            // Horizontal
            int dx = newPos.X - oldPos.X;
            if (dx != 0) {
                // A centred element has no margin to shift, so the first move pins it to Left at
                // the new X instead.
                if (this._HorizontalAlign == HAlignment.Center) {
                    this._HorizontalAlign = HAlignment.Left;
                    this._Margin.Left = newPos.X;
                } else {
                    // Left and right margins shift together so the element's width is kept under
                    // Stretch alignment.
                    this._Margin.Left += dx;
                    this._Margin.Right -= dx;
                }
            }
            // Vertical
            int dy = newPos.Y - oldPos.Y;
            if (dy != 0) {
                if (this._VerticalAlign == VAlignment.Center) {
                    this._VerticalAlign = VAlignment.Top;
                    this._Margin.Top = newPos.Y; 
                } else {
                    this._Margin.Top += dy;
                    this._Margin.Bottom -= dy;
                }
            }
		}

        /// <summary>
        /// Resizes element (width, height).
        /// </summary>
        /// <param name="dx">horizontal offset</param>
        /// <param name="dy">vertical offset</param>
		public void Resize(int dx, int dy) {
            if (dx!=0) {
                // Horizontal
                if (_HorizontalAlign == HAlignment.Center) {
                    this._HorizontalAlign = HAlignment.Left;
                }
                // A zero size means the extent comes from stretching, so only the right margin
                // changes to widen it.
                if (_Size != System.Drawing.Size.Empty) {
                    _Size.Width += dx;
                }
                // The right margin shrinks by the same amount so a stretched element grows by dx
                // as well.
                _Margin.Right -= dx;
            }
            if (dy != 0) {
                // Vertical
                if (_VerticalAlign == VAlignment.Center) {
                    this._VerticalAlign = VAlignment.Top;
                }
                if (_Size != Size.Empty) {
                    _Size.Height += dy;
                }
                _Margin.Bottom -= dy;
            }
        }

        /// <summary>
        /// Element width.
        /// </summary>
        [RefreshProperties(RefreshProperties.All)]
        public int Width {
			get {
				return _Size.Width;
			}
			set {
                if (_Size.Width!=value) {
				    _Size.Width = value;
                }
			}
		}

        /// <summary>
        /// Element height.
        /// </summary>
        [RefreshProperties(RefreshProperties.All)]
        public int Height {
			get {
				return _Size.Height;
			}
			set {
                if (_Size.Height!=value) {
				    _Size.Height = value;
			    }
            }
		}

        /// <summary>
        /// Get true if element the layout describes is empty (e.g. have no layout specified).
        /// </summary>
        [Browsable(false)]
        public bool IsEmpty {
            // Uses the alignment-aware equality, so any all-stretch layout with zero margins
            // counts as empty regardless of size.
            get { return this == ElementLayout.Empty; }
        }

        /// <summary>
        /// Compare with another object.
        /// </summary>
        /// <param name="other">object to compare</param>
        /// <returns>true if both objects has the same value</returns>
        public override bool Equals(object other) 
        {
            return other is ElementLayout && (ElementLayout)other == this;
        }
		
        /// <summary>
        /// Evaluate hash code.
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode() 
        {
            // Size is left out of the hash because equal layouts may differ in size under Stretch.
            return ( ( _Margin.GetHashCode()*23 + (int)_HorizontalAlign ) * 23 + (int) _VerticalAlign );
        }
		
        /// <summary>
        /// Compare LayoutParameters for equality.
        /// </summary>
        /// <param name="p1">compared object</param>
        /// <param name="p2">compared object</param>
        /// <returns></returns>
        static public bool	operator == (ElementLayout p1, ElementLayout p2) {
			// Equality first compares only the fields each alignment uses, then also requires all
			// four margins equal at the end.
			if (p1._HorizontalAlign != p2._HorizontalAlign)
				return false;
			switch (p1._HorizontalAlign) {
				case HAlignment.Left:
					if (p1._Margin.Left != p2._Margin.Left || p1._Size.Width != p2._Size.Width)
						return false;
					break;
				case HAlignment.Right:
                    if (p1._Margin.Right != p2._Margin.Right || p1._Size.Width != p2._Size.Width)
						return false;
					break;
				case HAlignment.Center:
					if (p1._Size.Width != p2._Size.Width)
						return false;
                    break;
			}
			if (p1._VerticalAlign != p2._VerticalAlign)
				return false;
			switch (p1._VerticalAlign) {
				case VAlignment.Top:
                    if (p1._Margin.Top != p2._Margin.Top || p1._Size.Height != p2._Size.Height)
						return false;
					break;
				case VAlignment.Bottom:
                    if (p1._Margin.Bottom != p2._Margin.Bottom || p1._Size.Height != p2._Size.Height)
						return false;
					break;
				case VAlignment.Center:
					if (p1._Size.Height != p2._Size.Height)
						return false;
                    break;
			}
			return p1._Margin == p2._Margin;
		}
		
        /// <summary>
        /// Compare LayoutParameters for inequality.
        /// </summary>
        /// <param name="p1">compared object</param>
        /// <param name="p2">compared object</param>
        /// <returns></returns>
        static public bool	operator != (ElementLayout p1, ElementLayout p2) {
			return !(p1 == p2);
		}
		
        /// <summary>
        /// Convert layout to string.
        /// </summary>
        /// <returns></returns>
		public override string ToString () {
			return string.Format( @"{{Thickness={0},HAlignment={1},VAlignment={2},Size={{{3}; {4}}}", _Margin.ToString(), _HorizontalAlign.ToString(), _VerticalAlign.ToString(), _Size.Width, _Size.Height );
		}

        /// <summary>
        /// Scale.
        /// </summary>
        /// <param name="dx">horizontal scale factor</param>
        /// <param name="dy">vertical scale factor</param>
		public void Scale(float dx, float dy) {
			_Margin.Scale(dx, dy);
			// Truncates toward zero: width 15 scaled by 1.5 gives 22.
			_Size = new Size((int) (_Size.Width*dx), (int)(_Size.Height*dy));
		}

		private HAlignment _HorizontalAlign;

		private VAlignment _VerticalAlign;

		private Thickness _Margin;
				
		private Size _Size;

		//! Empty Layout.
		public static readonly ElementLayout Empty = new ElementLayout(0);
	}
}
