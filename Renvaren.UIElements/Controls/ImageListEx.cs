/*
 * Wraps a Windows Forms ImageList created with 32-bit colour depth and exposes only its image size
 * and image collection; the wrapped list is disposed with this component.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Renvaren.Controls
{
	/// <summary>An image list for the elements (labels, bar items, lists); kept in 32-bit colour.</summary>
	[ToolboxItem(true)]
	public class ImageListEx : Component
	{
		readonly ImageList m_list = new ImageList() { ColorDepth = ColorDepth.Depth32Bit };

		public ImageListEx() { }
		/// <summary>
		/// Joins the container, so disposing the container also disposes this component.
		/// </summary>
		public ImageListEx(IContainer container) { container.Add(this); }

		public Size ImageSize { get { return m_list.ImageSize; } set { m_list.ImageSize = value; } }

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public ImageList.ImageCollection Images { get { return m_list.Images; } }

		protected override void Dispose(bool disposing)
		{
			if (disposing) m_list.Dispose();
			base.Dispose(disposing);
		}
	}
}
