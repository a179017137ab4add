using System;
using System.ComponentModel;
using System.Drawing;


namespace Renvaren.UIElements
{
	/// <summary>
	/// Defines a button that can be used in UITextBox (see <see cref="UITextBox.Button"/> property).
	/// </summary>
    [ToolboxItem(false)]
    [DesignTimeVisible(false)]
    public class UITextBoxButton : UIButton
	{
		HAlignment m_prevHorizontalAlignment = HAlignment.Center;
		UITextBoxButtonVisibleMode m_visibleMode = UITextBoxButtonVisibleMode.Always;

		/// <summary>
		/// Creates a new <see cref="Renvaren.UIElements.UITextBoxButton"/> instance and adds it to the <see cref="Renvaren.UIElements.UITextBox"/> control.
		/// </summary>
		public UITextBoxButton() : base()
		{
			IsFocusable = false;
			this.HorizontalAlignment = HAlignment.Left;
			m_prevHorizontalAlignment = HorizontalAlignment;
		}

		/// <inheritdoc/>
		protected internal override Size DefaultSize
        {
            get
            {
                return new Size(16, 16);
            }
        }

		/// <inheritdoc/>
		protected override void OnLayoutChanged( EventArgs arg)
		{
			if(m_prevHorizontalAlignment != HorizontalAlignment)
			{
				HAlignment alignment = HorizontalAlignment;
				if(m_prevHorizontalAlignment == HAlignment.Left)
				{
					if(HorizontalAlignment == HAlignment.Stretch || HorizontalAlignment == HAlignment.Center)
						alignment = HAlignment.Right;
				}
				if(m_prevHorizontalAlignment == HAlignment.Right)
				{
					if(HorizontalAlignment == HAlignment.Stretch || HorizontalAlignment == HAlignment.Center)
						alignment = HAlignment.Left;
				}
				m_prevHorizontalAlignment = alignment;
				HorizontalAlignment = alignment;
			}
			base.OnLayoutChanged(arg);
		}


		/// <summary>
		/// Specifies whether the button is visible or hidden. Available values are "Always", "Never", "TextBoxEmpty" and "EnabledTextBoxEmpty".
		/// </summary>
		[Description("Determines whether the button is visible or hidden.")]
        [Category("Behavior")]
        public UITextBoxButtonVisibleMode VisibleMode
		{
			get{ return m_visibleMode;}
			set
			{
				if(m_visibleMode != value)
				{
					m_visibleMode = value;
					OnVisibleChanged(EventArgs.Empty);
				}
			}
		}

        /// <summary>
        /// Gets a value indicating whether the VisibleMode of this UITextBoxButton should be persisted.
        /// </summary>
        protected virtual bool ShouldSerializeVisibleMode()
        {
            return VisibleMode != UITextBoxButtonVisibleMode.Always;
        }

        /// <summary>
        /// Resets the VisibleMode to its default value.
        /// </summary>
        public virtual void ResetVisibleMode()
        {
            this.VisibleMode = UITextBoxButtonVisibleMode.Always;
        }

        /// <summary>
        /// Returns or sets horizontal alignment of button in text box. Can have only left, right or center value.
        /// </summary>
        [TypeConverter(typeof(Renvaren.UIElements.Design.UITextBoxButtonHorizontalAlignmentConverter))]
        public new HAlignment HorizontalAlignment
        {
            get { return base.HorizontalAlignment; }
            set { base.HorizontalAlignment = value; }
        }

        /// <summary>
        /// Returns or sets vertical alignment of button in text box. Must be centered.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new VAlignment VerticalAlignment
        {
            get
            {
                return base.VerticalAlignment;
            }
            set
            {
                base.VerticalAlignment = value;
            }
        }
    }
}
