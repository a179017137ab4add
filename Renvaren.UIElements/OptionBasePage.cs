using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using Renvaren.Drawing;
using Renvaren.UIElements.Themes;
using Renvaren.UIElements.Design;

namespace Renvaren.UIElements
{
    /// <summary>
    /// Represents <see cref="OptionLabel"/> instance that is derived from one of the Form classes <see cref="UIForm"/>,
    /// <see cref="UIDialog"/>, or <see cref="UIOptionView"/>
    /// </summary>
    [Designer(typeof(OptionItemDesigner))]
    public class OptionBasePage : OptionLabel
    {
        Bitmap m_actionImage;
        internal OptionBasePage m_parent;
        internal Point m_lastScrollPos = Point.Empty;

        #region constructors

        /// <summary>
        /// Creates a new <see cref="OptionBasePage"/> instance.
        /// </summary>
        /// <param name="title">The string value representing the option view item.</param>
        public OptionBasePage(string title)
            : base(title)
        {     
        }

        /// <summary>
        /// Creates a new <see cref="OptionBasePage"/> instance.
        /// </summary>
        /// <param name="type"><see cref="OptionLabelType"/> option view item figure</param>
        /// <param name="title">The string value representing the option view item</param>
        /// <param name="subtitle">The string value representing optional subtitle for the option view item</param>
        public OptionBasePage(OptionLabelType type, string title, string subtitle)
            : base(type, title, subtitle)
        {
        }

        #endregion constructors

        #region overrides

        /// <summary>
        /// Draws the arrow bitmap at the right side of the given rectangle.
        /// </summary>
        /// <param name="e">Specifies where to draw(e.Graphics)</param>
        /// <param name="rect">drawing rectangle</param>
        protected internal override void DrawRightControl(UIPaintEventArgs e, Rectangle rect, Point pos)
        {
            Bitmap img = ArrowBitmap;
            if (img != null)
            {
                int rh = rect.Height;
                int w = img.Width;
                int h = img.Height;
                int rightMargin = Constants.DPIScaleX(5);
                // Right-aligned with a 5-pixel scaled margin and vertically centered; for example,
                // a 20-high row with a 10-high image gives a top offset of 5.
                Rectangle rc = new Rectangle(rect.Right - w - rightMargin, rect.Top + (rh - h) / 2, w, h);
                GraphicsEx.DrawImageEx(e.Graphics, img, rc, 0, 0, w, h, null);
            }
        }
        #endregion overrides

        #region properties

        /// <summary>
        /// Gets or sets the bitmap image drawn at the right side if the <see cref="OptionBasePage"/>.        
        /// </summary>
        [Category("Appearance")]
        public virtual Bitmap ArrowBitmap
        {
            get
            {
                if (m_actionImage == null)
                {
                    // Loaded lazily from the current theme; going through the setter also
                    // invalidates the item.
                    ArrowBitmap = UIThemeManager.CurrentTheme.LoadImage(ResourceImagesName.ArrowRight);
                }
                return m_actionImage;
            }
            set
            {
                m_actionImage = value;
                Invalidate();
            }
        }
        #endregion properties
        #region form management
        
        /// <summary>
        /// Gets the next page form associated with this page
        /// </summary>
        protected internal virtual UIBaseForm GetForm(UIOptionView view)
        {
            return null;
        }
        #endregion form management

    }
}
