using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace Renvaren.UIElements.Design
{
	/// <summary>Layout presets the designers assign.</summary>
	public static class ElementPos
	{
		/// <summary>Stretched over the whole parent, no margins.</summary>
		public static readonly ElementLayout Parent = new ElementLayout(0);
	}

	/// <summary>Shows ElementLayout's parts in the property grid and writes it as a constructor call.</summary>
	public class ElementLayoutConverter : ExpandableObjectConverter
	{
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			return destinationType == typeof(InstanceDescriptor) || base.CanConvertTo(context, destinationType);
		}

		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			if (destinationType == typeof(InstanceDescriptor) && value is ElementLayout)
			{
				ElementLayout l = (ElementLayout)value;
				return new InstanceDescriptor(typeof(ElementLayout).GetConstructor(new Type[] { typeof(HAlignment), typeof(VAlignment), typeof(int), typeof(int), typeof(int), typeof(int), typeof(int), typeof(int) }),
					new object[] { l.HorizontalAlignment, l.VerticalAlignment, l.LeftMargin, l.TopMargin, l.RightMargin, l.BottomMargin, l.Width, l.Height });
			}
			return base.ConvertTo(context, culture, value, destinationType);
		}

		public override bool GetCreateInstanceSupported(ITypeDescriptorContext context) { return true; }

		public override object CreateInstance(ITypeDescriptorContext context, IDictionary v)
		{
			return new ElementLayout((HAlignment)v["HorizontalAlignment"], (VAlignment)v["VerticalAlignment"], (int)v["LeftMargin"], (int)v["TopMargin"],
				(int)v["RightMargin"], (int)v["BottomMargin"], (int)v["Width"], (int)v["Height"]);
		}
	}

	/// <summary>Shows a grid row/column definition's parts and writes it as a constructor call.</summary>
	public class GridLinePositionConverter : ExpandableObjectConverter
	{
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			return destinationType == typeof(InstanceDescriptor) || base.CanConvertTo(context, destinationType);
		}

		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			GridLinePosition p = value as GridLinePosition;
			if (destinationType == typeof(InstanceDescriptor) && p != null)
				return new InstanceDescriptor(typeof(GridLinePosition).GetConstructor(new Type[] { typeof(double), typeof(GridLineValueType), typeof(bool) }),
					new object[] { p.Value, p.ValueType, p.Visible });
			return base.ConvertTo(context, culture, value, destinationType);
		}
	}

	/// <summary>Lists the template elements of the form for the list view's template properties.</summary>
	public class DataTemplateConverter : ReferenceConverter
	{
		public DataTemplateConverter(Type type) : base(typeof(UIControl)) { }

		protected override bool IsValueAllowed(ITypeDescriptorContext context, object value)
		{
			UIControl c = value as UIControl;
			return c != null && c.IsTemplate;
		}
	}

	/// <summary>Shows a spin button's own properties under the numeric up-down's property.</summary>
	public class UINumericUpDownSpinButtonConverter : ExpandableObjectConverter
	{
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			return destinationType != typeof(InstanceDescriptor) && base.CanConvertTo(context, destinationType);
		}
	}

	/// <summary>Children of a UIStackPanel are added in code only: its designer takes no drops.</summary>
	public class UIStackPanelDesigner : UIPanelDesigner
	{
		protected internal override void OnDragEnter(DragEventArgs de) { de.Effect = DragDropEffects.None; }
		protected internal override void OnDragOver(DragEventArgs de) { de.Effect = DragDropEffects.None; }
		protected internal override void OnDragDrop(DragEventArgs de) { de.Effect = DragDropEffects.None; }
	}
}
