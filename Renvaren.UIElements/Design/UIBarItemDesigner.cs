namespace Renvaren.UIElements.Design
{
	using System;
	using System.ComponentModel;
	using System.Collections;

	using Renvaren.UIElements.Design.Theme;
	using System.ComponentModel.Design;


	/// <summary>
	/// Bar item designer.
	/// </summary>
	public class UIBarItemDesigner : ComponentDesigner
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="UIBarItemDesigner"/> class.
		/// </summary>
		public UIBarItemDesigner()
		{ }

		/// <summary>
		/// Called when a new component is created at design-time.
		/// </summary>
		/// <param name="defaultValues">Dictionary, the component we created an item</param>
		public override void InitializeNewComponent(IDictionary defaultValues)
		{
			// The site is null when the component is not hosted in a designer, in which case the
			// text is left untouched.
			ISite site = Component.Site;
			if(site != null)
			{
				//set Text to be equal to the component name
				PropertyDescriptor propDesc = TypeDescriptor.GetProperties(Component)["Text"];
				// Text is only set when it is a writable, visible string property, so items
				// without one are skipped.
				if(propDesc != null && propDesc.PropertyType == typeof(string) && !propDesc.IsReadOnly && propDesc.IsBrowsable)
				{
					propDesc.SetValue(Component, site.Name);
				}
			}

			// Base initialization runs after Text is set.
			base.InitializeNewComponent(defaultValues);
		}

		/// <summary>
		/// Allows a designer to change the set of properties that it is exposing
		/// through a <see cref="TypeDescriptor"/> object.
		/// </summary>
		/// <param name="properties">An <see cref="IDictionary"/> object that contains
		/// the properties for the class of the component.</param>
		protected override void PostFilterProperties(IDictionary properties)
		{
			// Keys are copied first because the loop replaces entries in the dictionary, which
			// would break enumeration over it.
			object[] propArr = new object[properties.Count];
			properties.Keys.CopyTo(propArr, 0);

			DesignStyle itemStyle = GetOptionItemStyle(Component, properties);

			foreach(object key in propArr)
			{
				PropertyDescriptor propDesc = properties[key] as PropertyDescriptor;
				string propName = Convert.ToString(key);

				if(propDesc != null)
				{
					// A null value from the style means the property keeps its own default.
					object defValue = itemStyle[propName];
					if(defValue != null)
					{
						// Wrapping the descriptor replaces its DefaultValue with the style value,
						// so the property grid treats the styled value as the default when
						// deciding what to serialize or show in bold.
						DefaultValueAttribute newDef = new DefaultValueAttribute(defValue);
						properties[key] = new StyledPropertyDescriptor(
							propDesc, DesignerHost, new Attribute[] { newDef });
					}
				}
			}

			base.PostFilterProperties(properties);
		}

		/// <summary>
		/// Gets styled items.
		/// </summary>
		protected DesignStyle GetOptionItemStyle(object component, IDictionary properties)
		{
			if(m_itemStyle == null)
			{
				// The style is built once from the first property set seen and reused for later
				// filtering calls.
				m_itemStyle = new DesignStyle(Component.Site, component, properties);
			}
			return m_itemStyle;
		}

		/// <summary>
		/// Returns the service requested.
		/// </summary>
		protected IDesignerHost DesignerHost
		{
			get
			{
				if(m_designerHost == null)
				{
					m_designerHost = (IDesignerHost)GetService(typeof(IDesignerHost));
				}
				return m_designerHost;
			}
		}

		private IDesignerHost	m_designerHost = null;
		private DesignStyle		m_itemStyle = null;
	}
}
