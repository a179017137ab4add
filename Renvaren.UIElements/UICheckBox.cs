using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Renvaren.Drawing;
using Renvaren.UIElements.Themes;
namespace Renvaren.UIElements
{
    /// <summary>
    /// Represents a <see cref="UIButton"/> that can be checked.
    /// </summary>
    public class UICheckBox : UIButton
    {

        /// <summary>
        /// Four state images indexed by CheckBoxType. Until a setter runs this is the theme's
        /// shared array itself; SetBtnBitmap copies it before the first change so the theme is
        /// never modified.
        /// </summary>
        internal Bitmap[] m_bitmap;
        internal Alignment m_boxAlignment = Alignment.MiddleLeft;
        private bool m_ThreeState;

        /// <summary>
        /// Constructor.
        /// </summary>
        public UICheckBox()
        {
            // AutoCheck lets a click reach PerformCheck; AutoSizeMode lets DesiredSize drive the
            // size.
            SetFlags(ElementInternalFlags.AutoCheck | ElementInternalFlags.AutoSizeMode, true);
            m_layoutRules = LayoutBehaviorRules.Moveable;
            m_bitmap = UIThemeManager.CurrentTheme.CheckBoxBitmaps;
        }

        /// <summary>
        /// Get or set bitmap describing checked button state.
        /// </summary>
        [
        Description("Get or set bitmap describing checked button state."),
        Category("Appearance - State Images"),
        ]
        public Bitmap CheckedBoxImage
        {
            get
            {
                return m_bitmap[(int)CheckBoxType.Checked];
            }

            set
            {
                SetBtnBitmap(CheckBoxType.Checked, value);
            }
        }

        /// <summary>
        /// Returns true if images for <see cref="CheckedBoxImage"/> should be saved.
        /// </summary>
        /// <remarks>
        /// Default theme images are saved only for custom themes.
        /// </remarks>
        /// <returns>True or false.</returns>
        protected virtual bool ShouldSerializeCheckedBoxImage()
        {
            // This is a reference comparison, so an image with equal pixels that is a different
            // object still counts as changed and is saved.
            return (CheckedBoxImage != UIThemeManager.CurrentTheme.CheckBoxBitmaps[(int)CheckBoxType.Checked]);
        }

        /// <summary>
        /// Resets <see cref="CheckedBoxImage"/> to its default value.
        /// </summary>
        public virtual void ResetCheckedBoxImage()
        {
            CheckedBoxImage =
                UIThemeManager.CurrentTheme.CheckBoxBitmaps[(int)CheckBoxType.Checked];
        }

        /// <summary>
        /// Get or set bitmap describing unchecked button state.
        /// </summary>
        [
        Category("Appearance - State Images"),
        Description("Get or set bitmap describing unchecked button state."),
        ]
        public Bitmap UncheckedBoxImage
        {
            get
            {
                return m_bitmap[(int)CheckBoxType.Unchecked];
            }

            set
            {
                SetBtnBitmap(CheckBoxType.Unchecked, value);
            }
        }

        /// <summary>
        /// Returns true if images for <see cref="UncheckedBoxImage"/> should be saved.
        /// </summary>
        /// <remarks>
        /// Default theme images are saved only for custom themes.
        /// </remarks>
        /// <returns>True or false.</returns>
        protected virtual bool ShouldSerializeUncheckedBoxImage()
        {
            return (UncheckedBoxImage != UIThemeManager.CurrentTheme.CheckBoxBitmaps[(int)CheckBoxType.Unchecked]);
        }

        /// <summary>
        /// Resets <see cref="UncheckedBoxImage"/> to its default value.
        /// </summary>
        public virtual void ResetUncheckedBoxImage()
        {
            UncheckedBoxImage =
                UIThemeManager.CurrentTheme.CheckBoxBitmaps[(int)CheckBoxType.Unchecked];
        }

        /// <summary>
        /// Get or set bitmap describing disabled checked button state.
        /// </summary>
        [
        Description("Get or set bitmap describing disabled checked button state."),
        Category("Appearance - State Images"),
        ]
        public Bitmap DisabledCheckBoxImage
        {
            get
            {
                return m_bitmap[(int)CheckBoxType.Disabled];
            }

            set
            {
                SetBtnBitmap(CheckBoxType.Disabled, value);
            }
        }

