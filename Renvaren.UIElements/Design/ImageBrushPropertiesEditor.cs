/*
 * Shows a property's value in the property grid as a swatch filled with its TransparentColor,
 * without offering any editor. A null value, or one with no such property, falls back to the base
 * painting.
 */
using System.ComponentModel;
using System.Reflection;
using System.Drawing;
using System.Drawing.Design;

namespace Renvaren.UIElements.Design
{
	public class ImageBrushPropertiesEditor : UITypeEditor
	{
		public ImageBrushPropertiesEditor()
		{
		}

		public override void PaintValue(PaintValueEventArgs e)
		{
			if(e.Value != null)
			{
				PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(e.Value);
				if(properties != null)
				{
					PropertyDescriptor transColor = properties["TransparentColor"];
					if(transColor != null)
					{
						Color c = (Color) transColor.GetValue(e.Value);
						using(SolidBrush brush = new SolidBrush(c))
						{
							e.Graphics.FillRectangle(brush, e.Bounds);
						}
						return; // prevent default paintvalue
					}
				}
			}
			base.PaintValue (e);
		}

		public override bool GetPaintValueSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			// None means no drop-down or dialog is offered; the editor only paints.
			return UITypeEditorEditStyle.None;
		}
	}
}
