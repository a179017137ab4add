using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;   

namespace Renvaren.Controls.Keyboard
{
	/// <summary>
	/// This class represent a key that belongs to a KeyboardControl.
	/// </summary>
	[ToolboxItem(false), DesignTimeVisible(false)]
	public class KeyDescriptor : Component
	{
        #region Events

        internal event RefreshKeyRequiredEventHandler RefreshKeyRequired;

        /// <summary>
        /// The event is internal, so only code in this assembly, normally the owning keyboard, can
        /// subscribe.
        /// </summary>
        protected virtual void OnRefreshKeyRequired()
        {
            if (RefreshKeyRequired != null)             
                RefreshKeyRequired(this, new KeyDescriptorEventArgs(this));
        }       
        #endregion events

        internal IParentControl m_Parent;

        #region Properties

        #region GradientBackColor

        private GradientColor m_GradientBackColor;
        private GradientColor m_DisabledGradientBackColor;

        /// <summary>
        /// Specify a gradient back colors.
        /// </summary>
        [Category("Gradient"), Browsable(true), Description("Specify a gradient back colors.")]
        public GradientColor GradientBackColor
        {
            get
            {
                return m_GradientBackColor;
            }
            set
            {
                m_GradientBackColor = value;
                Invalidate();
            }
        } //eof property GradientBackColor {get;set;}

        /// <summary>
        /// Specify a disabled gradient back colors.
        /// </summary>
        [Category("Gradient"), Browsable(true), Description("Specify a disabled gradient back colors.")]
        public GradientColor DisabledGradientBackColor
        {
            get
            {
                return m_DisabledGradientBackColor;
            }
            set
            {
                m_DisabledGradientBackColor = value;
                Invalidate();
            }
        } //eof property DisabledGradientBackColor {get;set;}


        /// <summary>
        /// Determines whether to persist the GradientBackColor value
        /// </summary>
        /// <returns>true if the property differs from its default values or if default </returns>
        protected virtual bool ShouldSerializeGradientBackColor()
        {
            // ARGB values are compared so that a named White and an equal ARGB white count as the
            // same colour. This default check does not match the LightGray to DarkGray gradient
            // set in the constructor, so a fresh key is persisted.
            return (m_GradientBackColor.StartColor.ToArgb() != Color.White.ToArgb() ||
                m_GradientBackColor.EndColor.ToArgb() != Color.White.ToArgb()
                || m_GradientBackColor.FillDirection != FillDirection.Vertical);
        } //eof method ShouldSerializeGradientBackColor()

        /// <summary>
        /// Determines whether to persist the DisabledGradientBackColor value
        /// </summary>
        /// <returns>true if the property differs from its default values or if default </returns>
        protected virtual bool ShouldSerializeDisabledGradientBackColor()
        {
            return (m_DisabledGradientBackColor.StartColor.ToArgb() != Color.White.ToArgb() ||
                m_DisabledGradientBackColor.EndColor.ToArgb() != Color.White.ToArgb()
                || m_DisabledGradientBackColor.FillDirection != FillDirection.Vertical);
        } //eof method ShouldSerializeDisabledGradientBackColor()


        #endregion property GradientBackColor

        #region Text

        private string m_Text;
		/// <summary>
		/// The label of the key, when the skin is turned off.
		/// </summary>
        [Category("Appearance"), Browsable(true), Description("The label of the key, when the skin is turned off.")]
		public string Text
		{
			get
			{
				return m_Text;
			}
			set
			{
				// Assigning the same string raises no redraw.
				if (m_Text != value)
				{
					m_Text = value;
                    // On Windows CE a label change raises no redraw event, so the new text shows
                    // only when something else repaints the key.
                    if (Environment.OSVersion.Platform != PlatformID.WinCE)
                    {
                        Invalidate();
                    }
				}
			}
		} //eof property Text {get;set;}

        protected virtual bool ShouldSerializeText()
        {
            // Text is always written by the designer, even when empty, so an empty label survives
            // a reload.
            return true;
        } //eof method ShouldSerializeText()
        #endregion

        #region KeyValueSource

        public enum KeyDataSource
		{
			KeyText,
			Keys
		}

		private KeyDataSource m_KeyValueSource;

