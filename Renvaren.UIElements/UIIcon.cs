using System;
using Renvaren.UIElements;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Design;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Represents a composite of image and image index that is used to describe a common icon used on the element
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class UIIcon
	{
		private Image m_image;
		private int m_imageIndex;

		/// <summary>
		/// Initializes a new instance of the <see cref="UIIcon"/> class.
		/// </summary>
		public UIIcon()
		{
			this.m_image = null;
			// An index of -1 together with a null image is the empty state that IsEmpty reports.
			this.m_imageIndex = -1;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="UIIcon"/> class.
		/// </summary>
		/// <param name="image">The image.</param>
		/// <param name="imageIndex">Index of the image.</param>
		public UIIcon(System.Drawing.Image image, int imageIndex)
		{
			this.m_image = image;
			this.m_imageIndex = imageIndex;
		}

        /// <summary>
        /// Gets or sets the image that is displayed on the element.
        /// </summary>
        [Category("Image"), Description("Gets or sets the image that is displayed on the element.")]
        public System.Drawing.Image Image
        {
            get
            {
                return m_image;
            }
            set
            {
                // Assigning the same image again raises no PropertyChanged event.
                if (m_image != value)
                {
                    m_image = value;
                    OnPropertyChanged();
                }
            }
        }

		/// <summary>
		/// Determines whether serialize it.
		/// </summary>
		/// <returns><c>true</c> if an image is set.</returns>
		protected virtual bool ShouldSerializeImage()
		{
			return Image != null;
		}

		/// <summary>
		/// Resets the image.
		/// </summary>
		public virtual void ResetImage()
		{
			Image = null;
		}

		/// <summary>
		/// Gets or sets the image list index value of the image displayed on the element.
		/// </summary>
        [DefaultValue(-1), Description("Gets or sets the image list index value of the image displayed on the element."), Category("Image")]
        public int ImageIndex
		{
			get 
			{
				return m_imageIndex;
			}
			set 
			{
				if (m_imageIndex != value)
				{
					// Any negative index collapses to -1, so -5 and -1 both store -1; the equality
					// check above uses the raw value, so setting -5 while already at -1 still
					// raises PropertyChanged.
					if (value < -1)
						value = -1;
					m_imageIndex = value;
					OnPropertyChanged();
				}
			}
		}


		/// <summary>
		/// Gets a value indicating whether image and image index is empty.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsEmpty
		{
			get
			{
				// Both parts must be unset; an image with index -1, or index 0 with no image, is
				// not empty.
				return m_image == null && m_imageIndex < 0;
			}
		}

		/// <summary>
		/// Occurs when [property changed].
		/// </summary>
		public event EventHandler PropertyChanged;
		/// <summary>
		/// Raises the <see cref="E:PropertyChanged"/> event.
		/// </summary>
		protected virtual void OnPropertyChanged()
		{
			// The handler is read twice, so a subscriber removed between the check and the call
			// could leave a null delegate.
			if (PropertyChanged != null)
				PropertyChanged(this, EventArgs.Empty);
		}
	}
}
