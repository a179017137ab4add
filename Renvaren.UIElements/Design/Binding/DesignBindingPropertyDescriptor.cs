/*
 * Wraps a property descriptor so that a designer's property grid shows and edits a data binding
 * for that property instead of its value. Here the "component" is a bindings collection. GetValue
 * finds the element binding registered under the property's name and wraps its DataMember in a
 * DesignBinding. SetValue removes any existing binding and then adds a new one by invoking the
 * collection's Remove and Add methods through reflection. A binding is resettable and serialised
 * only when it is not empty, and resetting stores DesignBinding.Empty.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Reflection;

namespace Renvaren.UIElements.Design.Binding
{
	public class DesignBindingPropertyDescriptor : PropertyDescriptor
	{
		public DesignBindingPropertyDescriptor(IServiceProvider serviceProvider, Type componentType, PropertyDescriptor pd)
			: base(pd)
		{
			m_serviceProvider = serviceProvider;
			m_componentType = componentType;
			m_property = pd;

			// Assigning AttributeArray replaces the attributes inherited from pd: changes notify
			// the parent property in the grid, and the grid repaints after an edit.
			Attribute[] attributes = new Attribute[2];
			attributes[0] = NotifyParentPropertyAttribute.Yes;
			attributes[1] = RefreshPropertiesAttribute.Repaint;
			AttributeArray = attributes;
		}

		public override object GetValue(object component)
		{
			return GetBinding(component, m_property);
		}

		public override void SetValue(object component, object value)
		{
			// A value that is not a DesignBinding becomes null, which SetBinding ignores, but
			// OnValueChanged is still raised.
			SetBinding(component, m_property, value as DesignBinding, m_serviceProvider);
			OnValueChanged(component, EventArgs.Empty);
		}

		public override bool CanResetValue(object component)
		{
			DesignBinding val = GetBinding(component, m_property);
			// GetBinding falls back to DesignBinding.Empty rather than returning null, so val is
			// dereferenced directly.
			return !val.IsEmpty;
		}

		public override void ResetValue(object component)
		{
			SetBinding(component, m_property, DesignBinding.Empty, m_serviceProvider);
		}

		public override bool ShouldSerializeValue(object component)
		{
			return CanResetValue(component);
		}


		public override bool IsReadOnly { get { return false; } }

		public override Type PropertyType { get { return typeof(DesignBinding); } }

		public override Type ComponentType { get { return m_componentType; } }

		static DesignBinding GetBinding(object bindings, PropertyDescriptor property)
		{
			// The binding's DataMember is read through TypeDescriptor, so the element binding's
			// type need not be known here.
			object elemBinding = ElementBindingHelper.GetElementBinding(bindings, property.Name);
			if (elemBinding != null)
			{
				AttributeCollection bindingAttributes = TypeDescriptor.GetAttributes(elemBinding);
				PropertyDescriptor propertyName = TypeDescriptor.GetProperties(elemBinding)["DataMember"];
				if (propertyName != null)
				{
					string dataMember = propertyName.GetValue(elemBinding) as string;
					return new DesignBinding(dataMember);
				}
			}
			return DesignBinding.Empty;
		}

		static void SetBinding(object bindings, PropertyDescriptor property, DesignBinding designBinding, IServiceProvider serviceProvider)
		{
			if (designBinding != null)
			{
				object elemBinding = ElementBindingHelper.GetElementBinding(bindings, property.Name);
				// The existing binding is removed first, so the new one replaces it; for an empty
				// DesignBinding this removal alone clears the binding.
				if (elemBinding != null)
					bindings.GetType().InvokeMember("Remove", BindingFlags.InvokeMethod | BindingFlags.Instance | BindingFlags.Public, null, bindings, new object[] { elemBinding });
				if (!designBinding.IsEmpty)
				{
					Type elementBindingType = ElementBindingHelper.GetElementBindingType(bindings);
					// The preferred path creates the collection's element type through its (name,
					// dataMember) constructor via the service provider; if creation returns null,
					// nothing is added.
					if (elementBindingType != null && serviceProvider != null)
					{
						object newBinding = TypeDescriptor.CreateInstance(serviceProvider, elementBindingType, new Type[] {typeof(string), typeof(string) }, new object[] { property.Name, designBinding.DataMember });
						if (newBinding != null)
							bindings.GetType().InvokeMember("Add", BindingFlags.InvokeMethod | BindingFlags.Instance | BindingFlags.Public, null, bindings, new object[] { newBinding });
					}
					else
					{
						// Without an element type or service provider, the collection's
						// Add(string, string) overload is invoked instead.
						bindings.GetType().InvokeMember("Add", BindingFlags.InvokeMethod | BindingFlags.Instance | BindingFlags.Public, null, bindings, new object[] { property.Name, designBinding.DataMember });
					}
				}
			}
		}

		private IServiceProvider m_serviceProvider;
		private Type m_componentType;
		private PropertyDescriptor m_property;
	}
}