		/// <summary>
		/// The source of the key value.
		/// </summary>
        [Category("Data"), Browsable(true), Localizable(true), Description("The source of the key value.")]
		public KeyDataSource KeyValueSource
		{
			get
			{
				return m_KeyValueSource;
			}
			set
			{
				// Changing the value source raises no redraw, because the label does not depend on
				// it.
				m_KeyValueSource= value;
			}
		}
		#endregion

		/// <summary>
		/// This property specifies whether the key is pressed.
		/// </summary>
		internal bool Pressed
		{
			get
			{
				return m_Pressed;
			}
			set
			{
				// Pressed raises no redraw, so whoever changes it must repaint the key itself.
				if (m_Pressed != value)
				{
					m_Pressed = value;
				}
			}
		}

		internal uint[] Value
		{
			get
			{				
				return GetValue();
			}
		} //eof property Value

		private bool m_Pressed;

		/// <summary>
		/// Name is held here instead of using Component.Site, so it also exists on keys created in
		/// code.
		/// </summary>
		private string m_Name;
		/// <summary>
		/// The name of the KeyDescriptor.
		/// </summary>
        [Category("Appearance"), Browsable(true), Description("The name of the KeyDescriptor.")]
		public string Name
		{
			get
			{
				return m_Name;
			}
			set
			{
				m_Name= value;
			}
		}

		private string m_KeyText;
		/// <summary>
		/// The Keys text value.
		/// </summary>
        [Category("Data"), Browsable(true), Description("The Keys text value.")]
		public string KeyText
		{
			get
			{
				return m_KeyText;
			}
			set
			{
				if (m_KeyText != value)
				{   
					m_KeyText= value;
				    // The label follows KeyText only while it is still empty. Once Text holds
				    // anything, changing KeyText leaves it as it is. A null Text is also left as
				    // it is.
				    if (m_Text != null && m_Text.Length == 0)
				        m_Text = value;
					Invalidate();
				}
			}
		} //eof property KeyText

        protected virtual bool ShouldSerializeKeyText()
        {
            // KeyText is always persisted, since it may not be derivable from Keys.
            return true;
        } //eof method ShouldSerializeKeyText()

		private Keys m_Keys;
		/// <summary>
		/// The Keys value.
		/// </summary>
        [Category("Data"), Browsable(true), Description("The Keys value.")]
		public Keys Keys
		{
			get
			{
				return m_Keys;
			}
			set
			{
				if (m_Keys != value)
				{
					m_Keys= value;
                    // Setting Keys overwrites KeyText with the enum name, for example "Return". So
                    // the last of Keys and KeyText to be set decides what a text-sourced key
                    // sends.
                    m_KeyText = m_Keys.ToString();
                    // As with KeyText, the label is filled only while it is empty.
                    if (m_Text != null && m_Text.Length == 0 )
                        m_Text = m_KeyText;
					Invalidate();
				}
			}
		} //eof property Keys

        protected virtual bool ShouldSerializeKeys()
        {
            // Keys.None is the default and is left out of the designer code.
            return m_Keys != Keys.None;
        } //eof method ShouldSerializeKeys()

		private Color m_BackColor;
		/// <summary>
		/// Back color of the key.
		/// </summary>
        [Category("Appearance"), Browsable(true), Description("Back color of the key.")]
		public Color BackColor
		{
			get
			{
				return m_BackColor;
			}
			set
			{
				m_BackColor = value;
				Invalidate();
			}
		} //eof property BackColor

        protected virtual bool ShouldSerializeBackColor()
        {
            // Color.Equals also compares the name, so a colour equal to white by ARGB but not
            // named White is still persisted.
            return !m_BackColor.Equals(Color.White);
        } //eof method ShouldSerializeBackColor()

		private Color m_ForeColor;
		/// <summary>
		/// Fore color of the key.
		/// </summary>
        [Category("Appearance"), Browsable(true), Description("Fore color of the key.")]
		public Color ForeColor
		{
			get
			{
				return m_ForeColor;
			}
			set
			{
				m_ForeColor = value;
				Invalidate();
			}
		} //eof property ForeColor

        protected virtual bool ShouldSerializeForeColor()
        {
            return !m_ForeColor.Equals(Color.Black);
        } //eof method ShouldSerializeForeColor()

