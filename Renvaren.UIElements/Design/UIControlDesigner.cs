using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;


namespace Renvaren.UIElements.Design
{
	/// <summary>
	/// Provides design-time support for the <see cref="UIControl"/> class.
	/// </summary>
	public class UIControlDesigner : UIElementDesigner
	{
		#region Methods

		/// <summary>
		/// Initializes a new instance of the <see cref="UIControlDesigner"/> class.
		/// </summary>
		public UIControlDesigner()
		{
		}

		/// <summary>
		/// While true, writes of Text from the property grid are ignored so the "[member]"
		/// placeholder stays visible.
		/// </summary>
		bool m_isTextBind;
		/// <summary>
		/// Replaced by the DefaultValueAttribute of the component's Text property, if it has one;
		/// used by ShouldSerializeText and ResetText.
		/// </summary>
		object m_defaultTextValue = string.Empty;

		/// <summary>
		/// Adjusts the set of properties the component will expose through a TypeDescriptor.
		/// </summary>
		/// <param name="properties">An <see cref="IDictionary"/> containing the properties for the class 
		/// of the component.</param>
		/// <remarks>This method will always be called one or more times after the <see cref="ComponentDesigner.Initialize"/> method is called.</remarks>
		protected override void PreFilterProperties(IDictionary properties)
		{
			base.PreFilterProperties(properties);

			// text
			PropertyDescriptor textPd = properties["Text"] as PropertyDescriptor;
			if (textPd == null || textPd.SerializationVisibility == DesignerSerializationVisibility.Hidden)
				return; // invalid property

			// is bindable?
			BindableAttribute bindable = textPd.Attributes[typeof(BindableAttribute)] as BindableAttribute;
			if (bindable == null || bindable.Bindable == false)
				return; // not bindable

			// The DefaultValueAttribute is dropped so the designer's ShouldSerializeText and
			// ResetText decide default and reset instead.
			List<Attribute> textAttributes = new List<Attribute>();
			foreach (Attribute atr in textPd.Attributes)
			{
				DefaultValueAttribute dva = atr as DefaultValueAttribute;
				if (dva != null)
				{
					m_defaultTextValue = dva.Value;
				}
				else
				{
					textAttributes.Add(atr);
				}
			}
			// Shadows the component's Text with this designer's private Text, so the grid and
			// serializer go through the bind check below.
			properties["Text"] = TypeDescriptor.CreateProperty(typeof(UIControlDesigner), "Text", typeof(string), textAttributes.ToArray());
		}

		private string Text
		{
			get { return (string)ReflectionHelper.GetProperty(Component, "Text"); }
			set
			{
				if (!m_isTextBind)
					ReflectionHelper.SetProperty(Component, "Text", value);
			}
		}

		private bool ShouldSerializeText()
		{
			if (m_isTextBind)
				return false;

			object textValue = Text;
			// A bound Text is never serialized, so the "[member]" placeholder does not end up in
			// generated code.
			return !object.Equals(m_defaultTextValue, textValue);
		}

		private void ResetText()
		{
			if (!m_isTextBind)
				ReflectionHelper.SetProperty(Component, "Text", m_defaultTextValue);
		}

		// real data binding
		protected override void OnDataBindingsChanged(object sender, CollectionChangeEventArgs e)
		{
			base.OnDataBindingsChanged(sender, e);

			// Refresh means the binding collection was cleared, so any Text binding is gone.
			if (e.Action == System.ComponentModel.CollectionChangeAction.Refresh)
			{
				// All the elements have been flushed.
				m_isTextBind = false;
				ResetText();
			}
			else if (e.Element != null)
			{
				PropertyDescriptor propertyNamePd = TypeDescriptor.GetProperties(e.Element)["PropertyName"];
				// Only bindings whose PropertyName is "Text" affect the placeholder.
				if (propertyNamePd != null && object.Equals("Text", propertyNamePd.GetValue(e.Element)))
				{
					if (e.Action == CollectionChangeAction.Add)
					{
						// Text is now binded
						m_isTextBind = true;
						
						// show binding
						PropertyDescriptor dataMemberPd = TypeDescriptor.GetProperties(e.Element)["DataMember"];
						if (dataMemberPd != null)
						{
							string member = (string)dataMemberPd.GetValue(e.Element);
							// An empty DataMember still shows a placeholder, "[Default]".
							if (string.IsNullOrEmpty(member))
								member = "Default";
							// Writes through the component directly because the designer's Text
							// setter ignores values while bound.
							ReflectionHelper.SetProperty(Component, "Text", "[" + member + "]");
						}
					}
					else if (e.Action == CollectionChangeAction.Remove)
					{
						// Text is not binded now
						m_isTextBind = false;
						// The earlier value is not kept, so unbinding restores the default rather
						// than the text from before binding.
						ResetText();
					}
				}
			}
		}
		#endregion
	}
}
