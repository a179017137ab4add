/*
 * Component converter that turns off property expansion in the grid when a property's value is a
 * sited component whose IsTemplate property reads true. The flag is read by name through
 * reflection, so any component type can take part.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.ComponentModel.Design;
using System.CodeDom;

namespace Renvaren.UIElements.Design
{
    public class UIElementConverter : ComponentConverter
    {
        public UIElementConverter(Type type)
            : base(type)
        {
        }

        public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
        {
            PropertyDescriptorCollection propertyDescriptorCollection = base.GetProperties(context, value, attributes);
       
            IsTemplate(value);

            return propertyDescriptorCollection;
        }

        public override bool GetPropertiesSupported(ITypeDescriptorContext context)
        {
            if (context != null && context.Instance != null && context.PropertyDescriptor != null)
            {
                System.ComponentModel.IComponent component = context.PropertyDescriptor.GetValue(context.Instance) as System.ComponentModel.IComponent;
                // Returning false stops the grid from expanding a sited template component.
                if (component != null && IsTemplate(component) && component.Site != null) 
                {
                    return false;
                }
            }

            return base.GetPropertiesSupported(context);
        }

        private bool IsTemplate(object component) 
        {
            if (component == null)
                return false;

            // A null result from the property read converts to false.
            return Convert.ToBoolean(ReflectionHelper.GetProperty(component, "IsTemplate"));
        }
    }
}