		private Color m_SelectedBackColor;
		/// <summary>
		/// Back color of the selected key.
		/// </summary>
        [Category("Appearance"), Browsable(true), Description("Back color of the selected key.")]
		public Color SelectedBackColor
		{
			get
			{
				return m_SelectedBackColor;
			}
			set
			{
				m_SelectedBackColor = value;
				Invalidate();
			}
		} //eof property SelectedBackColor

        protected virtual bool ShouldSerializeSelectedBackColor()
        {
            return !m_SelectedBackColor.Equals(Color.White);
        } //eof method ShouldSerializeSelectedBackColor()

		private Color m_SelectedForeColor;
		/// <summary>
		/// Fore color of the selected key.
		/// </summary>
        [Category("Appearance"), Browsable(true), Description("Fore color of the selected key.")]
		public Color SelectedForeColor
		{
			get
			{
				return m_SelectedForeColor;
			}
			set
			{
				m_SelectedForeColor = value;
				Invalidate();
			}
		} //eof property SelectedForeColor

        protected virtual bool ShouldSerializeSelectedForeColor()
        {
            return !m_SelectedForeColor.Equals(Color.Blue);
        } //eof method ShouldSerializeSelectedForeColor()

		private Font m_Font;
		/// <summary>
		/// The font used to display text in the control.
		/// </summary>
        [Category("Appearance"), Browsable(true), Description("The font used to display text in the control.")]
		public Font Font
		{
			get
			{
				return m_Font;
			}
			set
			{
				m_Font= value;
				Invalidate();
			}
		} //eof property Font

		private StringFormat m_TextFormat;
		/// <summary>
		/// The string format used to display text in the control.
		/// </summary>
        [Category("Appearance"), Browsable(false), Description("The string format used to display text in the control.")]
        public StringFormat TextFormat
        {
            get
            {
                return m_TextFormat;
            }
        } //eof property TextFormat

		private Alignment m_TextAlignment;
		/// <summary>
		/// The text's alignment.
		/// </summary>
        [Category("Appearance"), Browsable(true), Description("The text's alignment.")]
		public Alignment TextAlignment
		{
			get
			{
				return m_TextAlignment;
			}
			// The StringFormat must be updated before the redraw event, so the repaint uses the
			// new alignment.
			set
			{
				m_TextAlignment= value;
				OnTextAlignmentChanged();
				Invalidate();
			}
		} //eof property TextAlignment

		private bool m_Enabled;
		/// <summary>
		/// Gets or sets a value indicating whether the KeyDescriptor is enabled.
		/// </summary>
        [Category("Behaviour"), Browsable(true), Description("Gets or sets a value indicating whether the control can respond to user interaction.")]
		public bool Enabled
		{
			get 
			{
				return m_Enabled;
			}
			set 
			{
				m_Enabled = value;
				Invalidate();
			}
		} //eof property Enabled
        /// <summary>
        /// Calculates the levelAlignment for the m_TextFormat, specified by the m_TextAlignment value
        /// </summary> 
		private void OnTextAlignmentChanged()
		{
			// Values not listed leave the previous format in place.
			switch(m_TextAlignment)
			{
					case Alignment.TopLeft:
					{
						m_TextFormat.LineAlignment = StringAlignment.Near;
						m_TextFormat.Alignment = StringAlignment.Near;
						break;
					}
					case Alignment.TopCenter:
					{
						m_TextFormat.LineAlignment = StringAlignment.Near;
						m_TextFormat.Alignment = StringAlignment.Center;
						break;
					}
					case Alignment.TopRight:
					{
						m_TextFormat.LineAlignment = StringAlignment.Near;
						m_TextFormat.Alignment = StringAlignment.Far;
						break;
					}
					case Alignment.MiddleLeft:
					{
						m_TextFormat.LineAlignment = StringAlignment.Center;
						m_TextFormat.Alignment = StringAlignment.Near;
						break;
					}
					case Alignment.MiddleCenter:
					{
						m_TextFormat.LineAlignment = StringAlignment.Center;
						m_TextFormat.Alignment = StringAlignment.Center;
						break;
					}
					case Alignment.MiddleRight:
					{
						m_TextFormat.LineAlignment = StringAlignment.Center;
						m_TextFormat.Alignment = StringAlignment.Far;
						break;
					}
					case Alignment.BottomLeft:
					{
						m_TextFormat.LineAlignment = StringAlignment.Far;
						m_TextFormat.Alignment = StringAlignment.Near;
						break;
					}
					case Alignment.BottomCenter:
					{
						m_TextFormat.LineAlignment = StringAlignment.Far;
						m_TextFormat.Alignment = StringAlignment.Center;
						break;
					}
					case Alignment.BottomRight:
					{
						m_TextFormat.LineAlignment = StringAlignment.Far;
						m_TextFormat.Alignment = StringAlignment.Far;
						break;
					}
			} //eof switch
		} //eof method OnTextAlignmentChanged() 

