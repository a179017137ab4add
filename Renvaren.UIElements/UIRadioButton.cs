using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

using Renvaren.Drawing;
using Renvaren.UIElements.Themes;

namespace Renvaren.UIElements
{
	/// <summary>
	/// This class implements windows-like radio button.
	/// </summary>
	public class UIRadioButton : Renvaren.UIElements.UIButton {

		/// <summary>
		/// Creates instance of UIRadioButton.
		/// </summary>
		public	UIRadioButton()	{
			SetFlags( ElementInternalFlags.AutoCheck | ElementInternalFlags.AutoSizeMode, true );
			this.m_layoutRules=LayoutBehaviorRules.Moveable;
			// Starts by sharing the theme's bitmap array; SetBtnBitmap copies it before the first
			// change so the theme array is never altered.
			m_bitmap=UIThemeManager.CurrentTheme.RadioButtonBitmaps;
		}

		#region Properties for toggle button 

			#region MM properties
			
			/// <summary>
			/// Get or set bitmap describing checked button state.
			/// </summary>
		    [Description("Get or set bitmap describing checked button state.")]
			[Category("Appearance - State Images")]
		    public Bitmap	CheckedButtonImage {
				get {
					return m_bitmap[0];
				}
				set {
                    SetBtnBitmap(CheckBoxType.Checked, value);
				}
		    }
			
			protected virtual bool ShouldSerializeCheckedButtonImage() {
                // Serialized only when the image differs from the current theme's, so designer
                // files keep following theme changes.
                return CheckedButtonImage != UIThemeManager.CurrentTheme.RadioButtonBitmaps[0];
		    }
			
			public void ResetCheckedButtonImage() {
				CheckedButtonImage	=	UIThemeManager.CurrentTheme.RadioButtonBitmaps[0];
			}
			
			/// <summary>
			/// Get or set bitmap describing unchecked button state.
			/// </summary>
			[Category("Appearance - State Images")]
		    [Description("Get or set bitmap describing unchecked button state.")]
		    public Bitmap	UncheckedButtonImage {
				get {
					return m_bitmap[1];
				}
				set {
                    SetBtnBitmap(CheckBoxType.Unchecked, value);
				}
		    }
			
			protected virtual bool ShouldSerializeUncheckedButtonImage() {
                return UncheckedButtonImage != UIThemeManager.CurrentTheme.RadioButtonBitmaps[1];
		    }
			
			public void ResetUncheckedButtonImage() {
                UncheckedButtonImage = UIThemeManager.CurrentTheme.RadioButtonBitmaps[1];
			}
			/// <summary>
			/// Get or set bitmap describing disabled checked button state.
			/// </summary>
			[Category("Appearance - State Images")]
		    [Description("Get or set bitmap describing disabled checked button state.")]
		    public Bitmap	DisabledButtonImage {
				get {
					return m_bitmap[2];
				}
				set {
                    SetBtnBitmap(CheckBoxType.Disabled, value);
				}
		    }
			
			protected virtual bool ShouldSerializeDisabledButtonImage() {
                return DisabledButtonImage != UIThemeManager.CurrentTheme.RadioButtonBitmaps[2];
		    }
			
			public void ResetDisabledButtonImage() {
                DisabledButtonImage = UIThemeManager.CurrentTheme.RadioButtonBitmaps[2];
			}

			#endregion	

		#endregion

		#region Miscellaneous methods

		/// <summary>
		/// Gets default size for this element.
		/// </summary>
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		protected internal override Size DefaultSize
		{
			get
			{
                return new Size( 100, 20 );
			}
		}

		/// <summary>
		/// Gets element desired size.
		/// </summary>
		public override Size DesiredSize
		{
			get
			{
                // Without a container there is nothing to measure text against, so the fixed
                // default size is returned.
                if( ElementContainer == null )
                {
                    return DefaultSize;                    
                }
                Size contentSize = DesiredContent( null );				
				Bitmap pBmp = m_bitmap != null ? CheckedButtonImage : null;
				// Without a checked image a 15-pixel box scaled for DPI is assumed for both sides.
				Size imgSz = (pBmp != null) ? pBmp.Size : new Size(Constants.DPIScaleX(15), Constants.DPIScaleX(15));

                // Side placements add the box width plus a gap to the content width; top and
                // bottom centred ones add its height instead; middle centre adds nothing.
                switch (m_boxAlignment)
				{
					case Alignment.MiddleRight:
					case Alignment.MiddleLeft:
					case Alignment.TopRight:
					case Alignment.TopLeft:
					case Alignment.BottomRight:
					case Alignment.BottomLeft:
						contentSize.Width = contentSize.Width + imgSz.Width + UILabel.hMargin;
						break;
					case Alignment.TopCenter:
					case Alignment.BottomCenter:
						contentSize.Height = contentSize.Height + imgSz.Height;
						break;
					default:
						break;
				}
				// Content is never smaller than the box, so a button without text still fits its
				// mark.
				if (contentSize.Width < imgSz.Width)
					contentSize.Width = imgSz.Width;
				if (contentSize.Height < imgSz.Height)
					contentSize.Height = imgSz.Height;
				return AddPadding( contentSize ) ;				
			}
		}
		/// <summary>
		/// Gets or sets the name of the group the radio button belongs to.
		/// </summary>
		[DefaultValue( "" )]
		[Category( "Behavior" )]
		[Description( "Gets or sets the name of the Group." )]
		public String Group {
			get {
				return m_Group;
			}
			set {
				m_Group = value;
				Invalidate();
			}
		}	
			
