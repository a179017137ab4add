/*
 * Converts design-time data-member bindings to and from their property-grid text and supplies the
 * list of members to pick from. Text becomes DesignBinding.Empty or Default when the helper
 * recognises the none or default marker, and otherwise a binding on that member. The reverse shows
 * "(None)", "(Default)" or the member name. The pick list comes from the DataContext of the
 * element reached through the edited object's BindableElement property.
 */
using System;
using System.Globalization;
using System.ComponentModel;
using System.Windows.Forms.Design;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Renvaren.UIElements.Design.Binding
{
	public class DesignBindingConverter : TypeConverter
	{
		public DesignBindingConverter()
			: base()
		{
		}
#region TypeConverter Members
		/// <summary>
		/// Despite the parameter names, both checks allow only string as the other side of the
		/// conversion.
		/// </summary>
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type destType)
		{
			return (destType == typeof(string));
		}
		public override bool CanConvertTo(ITypeDescriptorContext context, Type sourceType)
		{
			return (sourceType == typeof(string));
		}
		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			// A non-string value becomes null here and is passed as null to the helper checks.
			string output = value as string;
			if(ElementBindingHelper.IsDataMemberNone(output))
				return DesignBinding.Empty;
			if(ElementBindingHelper.IsDataMemberDefault(output))
				return DesignBinding.Default;
			else
				return new DesignBinding(output);
		}
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			DesignBinding db = value as DesignBinding;
			// Any DesignBinding becomes text whatever destinationType asks for; other values go to
			// the base converter.
			if(db != null)
				if(db.IsEmpty)
					return "(None)";
				else if(db.IsDefault)
					return "(Default)";
				else
					return db.DataMember;
			return base.ConvertTo (context, culture, value, destinationType);
		}
		public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
		{
			return true;
		}
		public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			try
			{
				// Each link of the BindableElement then DataContext chain is null-checked; a
				// missing link falls through to the base standard values.
				if(context != null && context.Instance != null)
					if(context.PropertyDescriptor != null)
					{
						// get parent element
						PropertyDescriptorCollection bindingProperties = TypeDescriptor.GetProperties(context.Instance);
						if(bindingProperties != null)
						{
							PropertyDescriptor bindableElementProperty = bindingProperties["BindableElement"];
							if(bindableElementProperty != null)
							{
								object boundElement = bindableElementProperty.GetValue(context.Instance);
								if(boundElement != null)
								{
									//get dataContext
									bindingProperties = TypeDescriptor.GetProperties(boundElement);
									if(bindingProperties != null)
									{
										PropertyDescriptor dataContextProperty = bindingProperties["DataContext"];
										if(dataContextProperty != null)
										{
											// A new BindingContext is built on every call and
											// handed to the helper together with the data context.
											BindingContext bindingContext = new BindingContext();

											object dataContext = dataContextProperty.GetValue(boundElement);

											List<string> valid = ElementBindingHelper.GetDataSourcePropertyList(bindingContext, dataContext, null, true);
											return new TypeConverter.StandardValuesCollection(valid);
										} // if(dataContextProperty != null)
									} //if(bindingProperties != null)
								} // if(boundElement != null)
							} // if(bindableElementProperty != null)
						} // if(bindingProperties != null)
					} //	if(context.PropertyDescriptor != null)
			} 
			catch(Exception ex)
			{
				// Failures are shown through the designer's IUIService when one is available, and
				// the base standard values are returned instead of propagating the error.
				if(context != null)
				{
					IUIService srv = context.GetService(typeof(IUIService)) as IUIService;
					if(srv != null)
						srv.ShowError(ex);
				}
			}				
			return base.GetStandardValues (context); 
		}
#endregion
	}
}