        /// <summary>
        /// Returns true if images for <see cref="DisabledCheckBoxImage"/> should be saved.
        /// </summary>
        /// <remarks>
        /// Default theme images are saved only for custom themes.
        /// </remarks>
        /// <returns>True or false.</returns>
        protected virtual bool ShouldSerializeDisabledCheckBoxImage()
        {
            return (DisabledCheckBoxImage != UIThemeManager.CurrentTheme.CheckBoxBitmaps[(int)CheckBoxType.Disabled]);
        }

        /// <summary>
        /// Resets <see cref="DisabledCheckBoxImage"/> to its default value.
        /// </summary>
        public virtual void ResetDisabledCheckBoxImage()
        {
            DisabledCheckBoxImage =
                UIThemeManager.CurrentTheme.CheckBoxBitmaps[(int)CheckBoxType.Disabled];
        }

        /// <summary>
        /// Get or set bitmap describing indetermined button state.
        /// </summary>
        [
        Description("Get or set bitmap describing indetermined button state."),
        Category("Appearance - State Images"),
        ]
        public Bitmap IndeterminatedCheckBoxImage
        {
            get
            {
                return m_bitmap[(int)CheckBoxType.Indeterminated];
            }

            set
            {
                SetBtnBitmap(CheckBoxType.Indeterminated, value);
            }
        }

        /// <summary>
        /// Returns true if images for <see cref="IndeterminatedCheckBoxImage"/> should be saved.
        /// </summary>
        /// <remarks>
        /// Default theme images are saved only for custom themes.
        /// </remarks>
        /// <returns>True or false.</returns>
        protected virtual bool ShouldSerializeIndeterminatedCheckBoxImage()
        {
            return (IndeterminatedCheckBoxImage != UIThemeManager.CurrentTheme.CheckBoxBitmaps[(int)CheckBoxType.Indeterminated]);
        }

        /// <summary>
        /// Resets <see cref="IndeterminatedCheckBoxImage"/> to its default value.
        /// </summary>
        public virtual void ResetIndeterminatedCheckBoxImage()
        {
            IndeterminatedCheckBoxImage =
                UIThemeManager.CurrentTheme.CheckBoxBitmaps[(int)CheckBoxType.Indeterminated];
        }


        /// <summary>
        /// Provide the default size <see cref="UIButton"/> control.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        protected internal override Size DefaultSize
        {
            get
            {
                return new Size(100, 20);
            }
        }

        /// <summary>
        /// Gets calculated size required for rendering.
        /// </summary>
        public override Size DesiredSize
        {
            get
            {
                // Text cannot be measured without a container, so the fixed DefaultSize of 100x20
                // is returned instead.
                if (ElementContainer != null)
                {
                    Size txtSize = DesiredContent(null);
                    // Only the checked image sizes the box; the other state images are assumed to
                    // have the same size.
                    Bitmap stateImage = m_bitmap != null ? CheckedBoxImage : null;
                    Size boxSize = stateImage != null
                      ? stateImage.Size
                      : new Size(Constants.DPIScaleX(15), Constants.DPIScaleX(15));

                    switch (m_boxAlignment)
                    {
                        case Alignment.TopLeft:
                        case Alignment.MiddleLeft:
                        case Alignment.BottomLeft:
                        case Alignment.TopRight:
                        case Alignment.MiddleRight:
                        case Alignment.BottomRight:
                            // For a box at the side, the box width plus a gap is added to the text
                            // width. With 40x16 text, a 15x15 box and hMargin 2, the result is
                            // 57x16.
                            txtSize.Width += boxSize.Width + UILabel.hMargin;
                            break;
                        case Alignment.TopCenter:
                        case Alignment.BottomCenter:
                            // Centre alignments stack the box above or below the text, so only the
                            // height grows. MiddleCenter matches neither case and adds nothing.
                            txtSize.Height += boxSize.Height;
                            break;
                    }
                    // The text may be narrower or shorter than the box, so each side is raised to
                    // at least the box size before padding.
                    if (txtSize.Width < boxSize.Width) txtSize.Width = boxSize.Width;
                    if (txtSize.Height < boxSize.Height) txtSize.Height = boxSize.Height;


                    return AddPadding(txtSize);
                }
                else
                {
                    return DefaultSize;
                }
            }
        }

