using System;
using System.Collections;
using System.ComponentModel;
using System.Globalization;

namespace Renvaren.UIElements.Design.Binding
{
	#region ElementBindingsConverter class
	/// <summary>
	/// Provides a type converter that displays element bindings and exposes their bindable properties.
	/// </summary>
	public class ElementBindingsConverter : TypeConverter
	{
		/// <summary>
		/// Initializes a new instance of the ElementBindingsConverter class.
		/// </summary>
		public ElementBindingsConverter() : base()
		{
		}

		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			if (destinationType == typeof(string))
			{
				// The grid shows a fixed caption for any value; the binding details appear as
				// expandable sub-properties.
				return "(Element Bindings)";
			}
			return base.ConvertTo(context, culture, value, destinationType);
		}

		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
		{
			if (value != null)
			{
				// The site of the component being edited is the service provider for the
				// design-binding descriptors; it is null when the instance is not a sited
				// component.
				System.ComponentModel.IComponent component = context.Instance as System.ComponentModel.IComponent;
				System.IServiceProvider provider = component != null ? component.Site : null;
				System.Type parentType = value.GetType();

				PropertyDescriptorCollection pdc = TypeDescriptor.GetProperties(value);
				if (pdc != null)
				{
					PropertyDescriptor bindableElement = pdc["BindableElement"];
					if (bindableElement != null)
					{
						object bindableObject = bindableElement.GetValue(value);
						if (bindableObject != null)
						{
							ArrayList pdcs = new ArrayList();
							Type bindableType = bindableObject.GetType();
							PropertyDescriptorCollection bindablePdc = TypeDescriptor.GetProperties(bindableObject);
							for (int i = 0; i < bindablePdc.Count; i++)
							{
								object val = ElementBindingHelper.GetElementBinding(value, bindablePdc[i].Name);
								BindableAttribute bindableAttr = bindablePdc[i].Attributes[typeof(BindableAttribute)] as BindableAttribute;
								// Properties that already have a binding are listed even if they
								// are not marked bindable, so existing bindings stay visible and
								// editable.
								if (val != null || (bindableAttr != null && bindableAttr.Bindable))
								{
									DesignBindingPropertyDescriptor bindableProp = new DesignBindingPropertyDescriptor(provider, parentType, bindablePdc[i]);
									pdcs.Add(bindableProp);
								}
							}

							PropertyDescriptor[] resArr = new PropertyDescriptor[pdcs.Count];
							pdcs.CopyTo(resArr);
							return new PropertyDescriptorCollection(resArr);
						}
					}
				}
			}
			// Anything that cannot be resolved yields an empty collection instead of null.
			return new PropertyDescriptorCollection(new PropertyDescriptor[0]);
		}

		public override bool GetPropertiesSupported(ITypeDescriptorContext context)
		{
			return true;
		}
	}

    /// <summary>
    /// Represents a design time binding to a data member.
    /// </summary>
    [TypeConverter(typeof(DesignBindingConverter))]
    public class DesignBinding
    {
        /// <summary>
        /// Binding without a data member.
        /// </summary>
        public static readonly DesignBinding Empty = new DesignBinding();
        /// <summary>
        /// Binding with an empty data member.
        /// </summary>
        public static readonly DesignBinding Default = new DesignBinding("");

        /// <summary>
        /// Null means no binding, while an empty string marks the default binding; the two are told
        /// apart by IsEmpty and IsDefault.
        /// </summary>
        string dataMember;

        /// <summary>
        /// Initializes an empty binding.
        /// </summary>
        public DesignBinding()
		{
		}

        /// <summary>
        /// Initializes a binding to the specified data member.
        /// </summary>
        /// <param name="dataMember"></param>
        public DesignBinding(string dataMember)
        {
            this.dataMember = dataMember;
        }
        /// <summary>
        /// Gets the bound data member.
        /// </summary>
        public string DataMember
        {
            get { return dataMember; }
        }
        /// <summary>
        /// Gets whether no data member is set.
        /// </summary>
        public bool IsEmpty
        {
            get { return dataMember == null; }
        }
        /// <summary>
        /// Gets whether the data member is an empty string.
        /// </summary>
        public bool IsDefault
        {
            get { return dataMember == ""; }
        }
    }

	#endregion ElementBindingsConverter class
}