        private Rectangle m_ToughBounds;
        /// <summary>
        /// Gets or sets the toughBounds in the current resolution
        /// </summary>
        internal Rectangle ToughBounds
        {
            get
            {
                // With a scale of exactly 1 on both axes the stored rectangle comes back
                // unchanged, skipping the conversions below.
                if (m_ScaleFactor.Width == 1 && m_ScaleFactor.Height == 1)
                {
                    return m_ToughBounds;
                }

                // Each field is scaled and then truncated toward zero on its own, so with a factor
                // of 1.5 a width of 25 becomes 37 rather than 38, and edges can shift by a pixel
                // against Bounds.
                Rectangle rect = new Rectangle((int)(m_ToughBounds.X * m_ScaleFactor.Width),
                (int)(m_ToughBounds.Y * m_ScaleFactor.Height), (int)(m_ToughBounds.Width * m_ScaleFactor.Width),
                (int)(m_ToughBounds.Height * m_ScaleFactor.Height));
                return rect;
            }
            set
            {
                m_ToughBounds = value;
            }
        } //eof property ToughBounds {get;set;}

        private Rectangle m_Bounds;
        /// <summary>
        /// Gets or sets the Bounds in the current resolution
        /// </summary>
        [Category("Bounds"), Browsable(true), Description("The Bounds of the key.")]
        public Rectangle Bounds
        {
            get
            {
                if (m_ScaleFactor.Width == 1 && m_ScaleFactor.Height == 1)
                {
                    return m_Bounds;
                }

                // Position and size are truncated separately, so for X = 3 and Width = 3 at scale
                // 1.5 the result is X = 4, Width = 4. The right edge is 8, while 6 * 1.5 gives 9.
                Rectangle rect = new Rectangle((int)(m_Bounds.X * m_ScaleFactor.Width),
                (int)(m_Bounds.Y * m_ScaleFactor.Height), (int)(m_Bounds.Width * m_ScaleFactor.Width),
                (int)(m_Bounds.Height * m_ScaleFactor.Height));
                return rect;
            }
            set
            {
                m_Bounds = value;
                Invalidate();
            }
        } //eof property Bounds
        
        private BorderStyle m_BorderStyle;
        /// <summary>
        /// Specifies the style of the border.
        /// </summary>
        [Category("Bounds"), Browsable(true), Description("The border's style.")]
        public BorderStyle BorderStyle
        {
            get
            {
                return m_BorderStyle;
            }
            set
            {
                m_BorderStyle = value;
                Invalidate();
            }
        } //eof property BorderStyle

        /// <summary>
        /// Determines whether to persist the BorderStyle value
        /// </summary>
        /// <returns>true if the property differs from its default values or if default </returns>
        protected virtual bool ShouldSerializeBorderStyle()
        {
            return !m_BorderStyle.Equals(BorderStyle.FixedSingle);
        } //eof method ShouldSerializeBorderStyle()
        
        private Color m_BorderColor;
        /// <summary>
        /// Specifies the Color of the border.
        /// </summary>
        [Category("Bounds"), Browsable(true), Description("Border's color.")]
        public Color BorderColor
        {
            get
            {
                return m_BorderColor;
            }
            set
            {
                m_BorderColor = value;
                Invalidate();
            }
        } //eof property BorderColor

        /// <summary>
        /// Determines whether to persist the BorderColor value
        /// </summary>
        /// <returns>true if the property differs from its default values or if default </returns>
        protected virtual bool ShouldSerializeBorderColor()
        {
            return !m_BorderColor.Equals(Color.Black);
        } //eof method ShouldSerializeBorderColor()

