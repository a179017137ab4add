/*
 * Turns a binding object into an InstanceDescriptor so designer code serialization can emit a
 * constructor call that rebuilds it. The values are read through TypeDescriptor by property name.
 * The constructor is looked up by signature on the object's own runtime type, so any type with
 * matching constructors and properties works.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Windows.Forms;
using System.Reflection;

namespace Renvaren.UIElements.Design.Binding
{
    public class ElementBindingConverter : TypeConverter
    {
        #region ctor
        public ElementBindingConverter() { }
        #endregion

        #region methods
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            // Declaring InstanceDescriptor support is what lets the serializer ask ConvertTo for
            // one.
            if (destinationType == typeof(InstanceDescriptor))
                return true;
            return base.CanConvertTo(context, destinationType);
        }

        public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(InstanceDescriptor) && value != null)
            {
                // Each named property is expected to exist on value, because the lookups below are
                // dereferenced directly.
                var pdc = TypeDescriptor.GetProperties(value);
                var propName = pdc["PropertyName"].GetValue(value);
                var data = pdc["DataMember"].GetValue(value);
                var updateMode = pdc["DataSourceUpdateMode"].GetValue(value);
                var nullValue = pdc["NullValue"].GetValue(value);
                var formattingEnabled = pdc["FormattingEnabled"].GetValue(value);
                var format = pdc["FormatString"].GetValue(value) as String;
                var type = value.GetType();
                // A non-empty format string needs the six-argument constructor; otherwise a
                // non-null NullValue needs the five-argument one. If the chosen constructor is
                // missing, control falls through to the four-argument form, which drops NullValue
                // and the format.
                if (!String.IsNullOrEmpty(format))
                {
                    var ci = type.GetConstructor(new Type[] { typeof(String), typeof(String), typeof(DataSourceUpdateMode), typeof(object), typeof(bool), typeof(string) });
                    if (ci != null)
                        return new InstanceDescriptor(ci, new object[] { propName, data, updateMode, nullValue, formattingEnabled, format });
                }
                else if (nullValue != null)
                {
                    var ci = type.GetConstructor(new Type[] { typeof(String), typeof(String), typeof(DataSourceUpdateMode), typeof(object), typeof(bool) });
                    if (ci != null)
                        return new InstanceDescriptor(ci, new object[] { propName, data, updateMode, nullValue, formattingEnabled });
                }
                ConstructorInfo dci = type.GetConstructor(new Type[] { typeof(String), typeof(String), typeof(DataSourceUpdateMode), typeof(bool) });
                if (dci != null)
                    return new InstanceDescriptor(dci, new object[] { propName, data, updateMode, formattingEnabled });
            }
            // Reached for null values, for other destination types, or when no matching
            // constructor exists.
            return base.ConvertTo(context, culture, value, destinationType);
        }
        #endregion
    }
}
