/*
 * Design-time support for roller elements: a newly created plain roller gets three sample string
 * items, and a roller placed inside a roller panel has its appearance, focus and layout properties
 * hidden from the property list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;

namespace Renvaren.UIElements.Design
{
	public class UIRollerDesigner : UIElementDesigner
	{
		public UIRollerDesigner() : base()
		{
		}

		#region Initialization	
		public override void InitializeNewComponent(IDictionary defaultValues)
		{
			base.InitializeNewComponent(defaultValues);
			// Sample data is added only when the designer has a component after base
			// initialization.
			if (Component != null)
			{
				AddDefaultDataSource();
			}
		}

		protected virtual void AddDefaultDataSource()
		{
			// Case-insensitive full-name match, so derived types get no sample items.
			if (string.Compare(Component.GetType().FullName, "Renvaren.UIElements.UIRoller", true) != 0)
			{
				return;
			}
			PropertyDescriptorCollection pdc = TypeDescriptor.GetProperties(Component);
			if (pdc != null)
			{
				PropertyDescriptor dataSourceProp = pdc["StringData"];
				if (dataSourceProp != null)
				{
					string[] dataSource = new string[] { "Item 1", "Item 2", "Item 3" };
					dataSourceProp.SetValue(Component, dataSource);
				}
			}
		}
		#endregion

		#region Property filtering
		protected override void PreFilterProperties(IDictionary properties)
		{
			base.PreFilterProperties(properties);

			if (ParentElement != null)
			{
				// Type.GetType with a namespace-qualified name searches only the calling assembly
				// and the core library; if the type is not found, no properties are removed.
				Type panelType = Type.GetType("Renvaren.UIElements.UIRollerPanel");
				if (panelType == null)
				{
					return;
				}
				// When the parent is a roller panel or derives from it, these entries are removed
				// from the designer's property list; Remove ignores names that are absent.
				if (panelType.IsAssignableFrom(ParentElement.GetType()))
				{
					properties.Remove("AppearanceStyle");
					properties.Remove("BackColor");
					properties.Remove("BackgroundImage");
					properties.Remove("BackgroundImageLayout");
					properties.Remove("BackgroundImageProperties");
					properties.Remove("BackgroundGradient");
					properties.Remove("BorderColor");
					properties.Remove("BorderThickness");
					properties.Remove("RoundedCornerRadius");
					properties.Remove("RoundedCornerStyles");
					properties.Remove("IsFocusable");
					properties.Remove("DocumentMinSize");
					properties.Remove("BounceMode");
					properties.Remove("TabIndex");
					properties.Remove("TabStop");
					properties.Remove("EnableAutoResizeCell");
					properties.Remove("AutoSize");
					properties.Remove("Location");
					properties.Remove("Size");
					properties.Remove("Layout");
					properties.Remove("Margin");
					properties.Remove("HorizontalAlignment");
					properties.Remove("VerticalAlignment");
				}
			}
		}
		#endregion
	}
}