        /// <summary>
        /// Determine the location of the check box inside the control.
        /// </summary>
        /// <Remarks>
        /// This enum parameter has an influence on padding which can cause if
        /// the text to be wrapped.
        /// </Remarks>
        [
        Description("Determine the location of the check box inside the control."),
        Category("Appearance"),
        ]
        public Alignment CheckAlign
        {
            get
            {
                return m_boxAlignment;
            }

            set
            {
                if (m_boxAlignment != value)
                {
                    m_boxAlignment = value;
                    Invalidate();
                }

            }
        }

        /// <summary>
        /// Returns true if <see cref="CheckAlign"/> should be saved.
        /// </summary>
        /// <returns>True or false.</returns>
        protected virtual bool ShouldSerializeCheckBoxLocation()
        {
            // The name does not match CheckAlign, so the designer's ShouldSerialize lookup for
            // CheckAlign does not find this method.
            return (m_boxAlignment != Alignment.MiddleLeft);
        }

        /// <summary>
        /// Indicates whether the check box is checked or unchecked.
        /// </summary>
        [
        Description("Indicates whether the check box is checked or unchecked."),
        Category("Appearance"),
        ]
        public virtual bool Checked
        {
            get
            {
                // This is true for both Checked and Indeterminate. Setting Checked = true on an
                // indeterminate box therefore does nothing, because the value already reads as
                // true.
                if (HasSomeFlag(ElementInternalFlags.Pressed | ElementInternalFlags.Indeterminate))
                    return true;
                else
                    return false;
            }
            set
            {
                if (Checked != value)
                    CheckState = value ? CheckState.Checked : CheckState.Unchecked;
            }
        }

        /// <summary>
        /// Indicates the check state of the check box.
        /// </summary>
        [
        Description("Indicates the check state of the check box."),
        Category("Appearance"),
        ]
        public CheckState CheckState
        {
            get
            {
                // Pressed is tested first, so if both flags were set the state reads as Checked.
                if (HasFlags(ElementInternalFlags.Pressed))
                    return CheckState.Checked;
                if (HasFlags(ElementInternalFlags.Indeterminate))
                    return CheckState.Indeterminate;
                return CheckState.Unchecked;
            }
            set
            {
                if (value != CheckState)
                {
                    
                    // CheckedChanged follows only the Pressed flag. Indeterminate to Unchecked
                    // raises CheckStateChanged alone, even though Checked goes from true to false.
                    bool wasPressed = IsPressed;
                    // Both flags are cleared before one is set, so at most one of them is set
                    // afterwards. Unchecked means neither flag is set.
                    SetFlags(ElementInternalFlags.Indeterminate
                             |ElementInternalFlags.Pressed, false);

                    if (value == CheckState.Checked)
                    {
                        SetFlags(ElementInternalFlags.Pressed, true);
                    }
                    else if (value == CheckState.Indeterminate)
                    {
                        SetFlags(ElementInternalFlags.Indeterminate, true);
                    }
                    if (wasPressed != IsPressed)
                        OnCheckedChanged(EventArgs.Empty);
                    OnCheckStateChanged(EventArgs.Empty);
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Controls whether the user can select the indeterminate state of the CheckBox.
        /// </summary>
        [
        Category("Behavior"),
        Description("Controls whether the user can select the indeterminate state of the CheckBox."),
        ]
        public bool ThreeState
        {
            get
            {
                return m_ThreeState;
            }
            set
            {
                if (m_ThreeState != value)
                {
                    m_ThreeState = value;
                    // Turning off three-state mode moves an indeterminate box to Checked, so it
                    // never stays in a state the user could not reach by clicking.
                    if (!value && CheckState == CheckState.Indeterminate)
                        CheckState = CheckState.Checked;
                }
            }
        }

        event EventHandler checkStateChanged;
        /// <summary>
        /// Occurs when the value of the <see cref="CheckState"/> property changes.
        /// </summary>
        public event EventHandler CheckStateChanged
        {
            // Synchronized locks the whole instance during add and remove. Raising the event does
            // not take that lock.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                checkStateChanged += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                checkStateChanged -= value;
            }
        }

        event EventHandler checkedChanged;
        /// <summary>
        /// Occurs when the value of the <see cref="Checked"/> property changes.
        /// </summary>
        public event EventHandler CheckedChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                checkedChanged += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                checkedChanged -= value;
            }
        }

