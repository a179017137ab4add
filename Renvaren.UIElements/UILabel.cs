using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using Renvaren.Drawing;
using Renvaren.Controls;
using Renvaren.UIElements.Themes;

namespace Renvaren.UIElements
{
	#region Label

	/// <summary>
	/// Represents a static, read-only text and/or image display element.
	/// Typically, labels are used to caption or describe other elements on a UIForm or a UIElement.
	/// </summary>
	public class UILabel : UIControl
	{
		#region Implementation
		
		internal static int hMargin = Constants.DPIScaleX(3);

		string m_formatString = "{0}";
		internal UIStateIcons m_stateImages;

		#endregion Implementation

		/// <summary>
		/// Initializes a new instance of the UILabel class.
		/// </summary>
		public UILabel()
		{
			SetFlags(ElementInternalFlags.TransparentMouse | ElementInternalFlags.AutoSizeMode , ElementInternalFlags.IsFocusable | ElementInternalFlags.ClipContent | ElementInternalFlags.TransparentMouse | ElementInternalFlags.AutoSizeMode );
			m_layoutRules = LayoutBehaviorRules.Moveable;
		}

		/// <summary>
		/// Releases all resources used by the UILabel.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && m_stateImages != null)
			{
				m_stateImages.Dispose();
				m_stateImages = null;
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Gets the text string with formatting applied.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public virtual string DisplayText
		{
			get 
			{ 
				// The formatted text is cached in m_displayText. Anything that changes the format
				// must set it back to null.
				if (m_displayText == null)
				{
					// The default "{0}" skips String.Format and uses Text directly.
					if (m_formatString == null || m_formatString.CompareTo("{0}") == 0)
					{
						m_displayText = this.Text;
					}
					else
					{
						m_displayText = String.Format(m_formatString, Text);
					}
				}
				return m_displayText; 
			}
		}

		/// <summary>
		/// Gets or sets the string of format specifier characters that indicate
		/// how a text is to be displayed.
		/// </summary>
		/// <value>
		/// A <see cref="String"/> that specifies the format of a text.
		///  The default value is '{0}'.
		/// </value>
		[Category("Appearance")]
		[DefaultValue("{0}")]
		[Localizable(true)]
		[Description("The string of format specifier characters that indicate how a text is to be displayed.")]
		public virtual string TextFormat 
		{ 
			get { return m_formatString; }
			set
			{
				if (m_formatString != value)
				{
					m_displayText = null;
					m_formatString = value;
					InvalidateContent();
				}
			}
		}

        /// <summary>
        /// Enables and disables clipping of the content area.
        /// </summary>
        protected internal override bool ClipContentArea
        {
            // Clipping is turned off when there is no text, so an image-only label draws
            // unclipped.
            get { return base.ClipContentArea && !string.IsNullOrEmpty(this.DisplayText); }
            set { base.ClipContentArea = value; }
        }

		internal UIStateIcons StateImages
		{
			get
			{
				if (m_stateImages == null)
					m_stateImages = new UIStateIcons();
				
				return m_stateImages;
			}
		}

		internal UIIcon GetUIIcon(ElementState state)
		{
			if (m_stateImages == null)
				m_stateImages = new UIStateIcons();
			
			// Passing the handler means state icon changes reset auto-size and repaint the label.
			return m_stateImages.GetValidStateIcon(state, new EventHandler(OnStateIconPropertyChanged));
		}

		internal void OnStateIconPropertyChanged(object sender, EventArgs e)
		{
			ResetAutoSizeValue();
			Invalidate();
		}

		/// <summary>
		/// Gets or sets the image that is displayed on the label element.
		/// </summary>
		/// <value>
		/// An <see cref="Image"/> that represents the normal image displayed 
		/// on the label element.
		/// </value>
		[Description("Gets or sets the image that is displayed on the label element.")]
		[Category("Appearance - Image")]
		public Image Image
		{
			get
			{
				if (m_stateImages == null)
					return null;

				return m_stateImages.GetStateImage(ElementState.Normal);
			}

			set
			{
                if (this.Image != value)
				{
					GetUIIcon(ElementState.Normal).Image = value;
				}
			}
		}
		
		protected virtual bool ShouldSerializeImage()
		{
			if (m_stateImages == null)
				return false;
		
			return m_stateImages.ShouldSerializeImage(ElementState.Normal);
		}

		public virtual void ResetImage()
		{
			if (m_stateImages != null)
				m_stateImages.ResetImage(ElementState.Normal);
		}

		/// <summary>
		/// Gets or sets the transparent color of the normal image.
		/// </summary>
		/// <value>
		/// A <see cref="Color"/> that represents the transparent color of
		/// the image. The default value is Color.Transparent.
		/// </value>
		[DefaultValue(typeof(Color), "Transparent")]
		[Category("Appearance - Image")]
		[Description("Indicates whether specified color should be used as transparent.")]
		public Color ImageTransparentColor
		{
			get
			{
				if (m_stateImages == null)
					return Color.Transparent;

				return m_stateImages.ImageTransparentColor;
			}

			set
			{
                if (value != this.ImageTransparentColor)
				{
					StateImages.ImageTransparentColor = value;
					Invalidate();
				}
			}
		}
		
		/// <summary>
		/// Gets or sets the alignment of the image on the button element.
		/// </summary>
		/// <value>
		/// One of the <see cref="Alignment"/> values that determines the 
		/// alignment of the Image of the button element.
		/// </value>
		/// <remarks>
		/// The alignment of the Image is not relative to the boundaries of the button element.
		/// </remarks>
		[Description("Gets or sets the alignment of the image on the button element.")]
		[Category("Appearance - Image")]
		public Alignment ImageAlignment
		{
			get
			{
				if (m_stateImages == null)
					return Alignment.MiddleCenter;
				
				return m_stateImages.ImageAlignment;
			}

			set
			{
				if (this.ImageAlignment != value)
				{
					StateImages.ImageAlignment = value;
					ResetAutoSizeValue();
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the ImageList object that contains the Image displayed on the label element.
		/// </summary>
		/// <value>
		/// An <see cref="ImageList"/> that represents the list of images displayed
		/// on the label element. The default is null.
		/// </value>
		/// <remarks>
		/// Use the ImageIndex property to specify the index value of the Image (from the ImageList) you 
		/// desire to display on  the button.
		/// </remarks>
		[Description("Gets or sets the ImageList that contains the Image displayed on the label element.")]
		[Category("Appearance - Image")]
		public Renvaren.Controls.ImageListEx ImageList
		{
			get
			{
				if (m_stateImages == null)
					return null;

				return m_stateImages.ImageList;
			}

			set
			{
				if (this.ImageList != value)
				{
					StateImages.ImageList = value;
					ResetAutoSizeValue();
					Invalidate();
				}
			}
		}

		protected virtual bool ShouldSerializeImageList()
		{
			return ImageList != null && ImageList.Images.Count > 0;
		}

		public virtual void ResetImageList()
		{
			if (m_stateImages != null)
				this.ImageList = null;
		}

		/// <summary>
		/// Gets or sets the image list index value of the image displayed on the label element.
		/// </summary>
		/// <value>
		/// A zero-based index value that represents the position of the normal
		/// Image within the ImageList assigned to the ImageList property.
		/// </value>
		[Category("Appearance - Image")]
		[Description("Gets or sets the image list index value of the image displayed on the label element.")]
		public int ImageIndex
		{
			get
			{
				if (m_stateImages == null)
					return 0;

				return m_stateImages.GetImageIndex(ElementState.Normal);
			}

			set
			{
                if (this.ImageIndex != value)
				{
					GetUIIcon(ElementState.Normal).ImageIndex = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the position of text and image relative to each other.
		/// </summary>
		/// <value>
		/// One of the <see cref="TextImageRelation"/> values. The default is TextImageRelation.ImageBeforeText.
		/// </value>
		[Description("Gets or sets the position of text and image relative to each other.")]
		[Category("Appearance - Image")]
		public TextImageRelation TextImageRelation
		{
			get
			{
				if (m_stateImages == null)
					return TextImageRelation.ImageBeforeText;

				return m_stateImages.TextImageRelation;
			}

			set
			{
				if (this.TextImageRelation != value)
				{
					StateImages.TextImageRelation = value;
					ResetAutoSizeValue();
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the image that is displayed on the focused label element.
		/// </summary>
		/// <value>
		/// A <see cref="Image"/> that represents the focused image displayed 
		/// on the label element.
		/// </value>
		// focussed image
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Category("Appearance - Focused/Disabled/Pressed")]
		[Description("Gets or sets the image that is displayed on the focused label element.")]
		public UIIcon FocusedImage
		{
			get 
			{ 
				return GetUIIcon(ElementState.Focused);
			}
		}
		
		protected virtual bool ShouldSerializeFocusedImage()
		{
			if (m_stateImages == null)
				return false;
		
			return m_stateImages.ShouldSerializeImage(ElementState.Focused);
		}

		public void ResetFocusedImage()
		{
			if (m_stateImages != null)
				m_stateImages.ResetIcon(ElementState.Focused, new EventHandler(OnStateIconPropertyChanged));
		}

		/// <summary>
		/// Gets or sets the image that is displayed on the disabled label element.
		/// </summary>
		/// <value>
		/// A <see cref="Image"/> that represents the disabled image displayed 
		/// on the label element.
		/// </value>
		// disabled image
		[Category("Appearance - Focused/Disabled/Pressed")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Description("Gets or sets the image that is displayed on the disabled label element.")]
		public UIIcon DisabledImage
		{
			get
			{
				return GetUIIcon(ElementState.Disabled);
			}
		}
		
		protected virtual bool ShouldSerializeDisabledImage()
		{
			if (m_stateImages == null)
				return false;
		
			return m_stateImages.ShouldSerializeImage(ElementState.Disabled);
		}

		public void ResetDisabledImage()
		{
			if (m_stateImages != null)
				m_stateImages.ResetIcon(ElementState.Disabled, new EventHandler(OnStateIconPropertyChanged));
		}

		public override Size DesiredSize
		{
			get 
			{ 
				if (ElementContainer != null)
				{
					Size sz = DesiredContent(null);
					return AddPadding(sz);
				}
				else
				{
					return DefaultSize;
				}
			}
		}

		internal Size DesiredContent(Graphics gx)
		{
			Size sz = Size.Empty;
			Size imageSize = Size.Empty;

			string text = DisplayText;
			if (!String.IsNullOrEmpty(text))
			{
                // Without a Graphics, the overload that takes only the text is used.
                sz = gx != null ? MeasureString(gx, text) : MeasureString(text);
			}

			if (m_stateImages != null)
			{
				Image img = Image;
				int index = ImageIndex;
				// using ImageList
                if (m_stateImages.ImageList != null && index >= 0 && index < m_stateImages.ImageList.Images.Count)
				{
                    imageSize = m_stateImages.ImageList.ImageSize;
				}
                // without using images
                else if (img != null)
				{
					imageSize = img.Size;
				}
                else
				{
					// With no image at all, only the text size counts. For example, the layout
					// relation is then ignored.
					return sz;
				}

				if (m_stateImages.TextImageRelation == TextImageRelation.Overlay)
				{
					if (imageSize.Width > sz.Width)
						sz.Width = imageSize.Width;
					if (imageSize.Height > sz.Height)
						sz.Height = imageSize.Height;
				}
				else if (m_stateImages.TextImageRelation == TextImageRelation.ImageBeforeText ||
					m_stateImages.TextImageRelation == TextImageRelation.TextBeforeImage)
				{
					// Side-by-side layout adds widths plus a margin and takes the taller height.
					// For example, text 50x12 with a 16x16 image gives 69x16 when hMargin is 3.
					sz.Width += imageSize.Width + hMargin;
					if (imageSize.Height > sz.Height)
						sz.Height = imageSize.Height;
				}
				else
				{
					// Any relation that is not overlay or side-by-side stacks the two parts,
					// adding heights plus the margin.
					sz.Height += imageSize.Height + hMargin;
					if (imageSize.Width > sz.Width)
						sz.Width = imageSize.Width;
				}
			}
			return sz;
		}

		/// <summary>
		/// Measures the preferred size of the element.
		/// </summary>
		/// <param name="gx">A <see cref="Graphics"/> object used for text measurement.</param>
		/// <param name="availableSize">The size available for the element.</param>
		/// <returns>The preferred size of the element.</returns>
		internal protected override Size Measure(System.Drawing.Graphics gx, Size availableSize)
		{
			// A cached layout size is reused unless a new measure is needed.
			if (MeasureNeeded())
			{
				Size sz = DesiredContent(gx);
				return CorrectMeasure(sz);
			}
			return Layout.Size;
		}

		#region Drawing

		/// <summary>
        /// Overridden. See <see cref="Renvaren.UIElements.UIElement.OnPaint" />.
		/// </summary>
		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
		{
			OnDrawImageAndText(e, rect, this.DisplayText, this.ImageToDraw);
		}

		/// <summary>
		/// This returns the top-left point of a block of size sz in rect. It also shrinks the ref
		/// text rectangle by the space the block takes on the matching side.
		/// </summary>
		internal Point AlignmentToLocation(Alignment a, Rectangle rect, Size sz, ref Rectangle text)
		{
			Point point = rect.Location;
			switch (a)
			{
                case Alignment.TopCenter:
                    point.X = rect.X + (rect.Width - sz.Width) / 2;
                    text.Y += sz.Height;
                    text.Height -= sz.Height;
					return point;
				case Alignment.TopLeft:
					text.X += sz.Width + hMargin;
					text.Width -= sz.Width + hMargin;
					return point;
				case Alignment.TopRight:
					point.X = rect.Right - sz.Width;
                    text.Width -= sz.Width + hMargin;
					return point;
				case Alignment.MiddleLeft:
					point.Y = rect.Y + (rect.Height - sz.Height) / 2;
					text.X += sz.Width + hMargin;
					text.Width -= sz.Width + hMargin;
					return point;
				case Alignment.MiddleCenter:
					point.X = rect.X + (rect.Width - sz.Width) / 2;
					point.Y = rect.Y + (rect.Height - sz.Height) / 2;
					return point;
				case Alignment.MiddleRight:
					point.X = rect.Right - sz.Width;
					point.Y = rect.Y + (rect.Height - sz.Height) / 2;
					text.Width -= sz.Width + hMargin;
					return point;
				case Alignment.BottomLeft:
					point.Y = rect.Bottom - sz.Height;
					text.X += sz.Width + hMargin;
					text.Width -= sz.Width + hMargin;
					return point;
				case Alignment.BottomCenter:
					point.X = rect.X + (rect.Width - sz.Width) / 2;
					point.Y = rect.Bottom - sz.Height;
                    text.Height -= sz.Height;
					return point;
				case Alignment.BottomRight:
					point.X = rect.Right - sz.Width;
					point.Y = rect.Bottom - sz.Height;
					text.Width -= sz.Width + hMargin;
					return point;
				default:
					return point;
			}
		}

		internal Image ImageToDraw
		{
			get
			{
				if (m_stateImages == null)
					return null;

				return m_stateImages.GetImageToDraw(State);
			}
		}

		/// <summary>
		/// reserved
		/// </summary>
        protected Rectangle OnDrawImageAndText(UIPaintEventArgs e, Rectangle rect, string txt, Image image)
		{
			Rectangle text = rect;
			if (image != null && m_stateImages != null)
			{
				TextImageRelation imageRelation = m_stateImages.TextImageRelation;
				Alignment imageAlign = m_stateImages.ImageAlignment;
				Size imageSize = image.Size;

				// Layout uses the ImageList cell size when there is a list. offpos then centres
				// the actual image within that cell.
				Size ctrlSize = m_stateImages.ImageList != null ? m_stateImages.ImageList.ImageSize : imageSize;

				// Overlay, or missing text, places the image in the whole rectangle by the
				// image alignment; the text keeps the whole rectangle.
				if (imageRelation == TextImageRelation.Overlay || String.IsNullOrEmpty(txt))
				{
					Rectangle imageArea = text;
					Point p = AlignmentToLocation(imageAlign, rect, imageSize, ref imageArea);
                    m_stateImages.DrawImage(e, image, rect, p.X, p.Y);
				}
				else
				{
					Point offset = Point.Empty;							// relative offset of image to text
					Point offpos = Point.Empty;							// relative offset of image in control
					Size txtsz = MeasureString(e.Graphics, txt);
					Size textAndImage = txtsz;

					offpos.X = (ctrlSize.Width - imageSize.Width) / 2;
					offpos.Y = (ctrlSize.Height - imageSize.Height) / 2;

					if (imageRelation == TextImageRelation.ImageBeforeText || imageRelation == TextImageRelation.TextBeforeImage)
					{
						textAndImage.Width += ctrlSize.Width + hMargin;
						if (textAndImage.Height < ctrlSize.Height)
						{
							// When the image cell is taller than the text, the text is moved down
							// by half the difference so both are centred together.
							offset.Y = (ctrlSize.Height - textAndImage.Height) / 2;
							textAndImage.Height = ctrlSize.Height;
						}
					}
					else
					{
						textAndImage.Height += ctrlSize.Height + hMargin;
						if (textAndImage.Width < ctrlSize.Width)
						{
							offset.X = (ctrlSize.Width - textAndImage.Width) / 2;
							textAndImage.Width = ctrlSize.Width;
						}
					}

					// The combined text-and-image block is positioned by the text alignment, not
					// by the image alignment.
					Point p = AlignmentToLocation(m_textAlignment, rect, textAndImage, ref text);
					if (imageRelation == TextImageRelation.ImageBeforeText)
					{
						m_stateImages.DrawImage(e, image, rect, p.X + offpos.X, p.Y + (textAndImage.Height - imageSize.Height) / 2);
						text = new Rectangle(p.X + ctrlSize.Width + hMargin, p.Y + offset.Y, txtsz.Width, txtsz.Height);
					}
					else if (imageRelation == TextImageRelation.TextBeforeImage)
					{
						text = new Rectangle(p.X, p.Y + offset.Y, txtsz.Width, txtsz.Height);
						m_stateImages.DrawImage(e, image, rect, offpos.X + text.Right + hMargin, p.Y + (textAndImage.Height - imageSize.Height) / 2);
					}
					else if (imageRelation == TextImageRelation.ImageAboveText)
					{
						m_stateImages.DrawImage(e, image, rect, p.X + (textAndImage.Width - imageSize.Width) / 2, p.Y + offpos.Y);
						text = new Rectangle(p.X + offset.X, p.Y + ctrlSize.Height + hMargin, txtsz.Width, txtsz.Height);
					}
					else if (imageRelation == TextImageRelation.TextAboveImage)
					{
						text = new Rectangle(p.X + offset.X, p.Y, txtsz.Width, txtsz.Height);
						m_stateImages.DrawImage(e, image, rect, p.X + (textAndImage.Width - imageSize.Width) / 2, offpos.Y + text.Bottom + hMargin);
					}
				}
			}
			if (!string.IsNullOrEmpty(txt))
			{
				// The text rectangle is trimmed to the right and bottom edges of rect. Left and
				// top overflow are handled by clipping below.
				if (text.Right > rect.Right)
				{
					text.Width -= (text.Right - rect.Right);
				}
				if (text.Bottom > rect.Bottom)
				{
					text.Height -= (text.Bottom - rect.Bottom);
				}
				if (!HasFlags(ElementInternalFlags.ClipContent))
				{
					if(text.Left < rect.Left || text.Top < rect.Top)
					{
						// Without element clipping, text that starts left of or above rect gets a
						// temporary clip to rect. The previous clip is restored afterwards.
						UIClip oldClip = e.Clip;
						using (Region r = new Region(rect))
						{
							UIClip clip = new UIClip(r, rect);
							e.SetClip(clip);
							DrawString(e.Graphics, txt, text, DrawStringOptions.Clip);
							e.SetClip(oldClip);
						}
					}
					else
						DrawString(e.Graphics, txt, text, DrawStringOptions.Clip);
				}
				else
					DrawString(e.Graphics, txt, text, DrawStringOptions.Clip);
			}
			return text;
		}

		#endregion Drawing

        /// <summary>
        /// Overrides UIElement.SetDefaultAppearance.
        /// </summary>
        /// <param name="p">Appearance structure that will be filled with default control appearance.</param>
        internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
        {
			ElementState state = ElementState.Disabled;
			UIText te;
			if((te = p.GetText(state)) == null)
			{
				p.SetText(state, te = new UIText());
			}
			// Only the disabled state gets a default text colour. An existing UIText for that
			// state is reused, not replaced.
			te.ForeColor = SystemColors.GrayText;
        }
	}

	#endregion Label
}
