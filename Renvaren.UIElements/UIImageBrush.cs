/*
 * Holds a brush's image with its layout and properties, and tracks ownership through the caller's
 * flags, where the ImageShared bit marks an image this brush must not dispose.
 */
namespace Renvaren.UIElements
{
	using System;
	using System.Drawing;

	using Renvaren.Drawing;

	internal class UIImageBrush
	{
		public Image m_image;

		public bool ResetAll(ref InternalBrushFlags flags)
		{
			this.m_imageBrushProperties = ImageBrushProperties.Empty;
			this.m_imageLyout = ImageLayout.Tile;
			return this.ResetImage(ref flags);
		}

		/// <summary>
		/// Disposes only when ImageShared is clear, then sets ImageShared and clears the alpha
		/// flag; returns false, touching nothing, when no image is held.
		/// </summary>
		public bool ResetImage(ref InternalBrushFlags flags)
		{
			if(m_image != null)
			{
				if(this.m_image != null && (byte)(flags & InternalBrushFlags.ImageShared) == 0)
				{
					this.m_image.Dispose();
				}
				this.m_image = null;
				flags = (InternalBrushFlags)((byte)flags | (byte)InternalBrushFlags.ImageShared);
				this.m_imageBrushProperties.HasAlphaChannel = false;
				return true;
			}
			return false;
		}

		public bool SetImage(Image value, ref InternalBrushFlags flags)
		{
			// Reassigning the same instance is a no-op; otherwise the old image is released before
			// the new one is checked for alpha.
			if(m_image != value)
			{
				this.ResetImage(ref flags);
				this.m_image = value;
				this.m_imageBrushProperties.HasAlphaChannel = this.m_image != null && this.m_image is Bitmap && BitmapEx.HasAlphaChannel(this.m_image as Bitmap);
				return true;
			}
			return false;
		}

		public bool HasSolidFill
		{
			get
			{
				// A null image, an alpha channel or any layout other than Tile gives false.
				return m_image != null && !this.m_imageBrushProperties.HasAlphaChannel && this.m_imageLyout == ImageLayout.Tile;
			}
		}

		public bool Equals(UIImageBrush src)
		{
			if(!this.m_imageBrushProperties.Equals((ImageBrushProperties)src.m_imageBrushProperties))
			{
				return false;
			}
			if(m_imageLyout != src.m_imageLyout)
			{
				return false;
			}
			if(this.m_image != null && src.m_image != null)
			{
				if(!this.m_image.Equals(src.m_image))
				{
					return false;
				}
			}
			else if(this.m_image != null || src.m_image != null)
			{
				return false;
			}
			return true;
		}

		public void Copy(UIImageBrush src, ref InternalBrushFlags flags)
		{
			this.m_imageBrushProperties = src.m_imageBrushProperties;
			this.m_imageLyout = src.m_imageLyout;
			this.m_image = src.m_image;
			// The image reference is shared with the source, so ImageShared keeps this brush from
			// disposing it.
			flags = (InternalBrushFlags)((byte)flags | (byte)InternalBrushFlags.ImageShared);
		}

		public ImageBrushProperties		m_imageBrushProperties = ImageBrushProperties.Empty;
		public ImageLayout					m_imageLyout = ImageLayout.Tile;
	}
}