        private float m_BorderWidth;
        /// <summary>
        /// Specifies the border's width.
        /// </summary>
        [Category("Bounds"), Browsable(true), Description("Specifies the border's width.")]
        public float BorderWidth
        {
            get
            {
                // Only the horizontal scale factor is applied, so the border width does not follow
                // a different vertical scale.
                return (float)(m_BorderWidth * m_ScaleFactor.Width);
            }
            set
            {
                m_BorderWidth = value;
                Invalidate();
            }
        } //eof property BorderWidth

        /// <summary>
        /// Determines whether to persist the BorderWidth value
        /// </summary>
        /// <returns>true if the property differs from its default values or if default </returns>
        protected virtual bool ShouldSerializeBorderWidth()
        {
            return !m_BorderWidth.Equals(1f);
        } //eof method ShouldSerializeBorderWidth()

		private bool m_IsFunctionKey;
		/// <summary>
		/// Indicates whether the key is a Function Key. For example it can mark the numblock or caps key.
		/// </summary>
        [Category("Behaviour"), Browsable(true), Description("Indicates whether the key is a Function Key.")]
		public bool IsFunctionKey
		{
			get 
			{
				return m_IsFunctionKey;
			}
			set 
			{
				m_IsFunctionKey = value;
			}
		} //eof property IsFunctionKey
        /// <summary>
        /// Determines whether to persist the IsFunctionKey value
        /// </summary>
        /// <returns>true if the property differs from its default values or if default </returns>
        protected virtual bool ShouldSerializeIsFunctionKey()
        {
            return m_IsFunctionKey != false;
        }

		private bool m_IsIrregularKey;
		/// <summary>
		/// Indicates whether the key is an irregular Key. (E.g.: Cancel button).
		/// </summary>
        [Category("Behaviour"), Browsable(true), Description("Indicates whether the key is an irregular Key. (E.g.: Cancel button)")]
		public bool IsIrregularKey
		{
			get 
			{
				return m_IsIrregularKey;
			}
			set 
			{
				m_IsIrregularKey = value;
			}
		} //eof property IsIrregularKey

        /// <summary>
        /// Determines whether to persist the IsIrregularKey value
        /// </summary>
        /// <returns>true if the property differs from its default values or if default </returns>
        protected virtual bool ShouldSerializeIsIrregularKey()
        {
            return m_IsIrregularKey != false;
        }

		private int m_ToughMargin;
		/// <summary>
		/// Gets or sets the tough margin.
		/// </summary>
        [Category("Appearance"), Browsable(true), Description("Tough margin.")]
		public int ToughMargin
		{
			get
			{
				// The margin is scaled by the horizontal factor only, even for vertical use.
				return (int)(m_ToughMargin * m_ScaleFactor.Width);
			}
			set
			{
				// The margin is checked against the scaled Bounds but stored unscaled. A value not
				// smaller than both scaled width and height is ignored silently, with no change
				// and no redraw.
				Rectangle rect = Bounds;
				if (rect.Width > value)
				{
					// This reads the Bounds getter a second time and scales it again, instead of
					// reusing rect.
					if (Bounds.Height> value)
					{
						m_ToughMargin = value;
						OnToughMarginChanged();
						Invalidate();
					}
				}
			}
		} //eof property ToughMargin
		/// <summary>
		/// Called by the property ToughMargin
		/// </summary>
		private void OnToughMarginChanged()
		{
			// The touch area is rebuilt from the unscaled bounds and grows by the margin on every
			// side. With a margin of 5, a 40x30 key at (10,10) becomes 50x40 at (5,5).
			m_ToughBounds = m_Bounds;
			m_ToughBounds.Inflate(m_ToughMargin, m_ToughMargin);
		} //eof method OnToughMarginChanged();

        /// <summary>
        /// Determines whether to persist the ToughMargin value
        /// </summary>
        /// <returns>true if the property differs from its default values or if default </returns>
        protected virtual bool ShouldSerializeToughMargin()
        {
            return m_ToughMargin != 0;
        } //eof method ShouldSerializeToughMargin()

        #endregion

