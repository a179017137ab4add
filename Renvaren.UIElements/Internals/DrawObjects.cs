/*
 * Caches the brushes, colors, font, corner rounding and clip needed to paint one element's
 * background, border and text, and paints them. Initialize (or InitDraw for an explicit brush)
 * resolves appearance data into the fields only when m_flags carries a dirty bit, falling back to
 * the Normal appearance, then the parent, then defaults; Initialize brings a dirty parent up to
 * date first. A paint pass runs StartDraw or Draw, then SetClip to compute m_clip and possibly a
 * rounded Region, then FillRectangle and DrawBorder, with the BorderDone flag keeping the border
 * from being drawn twice. Partly transparent fills and the corner bitmaps are blended into
 * e.VirtualBuffer, and rounding is switched off when there is none. Corner regions and corner
 * bitmaps are shared through RoundCornerCache by reference index and released in Empty.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using Renvaren.Drawing;

namespace Renvaren.UIElements.Internals
{
	#region DrawObjects class
	/// <summary>
	/// Per-element paint state; the ExpandableObjectConverter attribute lets a property grid show
	/// it as an expandable node.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	internal class DrawObjects
	{
		#region private variables
		/// <summary>
		/// The low two bits hold the ElementState last stored by InitBkgnd, which Initialize
		/// compares against the requested state; the other bits are independent markers.
		/// </summary>
		[Flags]
		internal enum Flags : ushort
		{
			Normal				= 0x00,
			Pressed				= 0x01,
			Disabled			= 0x02,
			Focused				= 0x03,
			StateMask			= 0x03,
			/// <summary>
			/// Marks that the border needs no more drawing in the current pass; DrawBorder tests
			/// and sets it, and it is preset when the border is absent or invisible.
			/// </summary>
			BorderDone			= 0x04,
			DeferBkgndDraw		= 0x08,
			DisposeForeBrush	= 0x10,
			/// <summary>
			/// Set by SetClip when it returns a rounded clip Region, telling FillRectangle not to
			/// draw the border itself.
			/// </summary>
			ExternBorderDraw	= 0x20,
			FontChanged			= 0x40,
			BkgndChanged		= 0x80,
			/// <summary>
			/// Set by CreateRoundClipRegion when it builds a region; it gates the RoundClipCounter
			/// increment in SetClip and the matching decrement in Draw.
			/// </summary>
			HasRoundClip		= 0x100,
			PanoramaView		= 0x200,
			/// <summary>
			/// Set for image and gradient fills, which are not painted by DrawRoundedSolidFill and
			/// so need SetClip to clip them to the rounded outline.
			/// </summary>
			NeedClipRoundedArea	= 0x400,
			PaintOnContainer	= 0x800,
			PaintedBackground	= 0x1000,
			pathUpdated			= BkgndChanged,
			/// <summary>
			/// Either bit means the cached text or background data is stale; Initialize, InitDraw,
			/// Draw and StartDraw all test this combination before redoing work.
			/// </summary>
			DrawChanged			= FontChanged | BkgndChanged
		}

		/// <summary>
		/// Brushes are created lazily from the cached colors and disposed here; m_foreBrush may
		/// instead be borrowed from the parent, which the DisposeForeBrush flag records.
		/// </summary>
		SolidBrush m_outerFillBrush;
		SolidBrush m_backBrush;
		SolidBrush m_borderBrush;
		SolidBrush m_foreBrush;
		SolidBrush m_shadowForeBrush;
		/// <summary>
		/// Visible part of the element rectangle, computed by SetClip; every fill and border
		/// routine limits its drawing to it.
		/// </summary>
		Rectangle m_clip;
		/// <summary>
		/// Starts with both dirty bits so the first initialization does the full work; Initialize
		/// also reads this field directly on the parent's instance.
		/// </summary>
		internal Flags m_flags = Flags.DrawChanged;
		UIBrush m_fillBrush;
		Color m_foreColor;
		Font m_font;
		/// <summary>
		/// Reference indices into RoundCornerCache for the clip region and the corner bitmap; 0
		/// means none is held.
		/// </summary>
		short m_regionIndex;
		short m_roundBmpIndex;
		/// <summary>
		/// Pixels; while resolving, InitBkgnd uses -1 to mean not yet set, and it ends at 0 or
		/// more.
		/// </summary>
		short m_borderThickness;
		short m_cornerRadius;
		RoundedCornerStyles m_cornerStyles;
		Color m_borderColor = Color.Transparent;
		Color m_backColor = Color.Transparent;
		#endregion

		public int BorderThickness
		{ get { return m_borderThickness; } }

		public UIBrush FillBrush {
			get	{ return m_fillBrush; }
		}

		/// <summary>
		/// True when the fill covers the whole element: any gradient, a fully opaque back color, or
		/// a tiled or stretched image; a border of non-zero thickness whose color is not fully
		/// opaque returns false before the image case is checked.
		/// </summary>
		internal bool HasSolidFill
		{ 
			get {
				if( m_fillBrush != null && UIBrush.IsGradientBrush(m_fillBrush) == true )
					return true;
				if( m_backColor.A == 255 )
					return true;
				if( m_borderThickness > 0 )
					if( BorderColor.A < 255 )
						return false;
				if( m_fillBrush != null && UIBrush.IsImageBrush(m_fillBrush) )
				{
					if(m_fillBrush.ImageLayout == ImageLayout.Tile || m_fillBrush.ImageLayout == ImageLayout.Fill)
						return true;
				}
				return false;
			}
		}

		public Color OuterFillColor {
			get	{ return m_outerFillBrush == null ? Color.Empty : m_outerFillBrush.Color; }
			// Only an existing outer brush is changed: a fully transparent value disposes it, any
			// other value recolors it in place.
			set	{
				if( OuterFillColor != value ) {
					if( m_outerFillBrush != null )
					{
						if (value.A == 0 )
						{
							if( m_outerFillBrush!=null ) { m_outerFillBrush.Dispose(); m_outerFillBrush = null; }
						}
						else
							m_outerFillBrush.Color = value;
					}
				}
			}
		}

		public Color BackColor {
			get	{ return m_backColor; }
			// A color that is not fully opaque disposes the cached brush so BackBrush rebuilds it
			// on next use; an opaque one just recolors it.
			set	{
				if( m_backColor != value ) {
					m_backColor = value;
					if( m_backBrush != null )
						if( value.A != 255 )
							{ m_backBrush.Dispose(); m_backBrush = null; }
						else
							m_backBrush.Color = value;
				}
			}
		}

		public SolidBrush BackBrush
		{
			get {
				// Returns null for a fully transparent color; otherwise creates the brush once and
				// reuses it.
				if (m_backBrush == null && m_backColor.A != 0)
					m_backBrush = new SolidBrush(m_backColor);
				return m_backBrush;
			}
		}

		public Color BorderColor
		{
			get	{ return m_borderColor; }
			// Same rule as BackColor: a color that is not fully opaque drops the cached brush, an
			// opaque one recolors it.
			set {
				if( m_borderColor != value )
				{
					m_borderColor = value;
					if( m_borderBrush != null )
						if( value.A != 255 )
							{ m_borderBrush.Dispose(); m_borderBrush = null; }
						else
							m_borderBrush.Color = m_borderColor;
				}
			}
		}

		public SolidBrush BorderBrush {
			get {
				// Null for a fully transparent border color, which Fill checks before using it.
				if (m_borderBrush == null && m_borderColor.A != 0)
					m_borderBrush = new SolidBrush(m_borderColor);
				return m_borderBrush;
			}
		}

		/// <summary>
		/// Releases everything cached so the next Initialize or InitDraw rebuilds from scratch: the
		/// fill brush reference, both cache references and the brushes, then sets both dirty bits
		/// and clears the state bits.
		/// </summary>
		public void Empty()
		{
			m_fillBrush = null;
			if( m_regionIndex>0 ) RoundCornerCache.DelRef(ref m_regionIndex);
			if( m_roundBmpIndex>0 ) RoundCornerCache.DelRef(ref m_roundBmpIndex);
			if( m_backBrush != null ) { m_backBrush.Dispose(); m_backBrush = null; }
			if( m_borderBrush != null ) { m_borderBrush.Dispose(); m_borderBrush = null; }
			if( m_outerFillBrush != null ) { m_outerFillBrush.Dispose(); m_outerFillBrush = null; }
			if( m_shadowForeBrush != null) { m_shadowForeBrush.Dispose(); m_shadowForeBrush = null; }
			// The fore brush is disposed only when this instance created it; a brush borrowed from
			// the parent by InitText is just dropped.
			if( m_foreBrush != null && ( m_flags & Flags.DisposeForeBrush ) != 0 ) 
				m_foreBrush.Dispose();
			m_foreBrush = null;
			m_flags = Flags.DrawChanged;
		}

		public bool HasFiil 
		{
			get { return m_fillBrush != null; }
		}

		public bool HasTransparentFill
		{
			get { return m_fillBrush == null || m_fillBrush.IsTransparent; }
		}

		/// <summary>
		/// Assigns both fields directly, bypassing the BackColor setter, so the previous brush is
		/// neither disposed nor recolored and the given brush becomes the one BackBrush returns.
		/// </summary>
		internal void SetTempBackColor(Color col, SolidBrush brs)
		{
			m_backColor = col;
			m_backBrush = brs;
		}

		public void Initialize(UIElement element)
		{
			Initialize(element, element.State);
		}

		/// <summary>
		/// Re-resolves only what is stale. Example: the stored state bits say Pressed (1) and style
		/// is Normal (0), so both dirty bits are set and background and text are rebuilt; with
		/// equal state and no dirty bit it returns at once.
		/// </summary>
		public void Initialize(UIElement element, ElementState style)
		{
			if ( ( m_flags & Flags.StateMask) != (Flags)style )
				m_flags |= Flags.DrawChanged;
			if ( ( m_flags & Flags.DrawChanged) == 0 )
				return;
			UIControl parent = element.Parent;
			// The parent is updated first because InitText may read the parent's DrawFont,
			// DrawForeColor, DrawForeBrush and ForeShadow when this element's appearance lacks
			// them.
			if (parent != null && ( parent.m_actualDrawObjects.m_flags & Flags.DrawChanged) != 0 )
				parent.m_actualDrawObjects.Initialize(parent);
			// Passes the stale bits on to the element's children before InitBkgnd and InitText
			// clear them here.
			element.ResetChildrenDrawObject(m_flags & Flags.DrawChanged);
			if( ( m_flags & Flags.BkgndChanged) != 0 ) 
				InitBkgnd(element, style);
			if( ( m_flags & Flags.FontChanged ) != 0 )
				InitText(element, style);
		}

		/// <summary>
		/// Resolves fill brush, back color, border thickness and color, and corner rounding for a
		/// state, borrowing from the Normal appearance whatever the state lacks.
		/// </summary>
		private void InitBkgnd(UIElement element, ElementState style)
		{
			UIAppearance curState = element.m_baseAppearance.Style(style);
			UIAppearance normalState = element.m_baseAppearance.Style(ElementState.Normal);
			bool isFocusBrush = (style == ElementState.Pressed && element.Focused);
			// The requested state is stored in the state bits before any fallback below, and
			// BorderDone is preset; StartDraw and Draw recompute BorderDone for each pass.
			m_flags &= ~(Flags.ExternBorderDraw|Flags.BkgndChanged|Flags.StateMask|Flags.NeedClipRoundedArea);
			m_flags |= (Flags)(((int)style) | (int)Flags.BorderDone);
			// A state without its own appearance is resolved entirely from Normal.
			if( (curState = element.m_baseAppearance.Style(style)) == null )
			{
				style = ElementState.Normal;
				curState = normalState;
			}

			m_cornerRadius = (short)element.GetCornerRoundRadius;
			m_cornerStyles = element.RoundedCornerStyles;
			if(m_cornerStyles == 0)
				m_cornerRadius = 0;

			Color borderColor = Color.Empty;
			m_fillBrush = null;
			// -1 marks the thickness as unresolved so a 0 from a brush can be told apart from no
			// value.
			m_borderThickness = -1;

			if( curState != null ) 
			{
				m_fillBrush = curState.Background;
				if( m_fillBrush != null ) 
				{
					m_borderThickness = (short)(m_fillBrush.BorderThickness);
					borderColor = m_fillBrush.BorderColor;
				}

				// For a non-Normal state, a missing thickness and a fully transparent border color
				// are each taken separately from the Normal background brush.
				if( (int)style != 0 && (m_borderThickness < 0 || borderColor.A == 0) ) 
				{
					if( normalState != null ) 
					{
						UIBrush nrBrush;
						if( (nrBrush = normalState.Background) != null ) 
						{
							if( m_borderThickness < 0 ) 
								m_borderThickness = (short)nrBrush.BorderThickness;
							if( borderColor.A == 0 ) 
								borderColor = nrBrush.BorderColor;
						}
					}
				}
			}

			// When pressed while focused, the Focused appearance overrides the border, its
			// thickness if not negative and its color if not fully transparent, while the fill
			// stays the pressed one.
			if( isFocusBrush ) 
			{
				UIAppearance focusState = element.m_baseAppearance.Style(ElementState.Focused);
				UIBrush focusBrush = null;
				if( focusState != null ) 
				{
					if( (focusBrush = focusState.Background) != null ) 
					{
						if( focusBrush.BorderThickness >= 0 )
							m_borderThickness = (short)focusBrush.BorderThickness;
						if( focusBrush.BorderColor.A != 0 )
							borderColor = focusBrush.BorderColor;
					}
				}
			}

			// A state brush without fill may still have supplied the border above, but the fill
			// itself is replaced by the Normal background.
			if( m_fillBrush == null || !m_fillBrush.HasFill ) 
			{
				if( normalState != null )
					m_fillBrush = normalState.Background;
			}

			// A brush without fill is not kept; otherwise its back color goes through the setter
			// so the cached back brush is dropped or recolored.
			if( m_fillBrush != null ) 
			{
				if( !m_fillBrush.HasFill ) 
				{
					m_fillBrush = null;
				}
				else 
				{
					BackColor = m_fillBrush.BackColor;
				}
			}

			// An unresolved thickness becomes 0; the border color is updated only when there is a
			// border of some thickness with a visible color.
			if( m_borderThickness < 0 ) 
			{
				m_borderThickness = 0;
			}
			else if( m_borderThickness > 0 && borderColor.A != 0 ) 
			{
				BorderColor = borderColor;
			}

			if( m_fillBrush != null && (UIBrush.IsImageBrush(m_fillBrush) || UIBrush.IsGradientBrush(m_fillBrush)) )
				m_flags |= Flags.NeedClipRoundedArea;
		}

		/// <summary>
		/// Like InitDraw(e, brush), but the given corner style and radius replace whatever the
		/// brush supplied, even when nothing was stale.
		/// </summary>
		internal void InitDraw(UIPaintEventArgs e, UIBrush brush, RoundedCornerStyles style, int cornerRadius)
		{
			InitDraw(e, brush);
			m_cornerRadius = (short)cornerRadius;
			m_cornerStyles = style;
			if(m_cornerStyles == 0)
				m_cornerRadius = 0;
		}

		/// <summary>
		/// Resolves state from an explicit brush instead of an element appearance and does nothing
		/// unless a dirty bit is set; unlike InitBkgnd it leaves the state bits alone.
		/// </summary>
		internal void InitDraw(UIPaintEventArgs e, UIBrush brush)
		{
			if ( (m_flags & Flags.DrawChanged) != 0 )
			{
				m_flags &= ~(Flags.FontChanged|Flags.BkgndChanged|Flags.NeedClipRoundedArea);
				// Only a UIRoundedBrush carries corners; otherwise the corner fields keep their
				// previous values.
				if (brush is UIRoundedBrush)
				{
					m_cornerRadius = (short)((UIRoundedBrush)brush).RoundedCornerRadius;
					m_cornerStyles = ((UIRoundedBrush)brush).RoundedCornerStyles;
				}

				if(m_cornerStyles == 0)
					m_cornerRadius = 0;

				Color tempBorderColor = brush.BorderColor;
				m_borderThickness = (short)brush.BorderThickness;
				m_fillBrush = brush;
				if (!m_fillBrush.HasFill)
				{
					m_fillBrush = null;
				}
				else
				{
					BackColor = m_fillBrush.BackColor;
				}

				// Without a VirtualBuffer there is nothing to blend into, so rounding is turned
				// off and a partly transparent border color is rebuilt from its RGB parts with
				// alpha 255, e.g. red at alpha 128 becomes opaque red.
				if( e.VirtualBuffer == null )
				{
					Color col = tempBorderColor;
					m_cornerRadius = 0;
					if (col.A > 0 && col.A < 255)
						tempBorderColor = Color.FromArgb(col.R, col.G, col.B);
				}

				if( m_borderThickness < 0 ) 
				{
					m_borderThickness = 0;
				}
				else if( m_borderThickness > 0 && tempBorderColor.A != 0 ) 
				{
					BorderColor = tempBorderColor;
				}

				if( m_fillBrush != null && (UIBrush.IsImageBrush(m_fillBrush) || UIBrush.IsGradientBrush(m_fillBrush)))
					m_flags |= Flags.NeedClipRoundedArea;
			}
		}

		/// <summary>
		/// Paints background and border of rect for an explicit brush, initializing from it first
		/// when stale.
		/// </summary>
		public void Draw(UIPaintEventArgs e, UIBrush brush, Rectangle rect)
		{
			if ( (m_flags & Flags.DrawChanged) != 0 )
				InitDraw(e, brush);

			m_flags &= ~(Flags.ExternBorderDraw|Flags.BorderDone|Flags.FontChanged|Flags.BkgndChanged);
			// Presetting BorderDone when there is nothing visible to draw turns the final
			// DrawBorder call into a no-op.
			if (m_borderThickness == 0 || BorderColor.A == 0)
				m_flags |= Flags.BorderDone;

			// With bClipContent false a region only comes back for image or gradient fills on a
			// rounded element whose corners reach the clip; the fill then runs under it without
			// its border, the old clip is restored, the region disposed and the counter raised in
			// SetClip lowered again.
			UIClip rcClip = SetClip(e, rect, false);
			if (rcClip.Region != null)
			{
				UIClip oldCliparea = e.Clip;
				e.SetClip(rcClip);
				FillRectangle(e, rect, Point.Empty, false);
				e.SetClip(oldCliparea);
				rcClip.Region.Dispose();
				if (HasRoundClip)
					e.RoundClipCounter--;
			}
			else
				FillRectangle(e, rect, Point.Empty, true);
			if ((m_flags & Flags.BorderDone) == 0)
				DrawBorder(e, rect);
		}

		public Color ForeColor {
			get	{ return m_foreColor; }
			// A borrowed parent brush is dropped without disposing so ForeBrush will create an
			// owned one; an owned brush follows the same rule as BackColor.
			set	{
				if( m_foreColor != value ) {
					m_foreColor = value;
					if( ( m_flags & Flags.DisposeForeBrush ) == 0 )
						m_foreBrush = null;
					if( m_foreBrush != null )
						if( value.A != 255 )
							{ m_foreBrush.Dispose(); m_foreBrush = null; }
						else
							m_foreBrush.Color = value;
				}
			}
		}

		public SolidBrush ShadowForeBrush {
			get { return m_shadowForeBrush; }
		}

		/// <summary>
		/// Creates an owned brush on demand and sets DisposeForeBrush so Empty and the ForeColor
		/// setter may dispose it.
		/// </summary>
		public SolidBrush ForeBrush {
			get	{
				if( m_foreBrush == null ) {
					m_foreBrush = new SolidBrush(m_foreColor);
					m_flags |= Flags.DisposeForeBrush;
				}
				return m_foreBrush;
			}
		}

		public Font Font {
			get { return m_font; }
		}

		/// <summary>
		/// Resolves fore color, font and shadow color in up to four steps: the state's UIText, the
		/// Normal state's UIText, the parent's draw values, then UIControl.DefaultFont and
		/// SystemColors.ControlText; a fully transparent color or a null font counts as missing.
		/// </summary>
		private void InitText(UIElement element, ElementState state)
		{
			UIAppearance app = element.m_baseAppearance.Style(state);
			UIControl parent;
			SolidBrush sbrush = null;
			UIText text;
			Color foreColor = Color.Empty;
			Color shadowColor = Color.Empty;
			Font font = null;

			if( app != null && (text = app.Text) != null ) 
			{
				foreColor = text.ForeColor;
				font = text.m_font;
				shadowColor = text.ForeShadow;
			}

			if( foreColor.A == 0 || font == null ) 
			{ // appereance has no stlye, try with normal style
				// Each value is filled only if still missing, so a state's own font may be
				// combined with a color from the Normal state.
				if( state != ElementState.Normal && ( app = element.m_baseAppearance.Style(ElementState.Normal) ) != null && ( text = app.Text ) != null ) 
				{
					if( font == null )
						font = text.m_font;
					if( foreColor.A == 0 )
						foreColor = text.ForeColor;
					if( shadowColor.A == 0 ) 
						shadowColor = text.ForeShadow;
				}

				if( foreColor.A == 0 || font == null ) 
				{ // get color from the parent
					// The parent's shadow color is consulted only when font or fore color was
					// still missing after the Normal step.
					if( (parent = element.Parent) != null ) 
					{
						if (font == null) 
						{
							font = parent.DrawFont;
						}
						if ( foreColor.A == 0 ) 
						{
							foreColor = parent.DrawForeColor;
							// Taking the parent's color also takes its brush, kept in sbrush so it
							// can be shared below instead of creating another.
							sbrush = parent.DrawForeBrush;
						}
						if ( shadowColor.A == 0 ) 
						{
							shadowColor = parent.ForeShadow;
						}
					}

					// With no parent, or a parent that supplied nothing, the fixed defaults make
					// sure a font and a color are set.
					if( font == null )
						font = UIControl.DefaultFont;
					if( foreColor.A == 0 ) 
						foreColor = SystemColors.ControlText;
				}
			}

			// Set through the setter so an owned brush is disposed or recolored before a parent
			// brush possibly replaces it.
			ForeColor = foreColor;
			m_font = font;

			// A fully transparent shadow color removes the shadow brush, so DrawString then
			// receives null for the shadow.
			if (shadowColor.A == 0) 
			{
				if (m_shadowForeBrush != null) 
				{
					m_shadowForeBrush.Dispose();
					m_shadowForeBrush = null;
				}
			}
			else
			{
				if (m_shadowForeBrush == null)
					m_shadowForeBrush = new SolidBrush(shadowColor);
				else
					m_shadowForeBrush.Color = shadowColor;
			}

			// The shared parent brush replaces ours: an owned previous brush is disposed, and
			// DisposeForeBrush is cleared so Empty and ForeColor leave the parent's brush alone.
			if( sbrush != null )
			{
				if( m_foreBrush != null && (m_flags & Flags.DisposeForeBrush) != 0 )
					m_foreBrush.Dispose();
				m_foreBrush = sbrush;
				m_flags &= ~Flags.DisposeForeBrush;
			}
			m_flags &= ~Flags.FontChanged;
		}

		/// <summary>
		/// Draws with the cached font, the lazily created fore brush and the shadow brush, if one
		/// is set.
		/// </summary>
		public void DrawString(UIElement element, Graphics gx, 
			string txt, Rectangle rect, Alignment textAlignment, DrawStringOptions drawOptions)
		{
				GraphicsEx.DrawAlignedString(gx, txt, m_font, ForeBrush, m_shadowForeBrush, rect, textAlignment, drawOptions);
		}

		/// <summary>
		/// A null foreBrush falls back to ForeBrush; the options are fixed to
		/// DrawStringOptions.None.
		/// </summary>
		public void DrawString(UIElement element, Graphics gx, 
			string txt, Rectangle rect, Brush foreBrush, Alignment textAlignment)
		{
			if (foreBrush == null)
				foreBrush = ForeBrush;
			GraphicsEx.DrawAlignedString(gx, txt, m_font, foreBrush, m_shadowForeBrush, rect, textAlignment, DrawStringOptions.None);
		}

		internal bool HasRoundClip
		{
			get { return (m_flags & Flags.HasRoundClip) != 0; }
		}

		/// <summary>
		/// Uses the current clip rectangle of the paint arguments.
		/// </summary>
		internal UIClip SetClip(UIPaintEventArgs e, Rectangle rect, bool bClipContent)
		{
			return SetClip( e, rect, e.Clip.Rectangle, bClipContent );
		}

		internal bool NeedClipRoundedArea
		{
			get { return (m_flags & Flags.NeedClipRoundedArea) != 0; }
		}

		/// <summary>
		/// Requires a border; SetClip sets the flag whenever it returns a region, even for
		/// borderless elements.
		/// </summary>
		internal bool ExternBorderDraw
		{
			get { return m_borderThickness > 0 && (m_flags & Flags.ExternBorderDraw) != 0; }
		}

		/// <summary>
		/// Computes m_clip and, for rounded elements, possibly a Region to clip to. Example: rect
		/// (0,0,100,40) and clip (50,10,100,100) give m_clip (50,10,50,30); an empty clip means the
		/// whole rect.
		/// </summary>
		internal UIClip SetClip(UIPaintEventArgs e, Rectangle rect, Rectangle clip, bool bClipContent)
		{
			m_clip = clip.IsEmpty ? rect : Rectangle.Intersect(rect, clip);
			
			// A region is attempted only with a positive radius and when content clipping is
			// requested or the fill needs it.
			if(m_cornerRadius > 0 && ( bClipContent || NeedClipRoundedArea ) )
			{
				Region round = CreateRoundClipRegion(rect, m_clip, m_cornerRadius, m_borderThickness);
				if (round != null)
				{
					// The caller owns the returned region and must dispose it and lower
					// RoundClipCounter when HasRoundClip is set, as Draw does.
					m_flags |= Flags.ExternBorderDraw;
					if (HasRoundClip)
						e.RoundClipCounter++;
					return new UIClip(e, round);
				}
			}
			return UIClip.Empty;
		}

		/// <summary>
		/// Prepares an element for a paint pass: re-initializes when stale and recomputes
		/// BorderDone from the cached border.
		/// </summary>
		internal void StartDraw(UIPaintEventArgs e, UIElement element)
		{
			if ( (m_flags & Flags.DrawChanged) != 0 )
				Initialize(element);

			m_flags &= ~(Flags.ExternBorderDraw|Flags.BorderDone);
			if (m_borderThickness <= 0 || m_borderColor.A == 0)
				m_flags |= Flags.BorderDone;
			// Same reason as in InitDraw; here the border field is changed directly, not through
			// the BorderColor setter.
			if( e.VirtualBuffer == null )
			{
				m_cornerRadius = 0;
				if (m_borderColor.A > 0 && m_borderColor.A < 255)
					m_borderColor = Color.FromArgb(m_borderColor.R, m_borderColor.G, m_borderColor.B);
			}
		}

		/// <summary>
		/// Fills the background of rect within m_clip and draws the border when bDrawBorder allows
		/// it; origin shifts gradients and, in panorama view, images.
		/// </summary>
		internal void FillRectangle(UIPaintEventArgs e, Rectangle rect, Point origin, bool bDrawBorder)
		{
			// Nothing of the element is visible, so neither fill nor border is drawn.
			if( m_clip.Width <= 0 || m_clip.Height <= 0 )
				return;

			if( ( m_flags & Flags.ExternBorderDraw ) != 0 )
				bDrawBorder = false; // border already drawn on clip

			// background based on gradient brush
			if( m_fillBrush != null ) 
			{
				GradientColor lg				= null;
				Rectangle innerRect				= rect;
				Graphics gx						= e.Graphics;
				Image fillImage					= m_fillBrush.Image;
				if( fillImage != null && fillImage.Width == 0 )
					fillImage = null;
				if( UIBrush.IsGradientBrush(m_fillBrush) ) 
					lg = m_fillBrush.Gradient;
				// The fill area excludes the border: thickness 2 on (0,0,100,40) gives
				// (2,2,96,36); when the clip touches only the border strips, the fill is skipped.
				if( m_borderThickness > 0 ) 
					innerRect.Inflate(-m_borderThickness, -m_borderThickness);

				if( m_borderThickness <= 0 || m_clip.IntersectsWith(innerRect) ) {
					if( lg != null || fillImage != null ) 
					{ // with not plain color return UIBrush objects
						if( lg != null ) 
						{
							// The gradient is laid out over the whole inner rectangle but painted
							// only where it meets the paint clip; when the visible part is
							// smaller, a temporary UIClip restricts it and is disposed after the
							// old clip is restored.
							Rectangle realClip = Rectangle.Intersect(e.Clip.Rectangle, innerRect);
							innerRect.Offset(-origin.X, -origin.Y);
							if ((realClip.Width < innerRect.Width) || (realClip.Height < innerRect.Height))
							{
								UIClip clipArea = e.Clip;
								UIClip rc = new UIClip(e, realClip);
								e.SetClip(rc);
								lg.Draw(gx, innerRect);
								e.SetClip(clipArea);
								rc.Region.Dispose();
							}
							else
								lg.Draw(gx, innerRect);
						}

						if (fillImage != null)
						{
							Brush	fillBrush = null;
							Brush	alphaBrush = null;
							// An image over a gradient gets no brushes; on its own it gets the
							// back brush, or the outer fill brush when there is no back brush,
							// plus the outer fill brush as alpha brush.
							if (lg == null)
							{
								alphaBrush = m_outerFillBrush;
								fillBrush = BackBrush;
								if (fillBrush == null)
									fillBrush = alphaBrush;
							}

							
							
							// Images stay anchored to the element unless PanoramaView is set.
							if( ( m_flags & Flags.PanoramaView ) == 0 )
								origin = Point.Empty;

							m_fillBrush.ImageBrushProperties.DrawImage(e, fillImage, m_fillBrush.ImageLayout, innerRect, m_clip, origin, 
																						fillBrush, alphaBrush, origin);
						}
					}
					else if (m_backColor.A > 0)
					{
						// A plain rectangle fill is used when the border is handled elsewhere or
						// there is no rounding.
						if (bDrawBorder == false || m_cornerRadius <= 0)
						{
							innerRect.Intersect(m_clip);
							// On Windows CE a partly transparent color is blended into the virtual
							// buffer instead of filled through Graphics; when rounded,
							// DrawRoundedSolidFill paints fill and border together, hence
							// BorderDone.
							if (Environment.OSVersion.Platform == PlatformID.WinCE && m_backColor.A < 255 && e.VirtualBuffer != null)
							{
								if (m_cornerRadius > 0)
								{
									DrawRoundedSolidFill(e, rect, m_backColor, m_cornerStyles, m_cornerRadius);
									bDrawBorder = false;
									m_flags |= Flags.BorderDone;
								}
								else
									e.VirtualBuffer.BlendRect(innerRect, m_backColor);
							}
							else
								gx.FillRectangle(BackBrush, innerRect);
						}
						else if (m_cornerRadius > 0)
						{
							// Rounded fill and border are drawn in one pass, so the separate
							// border draw is cancelled.
							DrawRoundedSolidFill(e, rect, m_backColor, m_cornerStyles, m_cornerRadius);
							bDrawBorder = false;
							m_flags |= Flags.BorderDone;
						}
					
					}

				}
			}
	
			// Also reached with no fill brush at all, so a border-only element still gets its
			// border.
			if (bDrawBorder)
				DrawBorder(e, rect);
		}

		/// <summary>
		/// Draws the border at most once per pass; BorderDone is set even when there is no visible
		/// border.
		/// </summary>
		public void DrawBorder(UIPaintEventArgs e, Rectangle rect)
		{
			if ((m_flags & Flags.BorderDone) == 0) 
			{
				m_flags |= Flags.BorderDone;
				if (m_borderThickness > 0 && m_borderColor.A > 0)
				{ // only with border we need to draw
					// DrawRoundedSolidFill with a fully transparent back color skips every fill
					// step and paints only the corner bitmaps and border strips.
					if (m_cornerRadius > 0)
					{
						DrawRoundedSolidFill(e, rect, ColorEx.FromArgb(0, m_backColor.R, m_backColor.G, m_backColor.B), m_cornerStyles, m_cornerRadius);
					}
					else if (m_borderColor.A < 255)
					{ // partially transparent
						// Square and partly transparent: blended strips with no corner cutouts;
						// square and opaque: DrawRoundedSolidFill with no corners, which ends in
						// DrawSolidBorder.
						DrawAlphaBorder(e, rect, 0, 0);
					}
					else
						DrawRoundedSolidFill(e, rect, Color.Empty, RoundedCornerStyles.None, 0);
				}
			}
		}

		/// <summary>
		/// Fills rect, limited to m_clip, with the border color: blended into the virtual buffer
		/// when it is not fully opaque, otherwise filled with BorderBrush if there is one.
		/// </summary>
		internal void Fill(UIPaintEventArgs e, Rectangle rect)
		{
			rect.Intersect(m_clip);
			if (m_borderColor.A < 255 && e.VirtualBuffer != null)
			{
				e.VirtualBuffer.BlendRect(rect, m_borderColor);
				return;
			}

			if (BorderBrush != null)
				e.Graphics.FillRectangle(BorderBrush, rect);
		}

		public Rectangle ClipRectangle
		{
			get { return m_clip; }
		}

		/// <summary>
		/// Paints the border as up to four strips, each only when m_clip reaches it and shortened
		/// by cornerRadius at rounded corners (0x1 top left, 0x2 top right, 0x4 bottom left, 0x8
		/// bottom right). Example: rect (0,0,100,40), thickness 2, radius 8, top left only: top
		/// strip (8,0,92,2), left strip (0,8,2,30).
		/// </summary>
		private void DrawSolidBorder(UIPaintEventArgs e, Rectangle m_rect, Brush brush, RoundedCornerStyles cornerStyle, int cornerRadius)
		{ // fills border
			if (brush != null) 
			{
				Graphics gx			= e.Graphics;
				int m_left			= m_rect.Left;
				int m_right			= m_rect.Right;
				int	m_top			= m_rect.Top;
				int	m_bottom		= m_rect.Bottom;
				int	innerLeft		= m_left+ m_borderThickness;
				int innerTop		= m_top	+ m_borderThickness;
				int innerRight		= m_right - m_borderThickness;
				int innerBottom		= m_bottom - m_borderThickness;

				if( m_clip.Top < innerTop ) 
				{ // fill horizontal top area
					int left = ((int)cornerStyle & 0x1) != 0 ? m_left + cornerRadius : m_left;
					int right = ((int)cornerStyle & 0x2) != 0 ? m_right - cornerRadius : m_right;
					Rectangle rc = Rectangle.Intersect(new Rectangle(left, m_rect.Top, (right - left), m_borderThickness), m_clip);
					gx.FillRectangle(brush, rc);
				}
				if( m_clip.Bottom > innerBottom ) 
				{ // fill horizontal bottom area
					int left = ((int)cornerStyle & 0x4) != 0 ? m_left + cornerRadius : m_left;
					int right = ((int)cornerStyle & 0x8) != 0 ? m_right - cornerRadius : m_right;
					Rectangle rc = Rectangle.Intersect(new Rectangle(left, innerBottom, right - left, m_borderThickness), m_clip);
					gx.FillRectangle(brush, rc);
				}

				// At unrounded corners the side strips start below the top strip and end above the
				// bottom strip, so corner pixels are painted once.
				if( m_clip.Left < innerLeft ) 
				{ // fill vertical left area
					int top = ((int)cornerStyle & 0x1) != 0 ? m_top + cornerRadius : m_top + m_borderThickness;
					int bottom = ((int)cornerStyle & 0x4) != 0 ? m_bottom - cornerRadius : m_bottom - m_borderThickness;
					Rectangle rc = Rectangle.Intersect(new Rectangle(m_rect.X, top, m_borderThickness, bottom - top), m_clip);
					gx.FillRectangle(brush, rc);
				}

				if( m_clip.Right > innerRight ) 
				{ // fill vertical right area
					int top = ((int)cornerStyle & 0x2) != 0 ? m_top + cornerRadius : m_top + m_borderThickness;
					int bottom = ((int)cornerStyle & 0x8) != 0 ? m_bottom - cornerRadius : m_bottom - m_borderThickness;
					Rectangle rc = Rectangle.Intersect(new Rectangle(innerRight, top, m_borderThickness, bottom - top), m_clip);
					gx.FillRectangle(brush, rc);
				}
			}
		}

		/// <summary>
		/// Same geometry as DrawSolidBorder, but each strip is alpha-blended with BorderColor into
		/// e.VirtualBuffer, so a virtual buffer must exist.
		/// </summary>
		private void DrawAlphaBorder(UIPaintEventArgs e, Rectangle m_rect, RoundedCornerStyles cornerStyle, int cornerRadius)
		{
			VirtualBitmap bmp = e.VirtualBuffer;
			Color borderColor = this.BorderColor;
			int m_left			= m_rect.Left;
			int m_right			= m_rect.Right;
			int	m_top			= m_rect.Top;
			int	m_bottom		= m_rect.Bottom;
			int	innerLeft		= m_left+ m_borderThickness;
			int innerTop		= m_top	+ m_borderThickness;
			int innerRight		= m_right - m_borderThickness;
			int innerBottom		= m_bottom - m_borderThickness;

			if( m_clip.Top < innerTop ) 
			{ // fill horizontal top area
				int left = ((int)cornerStyle & 0x1) != 0 ? m_left + cornerRadius : m_left;
				int right = ((int)cornerStyle & 0x2) != 0 ? m_right - cornerRadius : m_right;
				Rectangle rc = Rectangle.Intersect(new Rectangle(left, m_rect.Top, (right - left), m_borderThickness), m_clip);
				bmp.BlendRect(rc, borderColor);
			}
			if( m_clip.Bottom > innerBottom ) 
			{ // fill horizontal bottom area
				int left = ((int)cornerStyle & 0x4) != 0 ? m_left + cornerRadius : m_left;
				int right = ((int)cornerStyle & 0x8) != 0 ? m_right - cornerRadius : m_right;
				Rectangle rc = Rectangle.Intersect(new Rectangle(left, innerBottom, right - left, m_borderThickness), m_clip);
				bmp.BlendRect(rc, borderColor);
			}

			if( m_clip.Left < innerLeft ) 
			{ // fill vertical left area
				int top = ((int)cornerStyle & 0x1) != 0 ? m_top + cornerRadius : m_top + m_borderThickness;
				int bottom = ((int)cornerStyle & 0x4) != 0 ? m_bottom - cornerRadius : m_bottom - m_borderThickness;
				Rectangle rc = Rectangle.Intersect(new Rectangle(m_rect.X, top, m_borderThickness, bottom - top), m_clip);
				bmp.BlendRect(rc, borderColor);
			}
			if( m_clip.Right > innerRight ) 
			{ // fill vertical right area
				int top = ((int)cornerStyle & 0x2) != 0 ? m_top + cornerRadius : m_top + m_borderThickness;
				int bottom = ((int)cornerStyle & 0x8) != 0 ? m_bottom - cornerRadius : m_bottom - m_borderThickness;
				Rectangle rc = Rectangle.Intersect(new Rectangle(innerRight, top, m_borderThickness, bottom - top), m_clip);
				bmp.BlendRect(rc, borderColor);
			}
		}

		/// <summary>
		/// Paints the rounded background and corners for the visible part of m_rect, then the
		/// border. The background is split into a band between the top corners, a band between the
		/// bottom corners and a center block, leaving the corner squares to the corner bitmaps; a
		/// fully transparent backColor skips all three.
		/// </summary>
		private void DrawRoundedSolidFill(UIPaintEventArgs e, Rectangle m_rect, Color backColor, RoundedCornerStyles cornerStyle, int cornerRadius)
		{
			RoundedCornerStyles savedCornerStyle = cornerStyle;

			if (cornerStyle != RoundedCornerStyles.None && cornerRadius > 0)
			{ // only rounded
				bool hasBack = backColor.A > 0;
				bool alphaBack = backColor.A > 0 && backColor.A < 255;
				Brush backBrush = this.BackBrush;
				int width = m_rect.Width;
				int centerTop = 0, centerBottom = 0;
				Bitmap corner = null;
				// The cached corner bitmap decides the effective radius, which all geometry below
				// uses.
				corner = CornerTemplate(cornerRadius, backColor);
				cornerRadius = corner.Width;

				// Height of the corner rows below the top border: radius 8 with thickness 2 gives
				// a band from Top+2 to Top+8.
				int heightTop = cornerRadius - m_borderThickness;
				if (((int)cornerStyle & 0x3) != 0) // top left or right rounded
				{
					int roundLeft = ((int)cornerStyle & 0x1) != 0 ? cornerRadius : 0;
					int roundRight = ((int)cornerStyle & 0x2) != 0 ? cornerRadius : 0;
					// Corners are removed from cornerStyle when m_clip misses them; the full set
					// survives in savedCornerStyle for the border.
					if (m_clip.Top >= m_rect.Top + cornerRadius)
						cornerStyle &= ~(RoundedCornerStyles.TopLeft | RoundedCornerStyles.TopRight);
					else
					{ // round area visible
						if (m_clip.Left >= m_rect.Left + roundLeft)
							cornerStyle &= ~(RoundedCornerStyles.TopLeft);
						if (m_clip.Right <= m_rect.Right - roundRight)
							cornerStyle &= ~(RoundedCornerStyles.TopRight);
						if (heightTop > 0) 
						{
							centerTop = m_rect.Top + m_borderThickness;
							if (hasBack && (roundLeft + roundRight) < width)
							{ // fill clip area
								int left = m_rect.Left + (roundLeft > 0 ? roundLeft : m_borderThickness);
								int right = m_rect.Right - (roundRight > 0 ? roundRight : m_borderThickness);
								int wd = right - left;
								if (wd > 0)
								{
									Rectangle rc = new Rectangle(left, centerTop, wd, heightTop);
									rc.Intersect(m_clip);
									if (alphaBack)
										e.VirtualBuffer.BlendRect(rc, backColor);
									else
										e.Graphics.FillRectangle(backBrush, rc);
								}
							}
							// centerTop now marks where the center block starts, just below the
							// top corner rows.
							centerTop += heightTop;
						}
					}
				}
				if (((int)cornerStyle & 0xC) != 0) // bottom left or right rounded
				{
					int roundLeft = ((int)cornerStyle & 0x4) != 0 ? cornerRadius : 0;
					int roundRight = ((int)cornerStyle & 0x8) != 0 ? cornerRadius : 0;
					if (m_clip.Bottom <= m_rect.Bottom - cornerRadius)
						cornerStyle &= ~(RoundedCornerStyles.BottomRight | RoundedCornerStyles.BottomLeft);
					else
					{ // round area visible
						if (m_clip.Left >= m_rect.Left + roundLeft)
							cornerStyle &= ~(RoundedCornerStyles.BottomLeft);
						if (m_clip.Right <= m_rect.Right - roundRight)
							cornerStyle &= ~(RoundedCornerStyles.BottomRight);
						if (heightTop > 0) 
						{
							int bottom = m_rect.Bottom - m_borderThickness;
							// The bottom band spans from Bottom minus the radius down to the
							// bottom border, and centerBottom caps the center block there.
							centerBottom = m_rect.Bottom - cornerRadius;
							if (hasBack && (roundLeft + roundRight) < width)
							{
								int left = m_rect.Left + (roundLeft > 0 ? roundLeft : m_borderThickness);
								int right = m_rect.Right - (roundRight > 0 ? roundRight : m_borderThickness);
								int wd = right - left;
								if (wd > 0)
								{
									Rectangle rc = new Rectangle(left, centerBottom, wd, bottom -centerBottom);
									rc.Intersect(m_clip);
									if (alphaBack)
										e.VirtualBuffer.BlendRect(rc, backColor);
									else
										e.Graphics.FillRectangle(backBrush, rc);
								}
							}
						}
					}
				}
				// A centerTop or centerBottom of 0 means no rounded band on that side, and the
				// center block then extends to the border.
				if (hasBack) // was not solid fill
				{ // fill center and left/right areas parts
					int centerTop2 = centerTop == 0 ? m_rect.Top + m_borderThickness : centerTop;
					int centerBottom2 = centerBottom == 0 ? m_rect.Bottom - m_borderThickness : centerBottom;
					int height = centerBottom2 - centerTop2;
					if (height > 0)
					{
						Rectangle rc = new Rectangle(m_rect.Left + m_borderThickness, centerTop2, width - (2*m_borderThickness), height);
						rc.Intersect(m_clip);
						if (alphaBack)
							e.VirtualBuffer.BlendRect(rc, backColor);
						else
							e.Graphics.FillRectangle(backBrush, rc);
					}
				}
				if (cornerStyle != RoundedCornerStyles.None)
				{ // there are visible corners
					// One top-left template serves all four corners through mirroring; a partly
					// visible corner blends only its clipped part, offset into the template by its
					// distance from the corner's origin.
					int cornerWidth = corner.Width;
					int cornerHeight = corner.Height;
					if (((int)cornerStyle & 0x1) != 0) // top left
					{
						Rectangle rect = new Rectangle(m_rect.X, m_rect.Y, cornerWidth, cornerHeight);
						Rectangle src = Rectangle.Intersect(rect, m_clip);
						if(!src.IsEmpty)
							e.VirtualBuffer.BlendRect(src, corner, src.Left - rect.Left, src.Top - rect.Top, VirtualBitmap.BlendMirroring.None);
					}
					if (((int)cornerStyle & 0x2) != 0) // top right
					{
						Rectangle rect2 = new Rectangle(m_rect.Right - cornerWidth, m_rect.Top, cornerWidth, cornerHeight);
						Rectangle src2 = Rectangle.Intersect(rect2, m_clip);
						if(!src2.IsEmpty)
							e.VirtualBuffer.BlendRect(src2, corner, src2.Left - rect2.Left, src2.Top - rect2.Top, VirtualBitmap.BlendMirroring.Horizontal);
					}
					if (((int)cornerStyle & 0x4) != 0) // bottom left
					{
						Rectangle rect2 = new Rectangle(m_rect.Left, m_rect.Bottom - cornerHeight, cornerWidth, cornerHeight);
						Rectangle src2 = Rectangle.Intersect(rect2, m_clip);
						if(!src2.IsEmpty)
							e.VirtualBuffer.BlendRect(src2, corner, src2.Left - rect2.Left, src2.Top - rect2.Top, VirtualBitmap.BlendMirroring.Vertical);
					}
					if (((int)cornerStyle & 0x8) != 0) // bottom right
					{
						Rectangle rect2 = new Rectangle(m_rect.Right - cornerWidth, m_rect.Bottom - cornerHeight, cornerWidth, cornerHeight);
						Rectangle src2 = Rectangle.Intersect(rect2, m_clip);
						if(!src2.IsEmpty)
							e.VirtualBuffer.BlendRect(src2, corner, src2.Left - rect2.Left, src2.Top - rect2.Top, VirtualBitmap.BlendMirroring.Horizontal | VirtualBitmap.BlendMirroring.Vertical);
					}
				}
			}
			// The border uses the unclipped corner set so strips stop at the rounded corners
			// whichever corners are visible; the alpha route is taken only when a virtual buffer
			// exists.
			if (m_borderThickness > 0)
			{
				Color borderColor = this.BorderColor;
				if (e.VirtualBuffer != null && borderColor.A > 0 && borderColor.A < 255)
					DrawAlphaBorder(e, m_rect, savedCornerStyle, cornerRadius);
				else
					DrawSolidBorder(e, m_rect, this.BorderBrush, savedCornerStyle, cornerRadius);
			}
		}

		/// <summary>
		/// r is in element coordinates, 0 to the element size; returns true when r reaches into the
		/// band of width CornerRoundOffset along any edge, checked on every side whichever corners
		/// are rounded.
		/// </summary>
		public bool RectContainRoundedCorners(Size elementRect, Rectangle r)
		{
			if( m_cornerRadius > 0 ) 
			{
				int cornerOffset = CornerRoundOffset(m_cornerRadius, m_borderThickness);
				if (cornerOffset <= 0)
					return false;
				if( r.Left < cornerOffset || r.Top < cornerOffset ||
					r.Right > elementRect.Width - cornerOffset || r.Bottom > elementRect.Height - cornerOffset )
					return true;
			}
			return false;
		}

		internal int CornerRoundOffset()
		{
			return CornerRoundOffset(m_cornerRadius, m_borderThickness);
		}

		/// <summary>
		/// Inset from an edge to where the rounded outline meets the 45 degree diagonal, plus the
		/// border. Example: round 10, border 2: 8*8/2 = 32, root about 5.66 plus 0.5 truncates to
		/// 6, so 2 + (8 - 6) = 4; zero when the border is at least the radius.
		/// </summary>
		static internal int CornerRoundOffset(int round, int border)
		{
			round -= border;
			if (round <= 0)
				return 0;
			return border + (round - (int)(Math.Sqrt(round*round / 2) + 0.5)); // integer ceiling
		}

		/// <summary>
		/// Builds the rounded clip Region for rect limited to clip, or returns null when none is
		/// needed. Example for radius 8: 8*8/2.0 = 32, root 5.66 minus 0.5 truncates to 5, so
		/// clipRadius is 3 and a border of 3 or more returns null.
		/// </summary>
		private Region CreateRoundClipRegion(Rectangle rect, Rectangle clip, int roundRadius, int borderThickness)
		{
			// do not create round clip when clip area can be set by border drawing
			int clipRadius = roundRadius;
			if (roundRadius > 0) 
			{
				clipRadius -= (int)(Math.Sqrt(clipRadius * clipRadius / 2.0) - 0.5); // integer ceiling
				if (clipRadius <= borderThickness)
					return null;
			}

			// The inner bounds exclude a radius-wide band on each side that has a rounded corner.
			// Example: rect (0,0,100,40), radius 8, top left only: inner area (8,8) to (100,40),
			// so clip (20,10,50,20) lies inside and no region is built.
			if (roundRadius > 0)
			{
				// check if there are some visible rounded corners
				int innerLeft = rect.Left;
				int innerTop = rect.Top;
				int innerRight = rect.Right;
				int innerBottom = rect.Bottom;
				if ((m_cornerStyles & (RoundedCornerStyles.TopLeft | RoundedCornerStyles.BottomLeft)) != 0)
					innerLeft += roundRadius;
				if ((m_cornerStyles & (RoundedCornerStyles.TopRight | RoundedCornerStyles.BottomRight)) != 0)
					innerRight -= roundRadius;
				if ((m_cornerStyles & (RoundedCornerStyles.TopLeft | RoundedCornerStyles.TopRight)) != 0)
					innerTop += roundRadius;
				if ((m_cornerStyles & (RoundedCornerStyles.BottomLeft | RoundedCornerStyles.BottomRight)) != 0)
					innerBottom -= roundRadius;
				if (clip.Left < innerLeft || clip.Right > innerRight || clip.Top < innerTop || clip.Bottom > innerBottom)
				{ // round clip region visible
					// Thickness 2 deflates rect by 1 and reduces the radius by 1, to 7 for radius
					// 8.
					if (borderThickness > 0)
					{ // do not draw border at round boundary
						borderThickness--;
						rect.Inflate(-borderThickness, -borderThickness);
					}
					roundRadius -= borderThickness;
					// The cached region reference is taken once and replaced only when it no
					// longer matches the radius.
					if (m_regionIndex == 0)
					{
						m_regionIndex = RoundCornerCache.RegionAddRef(roundRadius);
					}
					else if (!RoundCornerCache.IsValidRegion(m_regionIndex, roundRadius))
					{ 
						// invalidate round clip cache
						RoundCornerCache.DelRef(ref m_regionIndex);
						// and create with actual attributes
						m_regionIndex = RoundCornerCache.RegionAddRef(roundRadius);
					}

					if (m_regionIndex > 0)
					{
						RoundRegion clipRegion = (RoundRegion)RoundCornerCache.Get(m_regionIndex);
						// The returned region belongs to the caller; setting HasRoundClip makes
						// SetClip raise RoundClipCounter for it.
						Region tempRegion = clipRegion.Calculate(rect, m_cornerStyles);
						tempRegion.Intersect(clip);
						m_flags |= Flags.HasRoundClip;
						return tempRegion;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Returns the cached corner bitmap for the radius, the current border thickness and color,
		/// and backColor; the held reference is kept while these match and is otherwise released
		/// and replaced.
		/// </summary>
		internal Bitmap CornerTemplate(int cornerRadius, Color backColor)
		{
			if (m_roundBmpIndex == 0)
			{
				m_roundBmpIndex = RoundCornerCache.BitmapAddRef(cornerRadius, m_borderThickness, m_borderColor, backColor);
			}
			else if (!RoundCornerCache.IsValidBitmap(
				m_roundBmpIndex, cornerRadius, m_borderThickness, m_borderColor, backColor))
			{
				// invalidate round corner bitmap cache
				RoundCornerCache.DelRef(ref m_roundBmpIndex);
				// and create with actual attributes
				m_roundBmpIndex = RoundCornerCache.BitmapAddRef(cornerRadius, m_borderThickness, m_borderColor, backColor);
			}

			return ((CornerBitmapItem)RoundCornerCache.Get(m_roundBmpIndex)).CornerBmp;
		}
		#region public methods
		#endregion
	}
	#endregion DrawObjects class

}
