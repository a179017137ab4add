/*
 * Collection editor for option items that renames the dialog title and widens the choices offered
 * by Add. Besides the base item types, it offers every type in the first item type's assembly that
 * derives from that type and has a public parameterless constructor.
 */
using System;
using System.ComponentModel.Design;
using System.Collections.Generic;

namespace Renvaren.UIElements.Design
{
	public class OptionItemCollectionEditor : CollectionEditor
	{
		public OptionItemCollectionEditor(Type type)
			: base(type)
		{
		}

		protected override CollectionForm CreateCollectionForm()
		{
			CollectionForm form = base.CreateCollectionForm();

			if (form != null)
			{
				form.Text = form.Text.Replace("OptionLabel", "OptionItem");
			}
			return form;
		}

		protected override Type[] CreateNewItemTypes()
		{
			Type[] types = base.CreateNewItemTypes();

			// Only the first base item type serves as the root; the base list keeps its order and
			// new types are appended without duplicates.
			if (types != null && types.Length > 0 && types[0] != null)
			{
				Type baseType = types[0];
				Type[] allTypes = baseType.Assembly.GetTypes();
				List<Type> result = new List<Type>(types);

				foreach (Type type in allTypes)
				{
					if (baseType.IsAssignableFrom(type) && !result.Contains(type) && IsOptionItemSupported(type))
					{
						result.Add(type);
					}
				}

				return result.ToArray();
			}
			return types;
		}

		private bool IsOptionItemSupported(Type type)
		{
			return type.GetConstructor(System.Type.EmptyTypes) != null;
		}
	}
}