		public KeyDescriptor():base()
		{
			m_Pressed = false;

			m_Name = string.Empty;
			m_Text = string.Empty;
			m_KeyText = string.Empty;

			m_Font = new Font("Arial", 10, FontStyle.Regular);
			m_BorderWidth = 1f;

			m_IsIrregularKey = false;
			m_IsFunctionKey = false;

			// Going through the property raises a redraw event. Nobody can be subscribed yet, so
			// this has no effect during construction.
			Enabled = true;
			// These must match m_TextAlignment = MiddleCenter, because OnTextAlignmentChanged is
			// not called here.
			m_TextFormat = new StringFormat();
			m_TextFormat.Alignment = StringAlignment.Center;
			m_TextFormat.LineAlignment = StringAlignment.Center;
			m_TextAlignment = Alignment.MiddleCenter;
			
			m_BackColor = Color.White;
			m_ForeColor= Color.Black;
			m_SelectedBackColor = Color.White;
			m_SelectedForeColor = Color.Blue;

			m_BorderStyle = BorderStyle.FixedSingle;
			m_BorderColor = Color.Black;

			m_ToughMargin = 0;
			m_Keys = Keys.None;

            m_GradientBackColor = new GradientColor(
                Color.LightGray, Color.DarkGray, FillDirection.Vertical);
            m_DisabledGradientBackColor = new GradientColor(
                Color.LightGray, Color.DarkGray, FillDirection.Vertical);
		} //eof constructor

		/// <summary>
		/// We dispose the StringFormat and the Font objects.
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose(bool disposing)
		{
			// The Font and StringFormat are owned by this key. They are released only on an
			// explicit Dispose, and anything that holds them through Font or TextFormat loses them
			// too.
			if (disposing)
			{
				if (m_Font != null)
				{
					m_Font.Dispose();
					m_Font = null;
				}
				if (m_TextFormat != null)
				{
					m_TextFormat.Dispose();
					m_TextFormat = null;
				}	
			}
			// The base Component is disposed last, after the owned resources.
			base.Dispose(disposing);
		} //eof Dispose()

        #region Public Methods
        /// <summary>
        /// Returns this KeyDescriptor's the name if the name is not null nor empty. If it is, we try the KeyText, if it is not null and not empty, we send it back. Otherwise we execute the default ToString method.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
		{
			// The order is Name, then KeyText, then the type name, so designer lists show
			// something readable even for unnamed keys.
			if(Name != null && Name.Length >0)
				return Name;
			if(KeyText != null && KeyText.Length >0)
				return KeyText;
			return base.ToString();
		}
        /// <summary>
        /// We calculate and return the keypressed event's value.
        /// </summary>
        /// <returns></returns>
        private uint[] GetValue()
		{
			switch(KeyValueSource)
			{
				case KeyDataSource.KeyText:
				// Any value outside the enum falls back to the text source, so GetValue always
				// returns an array.
				default:
                    // A null KeyText gives an empty array, so a press then sends nothing instead
                    // of throwing.
                    if (KeyText == null)
                    {
                        return new uint[] {};
                    }

                    // Each UTF-16 code unit becomes one uint, so a surrogate pair arrives as two
                    // values and "ab" sends {97, 98}.
                    char[] keyTextCharArray = KeyText.ToCharArray();
                    uint[] value = new uint[keyTextCharArray.Length];
                    for (int i = 0; i < keyTextCharArray.Length; i++)
                    {
                        value[i] = keyTextCharArray[i];
                    }
                    return value;
			    case KeyDataSource.Keys:
					// The cast through int keeps the Keys bit pattern, so modifier flags such as
					// Shift stay in the high bits of the single value sent.
					uint keysValue = (uint)(int)Keys;
				    return new uint[] {keysValue};
			}
		} //eof method GetValue()

		internal void Invalidate()
		{
			OnRefreshKeyRequired();
		} //eof method Invalidate()

		/// <summary>
		/// With a parent the whole keyboard is refreshed. Without one, only this key's redraw event
		/// is raised.
		/// </summary>
		private void Refresh()
		{
			if(m_Parent!= null)
			{
				m_Parent.ForceRefresh();
			}
			else
				Invalidate();
		}

        /// <summary>
        /// These are static, so every key in the process shares one scale, and changing it affects
        /// all keys at once. It is not raised as a redraw on any key.
        /// </summary>
        internal static int m_VgaOffset = 1;
        /// <summary>
        /// A factor of (1,1) means the stored design-time coordinates are used as they are.
        /// </summary>
        internal static SizeF m_ScaleFactor = new SizeF(1f, 1f);
        #endregion
    }//eof class KeyDescriptor
}//eof namespace Renvaren.Controls.Keyboard
