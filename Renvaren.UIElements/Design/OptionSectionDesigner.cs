/*
 * Reports the section's Items, read by reflection from the component, to the designer as
 * associated components in reverse order; when that property is missing or not an IList, the base
 * class's list is used.
 */
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Collections;
using System.Reflection;

namespace Renvaren.UIElements.Design
{
	public class OptionSectionDesigner : OptionItemDesigner
	{
		public OptionSectionDesigner()
		{
		}

		public override ICollection AssociatedComponents
		{
			get
			{
				IList list = this.Items;

				if (list != null)
				{
					object[] components = new object[list.Count];
					for (int i = 0; i < list.Count; i++)
						components[i] = list[list.Count - i - 1];
					return components;
				}
				return base.AssociatedComponents;
			}
		}

		public IList Items
		{
			get
			{
				IList list = ReflectionHelper.GetProperty(this.Component, "Items") as IList;
				return list;
			}
		}
	}
}