        /// <summary>
        /// Raises the <see cref="CheckStateChanged"/> event.
        /// </summary>
        protected virtual void OnCheckStateChanged(EventArgs e)
        {
            if (checkStateChanged != null)
            {
                checkStateChanged(this, e);
            }
        }
        /// <summary>
        /// Raises the <see cref="CheckedChanged"/> event.
        /// </summary>
        protected virtual void OnCheckedChanged(EventArgs e)
        {
            if (checkedChanged != null)
            {
                checkedChanged(this, e);
            }
        }

        private Bitmap StateBitmap
        {
            get
            {
                CheckState state = this.CheckState;
                if (state == CheckState.Indeterminate)
                {
                    return IndeterminatedCheckBoxImage;
                }
                else
                {
                    // An indeterminate box shows the same image whether enabled or not. A disabled
                    // unchecked box also reuses the enabled unchecked image.
                    if (Enabled)
                    {
                        if (state == CheckState.Checked)
                            return CheckedBoxImage;
                        else
                            return UncheckedBoxImage;
                    }
                    else
                    {
                        if (state == CheckState.Checked)
                            return DisabledCheckBoxImage;
                        else
                            return UncheckedBoxImage;
                    }
                }
            }
        }

        /// <summary>
        /// Invert the checked value
        /// </summary>
        protected override bool PerformCheck()
        {
            // The three-state cycle is Unchecked, then Checked, then Indeterminate, then back to
            // Unchecked. Two-state mode simply inverts Checked.
            if (!m_ThreeState)
            {
                Checked = !Checked;
            }
            else
            {
                switch (CheckState)
                {
                    case CheckState.Checked:
                        {
                            CheckState = CheckState.Indeterminate;
                        }
                        break;
                    case CheckState.Indeterminate:
                        {
                            CheckState = CheckState.Unchecked;
                        }
                        break;
                    case CheckState.Unchecked:
                        {
                            CheckState = CheckState.Checked;
                        }
                        break;
                }

            }
            // The return value is the Pressed flag, so it is true only in the Checked state and
            // false for Indeterminate.
            return IsPressed;
        }

        /// <summary>
        /// Performs scheduled rendering to a specific surface.
        /// </summary>
        /// <see cref="UIElement.OnPaint"/>
        protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
        {
            Rectangle clip = rect;
            Bitmap stateImage = m_bitmap != null ? StateBitmap : null;

            Size boxSize = Size.Empty;
            if (stateImage != null)
            {
                boxSize = stateImage.Size;
            }
            else
            {
                boxSize.Width = boxSize.Height = Constants.DPIScaleX(15);
            }

            // AlignmentToLocation places the box and takes its area out of clip by reference, so
            // the text and image drawn after it stay clear of the box.
            Point itemLocation = AlignmentToLocation(m_boxAlignment, rect, boxSize, ref clip);
            if (stateImage != null)
            {
                ImageBrushProperties.DrawImage(e, stateImage, itemLocation);
            }
            else
            {
                DrawCheckBox(e.Graphics, itemLocation, boxSize, this.CheckState, Enabled);
            }
            OnDrawImageAndText(e, clip, DisplayText, ImageToDraw);
        }

