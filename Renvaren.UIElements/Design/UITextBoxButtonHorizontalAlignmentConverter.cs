/*
 * Limits the drop-down for a text-box button's horizontal alignment to Left and Right.
 */
using System;
using System.ComponentModel;
using System.Collections;

namespace Renvaren.UIElements.Design
{
	/// <summary>
	/// Converter for UIElements' UITextBoxButton.HorizontalAlignment property
	/// </summary>
	public class UITextBoxButtonHorizontalAlignmentConverter : EnumConverter
	{
		public UITextBoxButtonHorizontalAlignmentConverter(Type type)
			: base(type)
		{
		}
		public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			TypeConverter.StandardValuesCollection baseCollection = base.GetStandardValues(context);

			ArrayList customCollection = new ArrayList(2);
			// Items that are not HAlignment fail the cast and are kept unchanged; the capacity of
			// 2 is only a starting size.
			foreach(object item in baseCollection)
				try
			{
				HAlignment alignment = (HAlignment) item;
				if(alignment == HAlignment.Left || alignment == HAlignment.Right)
					customCollection.Add(item);
			}
			catch
			{
				customCollection.Add(item);
			}
			return new TypeConverter.StandardValuesCollection(customCollection);
		}
	}
}
