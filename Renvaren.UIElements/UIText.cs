using System.Drawing;
using System;
using Renvaren.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Content and properties of text objects.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
    public class UIText : IDisposable
	{
		#region Members

        /// <summary> Fixed height of this Font in pixels. Zero if this font depends on window DPI. </summary>
        public int m_fontHeight = 0;
        /// <summary> Font for this text. </summary>
        public Font m_font = null;
        /// <summary> Foreground color of this text. </summary>
        public Color m_foreColor = Color.Transparent;
        /// <summary> Color of foreground color shadow of this text. </summary>
        public Color m_foreShadow = Color.Transparent;

		#endregion

		#region Events

		[SuppressMessage("Microsoft.Security", "CA2109:ReviewVisibleEventHandlers", Justification = "Listener validated.")]
        private UITextEventHandler textHandler;

		#endregion

        #region Constructors

		///<summary>
		///UIText initialization.
		///</summary>
        public UIText()
        {
        }
        
		#endregion

        /// <summary>
        /// Release all resources allocated by this object.
        /// </summary>
        public virtual void Dispose()
        {
            Reset();
        }

		#region Members

		/// <summary>
		/// Sets the values of the UIText font, font height, and color to their defaults.
		/// </summary>
		public void Reset()
		{
            // A zero height marks the cache as stale, so the next FontHeight call measures again.
            m_fontHeight = 0;
			if (m_font != null)
			{
				// The shared default font is never disposed here, because other instances may
				// still be using it.
				if (!UIControl.DefaultFont.Equals(m_font))
				{
					// only dispose when the font isn't the default
					m_font.Dispose();
				}
				// The field is cleared directly, so no PropertyChanged event is raised during a
				// reset.
				m_font = null;
			}

            m_foreColor = Color.Transparent;
            m_foreShadow = Color.Transparent;
		}

		/// <summary>
		/// Get information whether this instance is empty. 
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
        public bool IsEmpty
        {
			get
			{
				// A colour counts as unset when its alpha is zero. Empty therefore means two fully
				// transparent colours and no font.
				return (m_foreColor.A == 0) && (m_foreShadow.A == 0) && !ShouldSerializeFont();
			}
		}

		/// <summary>
		/// Creates a deep copy of the UIText.
		/// </summary>
		/// <returns>A copy of the UIText instance.</returns>
        public UIText Clone()
		{
			// The clone starts with a zero font height, so the copy re-measures on first use.
			// Event handlers are not copied.
			UIText text = new UIText();
            if (m_font != null)
                text.m_font = (Font)m_font.Clone();

            text.m_foreColor = m_foreColor;
            text.m_foreShadow = m_foreShadow;

			return text;
		}

		#endregion

		#region Internal Methods

		/// <summary>
		/// Copy data from source UIText to this instance
		/// </summary>
		/// <param name="src">source instance for copy operation</param>
		internal void Copy(UIText src)
		{
			if (src.m_font != null)
			{
				// Comparing by value avoids replacing an equal font, which would dispose the
				// current one and raise an extra event.
				if (m_font == null || !m_font.Equals(src.m_font))
				    Font = (Font)src.m_font.Clone();
			}
			else if (m_font != null)
			    Font = null;

            // Copy goes through the properties so listeners are notified. Move below writes the
            // fields directly and notifies no one.
            ForeColor = src.ForeColor;
            ForeShadow = src.ForeShadow;		    
		}

        /// <summary>
        /// Move data from source object to this instance.
        /// </summary>
        /// <param name="text">Source instance for move operation, this is set to default values after Move operation.</param>
        internal void Move(UIText text)
        {
            // Reset runs first so any font this instance owns is released before it is
            // overwritten.
            Reset();

            // Ownership of the font passes to this instance. The source keeps its colours and
            // height but loses its font reference.
            m_font = text.m_font;
            m_fontHeight = text.m_fontHeight;
            m_foreColor = text.m_foreColor;
            m_foreShadow = text.m_foreShadow;

            // The source's font is cleared so that disposing the source cannot dispose the font
            // now held here.
            text.m_font = null;
        }

		#endregion

		#region Properties

        /// <summary> Gets or sets the Font of the text displayed by the control.</summary>
        [SuppressMessage("Microsoft.Security", "CA2119:SealMethodsThatSatisfyPrivateInterfaces", Justification = "Property overriden in inherited class.")]
        public virtual Font Font
        {
            get { return m_font; }
            set
            {
                // A reference check rather than value equality is used, because the old font is
                // disposed and the same object must not be disposed while it is being kept.
                if (!Object.ReferenceEquals(m_font, value))
                {
                    // The setter owns the previous font and disposes it unless it is the shared
                    // default, so a caller must not go on using the old Font after assigning a new one.
                    if (m_font != null && !UIControl.DefaultFont.Equals(m_font))
                        m_font.Dispose();
                    m_font = value;

                    // A new font invalidates the cached pixel height.
                    m_fontHeight = 0;

                    this.OnPropertyChanged(TextProperty.Font);
                }
            }
        }


		/// <summary>
		/// Determines whether this instance Font should be serialized.
		/// </summary>
		/// <returns>True when the Font should be serialized.</returns>
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic", Justification = "Used by PropertyGrid.")]
        protected virtual bool ShouldSerializeFont()
		{
			return (this.Font != null);
		}

		/// <summary>
		/// Resets the Font to its default value.
		/// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic", Justification = "Used by PropertyGrid.")]
        public virtual void ResetFont()
		{
			this.Font = null;
		}


        /// <summary> Gets the transparency of foreground color of current text. </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool TransparentForeColor
        {
            get { return m_foreColor.A == 0; }
        }


        /// <summary> Gets or sets the foreground color (text color) of the text displayed by the control. </summary>
        [DefaultValue(typeof(Color), "Transparent")]
        public Color ForeColor
        {
            get { return m_foreColor; }
            set
            {
                // An empty colour is normalised to Transparent, so the default test and the change
                // check see a single "unset" value.
                if (value.IsEmpty)
                    value = Color.Transparent;

                // The event is raised only when the value really changes.
                if (m_foreColor != value)
                {
                    m_foreColor = value;
                    this.OnPropertyChanged(TextProperty.ForeColor);
                }
            }
        }
 

        /// <summary> Gets or sets the color of text shadow displayed by the control. </summary>
        [DefaultValue(typeof(Color), "Transparent")]
        public Color ForeShadow
        {
            get { return m_foreShadow; }
            set
            {
                if (value.IsEmpty)
                    value = Color.Transparent;

                if (m_foreShadow != value)
                {
                    m_foreShadow = value;
                    this.OnPropertyChanged(TextProperty.ShadowForeColor);
                }
            }
        }
        

		#endregion

        #region Methods

        /// <summary> Return cached height of fixed font in pixels or calculate height of font according to DPI of window. </summary>
        /// <param name="ctrl">control having this text</param>
        /// <returns>calculated height</returns>
        public int FontHeight(System.Windows.Forms.Control ctrl)
        {
            
            // m_fontHeight is zero when font is not fixed
            if (m_fontHeight == 0 && m_font != null && ctrl != null)
            {
                // The height is measured once and cached until the font changes or Reset runs.
                // With no font or no control it stays 0.
                using (Graphics gr = ctrl.CreateGraphics())
                    m_fontHeight = GraphicsEx.MeasureString(gr, "Q", m_font, false).Height;
            }

            return m_fontHeight;
        }

        #endregion

        #region Events

        /// <summary> This event is raised when some text property changes. </summary>
        public event UITextEventHandler PropertyChanged
        {
            // Synchronized accessors lock on this instance while handlers are added or removed.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                 this.textHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.textHandler -= value;
            }
        }
        /// <summary> Raise PropertyChanged event.</summary>
        /// <param name="property">changed property</param>
        protected virtual void OnPropertyChanged(TextProperty property)
        {
            // Raised synchronously on the caller's thread.
            if (this.textHandler != null)
                this.textHandler(this, new UITextEventArgs(property));
        }
        /// <summary> Return true if some event handler is assigned to PropertyChanged event.</summary>
        internal bool HasPropertyChangedEvent
        {
            get { return this.textHandler != null; }
        }
        
        #endregion
    }
}