        /// <summary>
        /// A single shared pen is used for every check box. Its Width is changed on each call, so
        /// drawing must stay on one thread.
        /// </summary>
        internal static Pen m_BoxPen;
        /// <summary>
        /// Draws default check box.
        /// </summary>
        /// <param name="g">Graphics object for a drawing operations.</param>
        /// <param name="pos">Top left position in pixels.</param>
        /// <param name="sz">Size in pixels.</param>
        /// <param name="state">The <see cref="CheckState"/> of the check box.</param>
        /// <param name="bEnabled">Enabled state of the check box.</param>
        public static void DrawCheckBox(Graphics g, Point pos, Size sz, CheckState state, bool bEnabled)
        {
            if (m_BoxPen == null)
                m_BoxPen = new Pen(Color.Black);

            if (state == CheckState.Checked)
            {
                m_BoxPen.Width = 1;
                // The tick is drawn as a band of 1-pixel diagonal lines stacked down by i. At 96
                // DPI that is (int)3.5 = 3 rows; at 144 DPI it is (int)5.25 = 5 rows.
                float resize = g.DpiY / 96;
                for (int i = 0; i < (int)(3.5 * resize); i++)
                {
                    g.DrawLine(m_BoxPen, pos.X + (int)(sz.Width / 5.0), pos.Y + (int)(sz.Height / 2.7272 + i), pos.X + (int)(sz.Width / 2.5), pos.Y + (int)(sz.Height / 1.764 + i));
                    g.DrawLine(m_BoxPen, pos.X + (int)(sz.Width / 2.307), pos.Y + (int)(sz.Height / 1.764 + i), pos.X + (int)(sz.Width / 1.3043), pos.Y + (int)(sz.Height / 4.2850 + i));
                }
            }
            else if (state == CheckState.Indeterminate)
            {
                float resize = g.DpiY / 96;
                m_BoxPen.Width = resize;
                int y = 0;
                g.DrawLine(m_BoxPen, pos.X + (int)(sz.Width / 5.0), pos.Y + (int)(sz.Height / 2.7272 + y), pos.X + (int)(sz.Width / 2.5), pos.Y + (int)(sz.Height / 1.764 + y));
                g.DrawLine(m_BoxPen, pos.X + (int)(sz.Width / 2.307), pos.Y + (int)(sz.Height / 1.764 + y), pos.X + (int)(sz.Width / 1.3043), pos.Y + (int)(sz.Height / 4.2850 + y));
                // The indeterminate mark draws only the top and bottom outline of the tick band.
                // The last row sits at 2 at 96 DPI, and two vertical lines then close the ends.
                y = (int)(3.5 * resize) - 1;
                g.DrawLine(m_BoxPen, pos.X + (int)(sz.Width / 5.0), pos.Y + (int)(sz.Height / 2.7272 + y), pos.X + (int)(sz.Width / 2.5), pos.Y + (int)(sz.Height / 1.764 + y));
                g.DrawLine(m_BoxPen, pos.X + (int)(sz.Width / 2.307), pos.Y + (int)(sz.Height / 1.764 + y), pos.X + (int)(sz.Width / 1.3043), pos.Y + (int)(sz.Height / 4.2850 + y));
                int edge = (int)(resize) - 1;
                g.DrawLine(m_BoxPen, pos.X + (int)(sz.Width / 5.0), pos.Y + (int)(sz.Height / 2.7272 + edge), pos.X + (int)(sz.Width / 5.0), pos.Y + (int)(sz.Height / 2.7272 + y + edge));
                g.DrawLine(m_BoxPen, pos.X + (int)(sz.Width / 1.3043), pos.Y + (int)(sz.Height / 5.0 + edge), pos.X + (int)(sz.Width / 1.3043), pos.Y + (int)(sz.Height / 5.0 + y + edge));
            }
            // The frame width follows the horizontal DPI; at 96 DPI it is 1 and off is 0. The
            // right and bottom edges are pulled in by the pen width so the frame stays inside sz.
            m_BoxPen.Width = g.DpiX / 96;
            int off = (int)(m_BoxPen.Width - 1);

            g.DrawRectangle(m_BoxPen, pos.X, pos.Y + off, sz.Width - off - (int)m_BoxPen.Width, sz.Height - off - (int)m_BoxPen.Width);
        }
        void SetBtnBitmap(CheckBoxType type, Bitmap bmp)
        {
            if (m_bitmap[(int)type] != bmp)
            {
                // A UISwitchButton starts from the switch images, so the theme array being
                // compared against must match the one the instance began with.
                Bitmap[] defBitmap = (this is UISwitchButton)
                  ? UIThemeManager.CurrentTheme.SwitchButtonBitmaps
                  : UIThemeManager.CurrentTheme.CheckBoxBitmaps;
                if (m_bitmap == defBitmap)
                {
                    // The array is copied before the first write, so changing one control's image
                    // does not change the theme array shared by every other control.
                    m_bitmap = new Bitmap[4]{
                defBitmap[0],
                defBitmap[1],
                defBitmap[2],
                defBitmap[3]
                }; // private array
                }
                m_bitmap[(int)type] = bmp;
                Invalidate();
            }
        }

        internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
        {
            // A Default appearance style leaves the appearance as it is here; other styles receive
            // the check box colours of the theme.
            if (p.AppearanceStyle != AppearanceStyle.Default)
                p.SetChecBoxApparence(colors);
        }

        internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
        {
            p.SetChecBoxApparence(style.Colors);
            TextAlignment = Alignment.MiddleLeft;
            Padding = new Thickness(2);
        }
    }
}