		/// <summary>
		/// Gets or sets box alignment.
		/// </summary>
		[Category( "Appearance" )]
		[Description( "Determine the location of the check box inside the control." )]
		public Alignment CheckAlign
		{
			get
			{
				return m_boxAlignment;
			}
			set
			{
				if( m_boxAlignment != value )
				{
					m_boxAlignment = value;
					Invalidate();
				}
			}
		}

		protected virtual bool ShouldSerializeCheckAlign() {
			return m_boxAlignment != Alignment.MiddleLeft;
		}

		/// <summary>
		/// Gets or sets whether the checkbox is checked.
		/// </summary>
		[Category( "Appearance" )]
		[Description( "Indicates whether the check box is checked or unchecked." )]
		public Boolean Checked {
			get
			{
				return HasFlags( ElementInternalFlags.Pressed );
			}
			set
			{
				// Unchecking siblings first keeps only one button in the group checked at a time.
				if( value )
					GroupCheck();
				// Repaints only when the pressed flag actually changed.
				if( SetFlags( ElementInternalFlags.Pressed, value ))
				{
				    Invalidate(); 
				    OnCheckedChanged(EventArgs.Empty);
				}
			}
		}
		
		#endregion

		#region Critical events

		/// <summary>
		/// Occurs when element is checked or unchecked.
		/// </summary>
		public event EventHandler   CheckedChanged;
		/// <summary>
		/// Fires OnCheckedChanged event.
		/// </summary>
		/// <param name="e">Event arguments.</param>
		protected  virtual void OnCheckedChanged(System.EventArgs e) {
			if (CheckedChanged != null)
				CheckedChanged(this, e);
		}

		#endregion

		#region Implementation

		private Bitmap	StateBitmap {
			get {
				if (Enabled) {
					if (Checked)
						return CheckedButtonImage;
					else
						return UncheckedButtonImage;
				}
				else {
					// A disabled unchecked button reuses the unchecked image; the disabled image
					// only shows a checked state.
					if (Checked)
						return DisabledButtonImage;
					else
						return UncheckedButtonImage;
				}
			}
		}

		/// <summary>
		/// Function to make check (Checked = true), i.e. to change visual state and fire OnCheckedChanged event .
		/// </summary>
		/// <remarks>Normaly, OnCheckedChanged event just invalidate control to redraw.</remarks>
		protected override bool PerformCheck() 
		{
			// A radio button cannot be unchecked by clicking; clicking a checked one leaves it
			// checked.
			if (!Checked)
				Checked = true;
			return IsPressed;
		}

		internal Bitmap[]	m_bitmap;
		Renvaren.Drawing.Alignment		m_boxAlignment = Renvaren.Drawing.Alignment.MiddleLeft;

		string	m_Group = "";

		/// <summary>
		/// Called to repaint element.
		/// </summary>
		/// <param name="e">Event arguments.</param>
		/// <param name="rect">Actual control's rectangle.</param>
		/// <remarks>Splits control's rectangle into button's area and text's area and draws both parts.</remarks>
		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
		{
            Rectangle textRect = rect;
			Bitmap pBmp = (m_bitmap != null) ? this.StateBitmap : null;
            Size imgSz = Size.Empty;
            if (pBmp != null)
            {
                imgSz = pBmp.Size;
            }
            else
            {
                imgSz.Width = imgSz.Height = Constants.DPIScaleX(15);
            }
            // find position for check mark
            Point imgPos = this.AlignmentToLocation(m_boxAlignment,rect,imgSz, ref textRect);
            // draw check mark
            if (pBmp != null)
            {
                GraphicsEx.DrawImageEx(e.Graphics, pBmp, imgPos.X, imgPos.Y);
            }
            else
            {
                DrawRadioButton(e.Graphics, imgPos, imgSz, Checked, Enabled);
            }
            // draw a text
            this.OnDrawImageAndText(e, textRect, this.DisplayText, this.ImageToDraw);
		}


        // set a state image, copying the shared theme bitmaps first
        private void SetBtnBitmap(CheckBoxType type, Bitmap bmp)
        {
            if (m_bitmap[(int)type] != bmp)
            {                
                Bitmap[] defaultButtonBitmaps = UIThemeManager.CurrentTheme.RadioButtonBitmaps;
                // Reference compare: only when still sharing the theme array is a private
                // four-slot copy made.
                if (m_bitmap == defaultButtonBitmaps)
                {
                    m_bitmap = new Bitmap[4];
                    for (int i = 0; i < 4; i++)
                        m_bitmap[i] = defaultButtonBitmaps[i];
                }
                m_bitmap[(int)type] = bmp;
                Invalidate();
            }
        }

		#endregion

		/// <summary>
		/// Applies the appearance style colors.
		/// </summary>
		/// <param name="p">parameters</param>
        internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
		{
            if (p.AppearanceStyle != AppearanceStyle.Default)
                p.SetChecBoxApparence(colors);
		}

        internal override void SetDefaultAppearance(UIElementAppearance p, Themes.UIStyle style)
		{
            p.SetChecBoxApparence(style.Colors);
            this.TextAlignment	=	Alignment.MiddleLeft;
			this.Padding			=	new Thickness(2);
		}

		#region Nonelement painting
		
		public static void DrawRadioButton( Graphics g, Point pos, Size sz, bool bChecked, bool bEnabled) {
		}
		#endregion



		void GroupCheck() {
			if (Parent != null && Parent is Renvaren.UIElements.UIPanel) {
				var enm = ((Renvaren.UIElements.UIPanel)Parent).Children;
				foreach (UIElement ui in enm) {
					// Every other radio button of the group is unchecked; only direct children of a
					// UIPanel parent are visited.
					if (ui is UIRadioButton && ui != this)
						if (this.m_Group ==((UIRadioButton) ui).Group)
							((UIRadioButton) ui).Checked = false;
				}
			}

		}
	}
}
