/*
 * Hides a fixed list of layout, state and identity properties when an arrow element is expanded in
 * a property grid. GetProperties takes the base expandable list and keeps only descriptors whose
 * names are not in FilterProperties.
 */
namespace Renvaren.UIElements.Design
{
	using System;
	using System.ComponentModel;
	using System.Collections.Generic;
	using System.Reflection;

	public class UIArrowElementConverter : ExpandableObjectConverter
	{
		private static readonly string[] FilterProperties = new[]{
			"Enabled",
			"TabIndex",
			"Visible",
			"Name",
			"AutoSize",
			"IsPressed",
			"Margin",
			"Size",
			"Location",
			"HorizontalAlignment",
			"VerticalAlignment",
			"IsFocusable",
			"FocusedBackground",
		};

		public UIArrowElementConverter() 
		{ }

		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
		{
			PropertyDescriptorCollection all = base.GetProperties(context, value, attributes);
			List<PropertyDescriptor> list = new List<PropertyDescriptor>();
			foreach (PropertyDescriptor pd in all)
			{
				if (!FilterProperty(pd.Name))
					list.Add(pd);
			}
			return new PropertyDescriptorCollection(list.ToArray());
		}

		/// <summary>
		/// Matching is an exact, case-sensitive comparison, so a differently cased name is kept
		/// visible.
		/// </summary>
		private bool FilterProperty(string name)
		{
			foreach (string filterProperty in FilterProperties)
				if (filterProperty.Equals(name))
					return true;
			return false;
		}
	}
}
