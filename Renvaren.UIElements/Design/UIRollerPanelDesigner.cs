namespace Renvaren.UIElements.Design
{
	using System;
	using System.Drawing.Design;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Collections;


	/// <summary>
	/// Designer for <see cref="UIRollerPanel"/>
	/// </summary>
	public class UIRollerPanelDesigner : UIElementDesigner
	{
		public UIRollerPanelDesigner()
		{ }

		/// <summary>
		/// Initializes the designer for a component.
		/// </summary>
		/// <param name="defaultValues">If null, initializes a brand-new component to the default values; otherwise, initializes a new component that is being created as a copy of another component.</param>
		public override void InitializeNewComponent(IDictionary defaultValues)
		{
			base.InitializeNewComponent(defaultValues);

			// A new roller panel starts with one roller so it shows content as soon as it is
			// dropped on the form.
			AddEmptyRoller();
		}

		/// <summary>
		/// Inserts an empty roller into the designer.
		/// </summary>
		private void AddEmptyRoller()
		{
			if(Component != null)
			{
				PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(Component);
				if(properties != null)
				{
					PropertyDescriptor property = properties["Rollers"];
					if(property != null)
					{
						IList collection = property.GetValue(Component) as IList;
						UIRollerCollectionEditor editor = property.GetEditor(typeof(UITypeEditor)) as UIRollerCollectionEditor;

						if(collection != null && editor != null)
						{
							// The roller type comes from the collection editor, so the added item
							// matches what the editor would create.
							Type type = editor.ItemType;
							if(type != null && DesignerHost != null)
							{
								IComponent component = DesignerHost.CreateComponent(type);
								if(component != null)
								{
									// The roller gets its own designer defaults, as if it had been
									// created from the toolbox.
									IComponentInitializer designer = DesignerHost.GetDesigner(component) as IComponentInitializer;
									if(designer != null)
									{
										designer.InitializeNewComponent(null);
									}

									//disable control name serialization
									TypeDescriptor.AddAttributes(component, new Attribute[] { new DesignTimeVisibleAttribute(false) });
									// Adding through the IList returned by the property changes
									// the live collection of the component.
									collection.Add(component);
								}
							}
						}
					}
				}
			}
		}
	}
}
