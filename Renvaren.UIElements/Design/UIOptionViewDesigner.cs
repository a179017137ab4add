/*
 * Design-time setup for an option view: a newly created view gets one section holding a label, a
 * check box and a switch button, and the view's sections are reported as its associated
 * components. The section and item types are found by name in the assembly that declares the
 * Sections and Items property types. Each of them is created through the designer host.
 */
namespace Renvaren.UIElements.Design
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.ComponentModel.Design;

	public class UIOptionViewDesigner : UIScrollViewDesigner
	{
		public UIOptionViewDesigner()
		{
		}

		public override void InitializeNewComponent(IDictionary defaultValues)
		{
			base.InitializeNewComponent (defaultValues);

			if (this.Component != null)
			{
				this.AddDefaultOptionItems();
			}
		}

		/// <summary>
		/// Each missing piece ends the method quietly. The section is added before its items, so a
		/// failure while filling it leaves an empty section in place. An item type missing from the
		/// assembly is skipped on its own while the others are still added.
		/// </summary>
		protected virtual void AddDefaultOptionItems()
		{
			PropertyDescriptorCollection props = TypeDescriptor.GetProperties(this.Component);
			if (props == null)
				return;

			PropertyDescriptor prop = props["Sections"];
			if (prop == null)
				return;

			IList sections = prop.GetValue(this.Component) as IList;
			if (sections == null)
				return;

			Type sectionType = prop.PropertyType.Assembly.GetType("Renvaren.UIElements.OptionSection");
			if (sectionType == null)
				return;

			object section = this.CreateOption(sectionType);
			if (section == null)
				return;

			sections.Add(section);

			props = TypeDescriptor.GetProperties(section);
			if (props == null)
				return;

			prop = props["Items"];
			if (prop == null)
				return;

			IList items = prop.GetValue(section) as IList;
			if (items == null)
				return;

			Type labelType = prop.PropertyType.Assembly.GetType("Renvaren.UIElements.OptionLabel");
			if (labelType != null)
			{
				IComponent component = this.CreateOption(labelType);
				if (component != null)
					items.Add(component);
			}
			
			Type checkBoxType = prop.PropertyType.Assembly.GetType("Renvaren.UIElements.OptionCheckBox");
			if (checkBoxType != null)
			{
				IComponent component = this.CreateOption(checkBoxType);
				if (component != null)
					items.Add(component);
			} 

			Type switchType = prop.PropertyType.Assembly.GetType("Renvaren.UIElements.OptionSwitchButton");
			if (switchType != null)
			{
				IComponent component = this.CreateOption(switchType);
				if (component != null)
					items.Add(component);
			}
		}

		public override System.Collections.ICollection AssociatedComponents
		{
			get
			{
				IList list = this.Sections;
				if (list != null)
				{
					// Sections come back in reverse order, so A, B, C yields C, B, A. Without a
					// Sections list the base result is used.
					object[] components = new object[list.Count];
					for (int i = 0; i < list.Count; i++)
					{
						components[i] = list[list.Count - i - 1];
					}
					return components;
				}
				else return base.AssociatedComponents;
			}
		}
		public System.Collections.IList Sections
		{
			get
			{
				IList sections = ReflectionHelper.GetProperty(this.Component, "Sections") as IList;
				return sections;
			}
		}

		private IComponent CreateOption(Type type)
		{
			// Created through the host so the option joins the design container. Then its own
			// designer, if it implements IComponentInitializer, runs its new-component setup with
			// no default values.
			IComponent component = this.DesignerHost.CreateComponent(type);

			IComponentInitializer initializer = this.DesignerHost.GetDesigner(component) as IComponentInitializer;
			if (initializer != null)
				initializer.InitializeNewComponent(null);

			return component;
		}
	}
}
