/*
 * Option rows. OptionLabel keeps a row type, an icon, label text, and wrap, auto-height and
 * fixed-height switches, the switches stored as bits in the inherited m_flags. Most setters act
 * only when the value changes; they then recalculate the height through RefreshAutoHeight when
 * AutoHeight is on, and otherwise just Invalidate. OptionCheckBox and OptionSwitchButton add a
 * right-aligned control through OnCreateElement and expose its pressed state as Checked.
 */
namespace Renvaren.UIElements
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using Renvaren.Drawing;

    //runtime class
    public class OptionLabel : OptionItem
    {
        /// <summary>
        /// Row type; changing it can change the row's height, so its setter refreshes auto height.
        /// </summary>
        internal OptionLabelType m_optionRowType;
        internal Bitmap m_icon;
        internal short m_labelWidth;
        internal short m_labelHeight;
        internal short m_textHeight;

        /// <summary>
        /// Backs Label; a null value reads back as an empty string.
        /// </summary>
        private string m_subTitle;

        /// <summary>
        /// The cast selects the base constructor that takes a title string.
        /// </summary>
        public OptionLabel()
            : base((string)null)
        {
            m_optionRowType = OptionLabelType.Default;
        }

        public OptionLabel(string title)
            : base(title)
        {
            m_optionRowType = OptionLabelType.Default;
        }

        public OptionLabel(OptionLabelType type, string title, string subtitle)
            : base(title)
        {
            m_optionRowType = type;
            m_subTitle = subtitle;
        }

        /// <summary>
        /// Constant value indicating empty option label.
        /// This can be used for example as a separator.
        /// </summary>
        public readonly static OptionLabel Empty = new OptionLabel(null);

        // *********************************************************************************
        #region Properties OptionLabelType
        // *********************************************************************************

        [Category("Appearance")]
        public OptionLabelType OptionLabelType
        {
            get { return m_optionRowType; }
            // Follows the same change test and refresh-or-repaint choice as Label and the wrap
            // switches below.
            set
            {
                if (m_optionRowType != value)
                {
                    m_optionRowType = value;
                    if ((m_flags & InternalOptionItemFlags.AutoHeight) != 0)
                    {
                        RefreshAutoHeight();
                    }
                    else
                    {
                        Invalidate();
                    }
                }
            }
        }

        /// <summary>
        /// Designer serialization writes the type only when it is not Default.
        /// </summary>
        protected virtual bool ShouldSerializeOptionLabelType()
        {
            return m_optionRowType != OptionLabelType.Default;
        }

        public virtual void ResetOptionLabelType()
        {
            this.OptionLabelType = OptionLabelType.Default;
        }
        #endregion

        // *********************************************************************************
        #region Property Icon
        // *********************************************************************************

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(false)]
        public bool HasIcon { get { return m_icon != null && m_icon.Width > 0; } }

        /// <summary>
        /// Icon changes only repaint; unlike the text properties, the height is not recalculated
        /// here.
        /// </summary>
        [Category("Appearance")]
        public Bitmap Icon
        {
            get { return m_icon; }
            set
            {
                if (m_icon != value)
                {
                    m_icon = value;
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Serialized only while an icon is set; ResetIcon clears it.
        /// </summary>
        protected virtual bool ShouldSerializeIcon()
        {
            return !(m_icon == null);
        }

        public virtual void ResetIcon()
        {
            this.Icon = null;
        }

        #endregion
        //********************************************************************************
        
        [Category("Appearance")]
        [DefaultValue("")]
        public string Label
        {
            // Never returns null.
            get { return m_subTitle == null ? string.Empty : m_subTitle; }
            set
            {
                if (m_subTitle != value)
                {
                    m_subTitle = value;
                    if ((m_flags & InternalOptionItemFlags.AutoHeight) != 0)
                    {
                        RefreshAutoHeight();
                    }
                    else
                    {
                        Invalidate();
                    }
                }
            }
        }

        /// <summary>
        /// Old name, kept as an alias that reads and writes Label.
        /// </summary>
        [Obsolete("Use property \"Label\" instead of \"SubTitle\"")]
        public string SubTitle
        {
            get { return Label; }
            set { Label = value; }
        }

        //**********************************************************
        [Category("Behavior")]
        [Description("Wrap text string.")]
        [DefaultValue(false)]
        public bool WrapText
        {
            // Stored as a flag bit; turning it on or off changes line breaks, so the height is
            // refreshed when AutoHeight is on.
            get { return (m_flags & InternalOptionItemFlags.WrapText) != 0; }
            set {
                if (WrapText != value)
                {
                    if (value)
                        m_flags = m_flags | InternalOptionItemFlags.WrapText;
                    else
                        m_flags = m_flags & (~InternalOptionItemFlags.WrapText);

                    if ((m_flags & InternalOptionItemFlags.AutoHeight) != 0)
                        RefreshAutoHeight();
                    else
                        Invalidate();
                }
            }
        }

        [Category("Behavior")]
        [Description("Wrap label string.")]
        [DefaultValue(false)]
        public bool WrapLabel
        {
            // Same flag handling as WrapText, using its own bit for the label string.
            get { return (m_flags & InternalOptionItemFlags.WrapLabel) != 0; }
            set
            {
                if (WrapLabel != value)
                {
                    if (value)
                        m_flags = m_flags | InternalOptionItemFlags.WrapLabel;
                    else
                        m_flags = m_flags & (~InternalOptionItemFlags.WrapLabel);

                    if ((m_flags & InternalOptionItemFlags.AutoHeight) != 0)
                        RefreshAutoHeight();
                    else
                        Invalidate();
                }
            }
        }

        [Category("Behavior"), DefaultValue(false), Description("Automatically change row height according to content")]
        public bool AutoHeight
        {
            // Toggling calls RefreshAutoHeight whether it is turned on or off.
            get { return (m_flags & InternalOptionItemFlags.AutoHeight) != 0; }
            set
            {
                if (AutoHeight != value)
                {
                    if (value)
                        m_flags = m_flags | InternalOptionItemFlags.AutoHeight;
                    else
                        m_flags = m_flags & (~InternalOptionItemFlags.AutoHeight);

                    RefreshAutoHeight();
                }
            }
        }

        [DefaultValue(""), Category("Appearance")]
        public int Height
        {
            // Reads -1 when no height has been set.
            get
            {
                if ((m_flags & InternalOptionItemFlags.HasHeight) != 0)
                    return m_height;
                else
                    return -1;
            }
            // Any assignment turns AutoHeight off. A negative value also clears the set-height
            // flag, so Height = -1 reads back -1 and leaves neither mode on. RefreshAutoHeight
            // runs even when the value is unchanged.
            set
            {
                m_height = value;
                m_flags = m_flags & (~InternalOptionItemFlags.AutoHeight);
                if (m_height < 0)
                {
                    m_flags = m_flags & (~InternalOptionItemFlags.HasHeight);
                }
                else
                {
                    m_flags = m_flags | InternalOptionItemFlags.HasHeight;
                }
                RefreshAutoHeight();
            }
        }
    }

    //runtime class
    public class OptionCheckBox : OptionLabel
    {
        [Category("Behavior")]
        [Description("Indicates whether the option is checked.")]
        [DefaultValue(false)]
        public virtual bool Checked
        {
            // Reads the pressed state of the right control when it is a UIButton; with no such
            // control it reports true, and setting it does nothing.
            get
            {
                UIElement el = this.RightControl;
                if (el is UIButton)
                    return ((UIButton)el).IsPressed;
                return true;
            }
            set
            {
                // Compares through the getter first, so a value equal to the current state causes
                // no write and no repaint.
                if (Checked != value)
                {
                    UIElement el = this.RightControl;
                    if (el is UIButton)
                    {
                        ((UIButton)el).Check = value;
                        Invalidate();
                    }
                }
            }
        }

        /// <summary>
        /// Creates the check box at the right, vertically centered, not focusable and with no focus
        /// border, sized to its checked image or else to its default size.
        /// </summary>
        protected override UIElement OnCreateElement()
        {
            UICheckBox chb = new UICheckBox();
            chb.CheckAlign = Alignment.Right;
            chb.IsFocusable = false;
            chb.FocusedBackground.BorderThickness = 0;
            Size s = chb.CheckedBoxImage != null ? chb.CheckedBoxImage.Size : chb.DefaultSize;
            chb.Layout = new ElementLayout(HAlignment.Right, VAlignment.Center, Thickness.Empty, s);
            return chb;
        }
    }

    //runtime class
    public class OptionSwitchButton : OptionCheckBox
    {
        protected override UIElement OnCreateElement()
        {
            // Marks the row as having a button before creating it.
            m_flags |= InternalOptionItemFlags.HasButton;
            UISwitchButton chb = new UISwitchButton();
            chb.IsFocusable = false;
            Size s = Size.Empty;
            // The image size is divided by the DPI scale when the X scale is above 1; for example,
            // 60 by 30 at 1.5 becomes 40 by 20. Only the X scale is tested, but the height is
            // divided by the Y scale.
            if (chb.CheckedBoxImage != null)
            {
                s = chb.CheckedBoxImage.Size;
                if (Constants.X_DPIScale > 1.0)
                {
                    s.Width = (int)(s.Width / Constants.X_DPIScale);
                    s.Height = (int)(s.Height / Constants.Y_DPIScale);
                }
            }
            else
                s = chb.DefaultSize;
            chb.FocusedBackground.BorderThickness = 0;
            chb.Layout = new ElementLayout(HAlignment.Right, VAlignment.Center, Thickness.Empty, s);
            return chb;
        }
    }
}
