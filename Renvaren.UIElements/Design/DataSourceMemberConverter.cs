/*
 * Provides the property grid behaviour for a string property that names a data member. It maps the
 * display text "(None)" to and from an empty string, and it offers a drop-down of member names.
 * Those names are listed by ElementBindingHelper.GetDataSourcePropertyList from the instance's
 * DataContext value, unless the DataSource property holds a value that should be serialized. Any
 * exception raised while building the list is shown through the designer's IUIService, and the
 * base standard values are returned instead.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms.Design;
using System.Data;
using Renvaren.UIElements.Design.Binding;
using System.Windows.Forms;

namespace Renvaren.UIElements.Design
{
    public class DataSourceMemberConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            // Strings are accepted in addition to whatever source types the base converter already
            // accepts.
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            // Only a value equal to the string "(None)" is turned into an empty string. Any other
            // value, including null, is returned as it is, so this mirrors ConvertTo.
            if (value != null && value.Equals("(None)"))
                return string.Empty;

            return value;
        }

        public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
        {
            // Null and empty both display as "(None)", so an unset member shows "(None)" in the
            // grid rather than a blank cell.
            if (destinationType == typeof(string) && (value == null || value.Equals(string.Empty)))
                return "(None)";

            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            // Returning true makes the property grid show a drop-down filled from
            // GetStandardValues.
            return true;
        }

        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            try
            {
                // Without a context, an instance or a property descriptor there is nothing to
                // inspect, so the base collection is returned.
                if (context == null || context.Instance == null || context.PropertyDescriptor == null)
                    return base.GetStandardValues(context);

                PropertyDescriptorCollection props = TypeDescriptor.GetProperties(context.Instance);
                if (props == null)
                    return base.GetStandardValues(context);

                PropertyDescriptor dataContextProp = props["DataContext"];
                if (dataContextProp != null)
                {
                    BindingContext bc = new BindingContext();
                    // When DataSource should be serialized for this instance, null is passed as
                    // the data source; otherwise the DataContext value is listed.
                    object dataSource = (props["DataSource"] != null && props["DataSource"].ShouldSerializeValue(context.Instance)) ? null : dataContextProp.GetValue(context.Instance);

                    // A new BindingContext is made for each call; the three boolean flags are
                    // passed through unchanged, and the names returned become the drop-down
                    // entries.
                    List<string> lst = ElementBindingHelper.GetDataSourcePropertyList(bc, dataSource, null, false, true, true);
                    return new StandardValuesCollection(lst);
                }
            }
            catch (Exception e1)
            {
                // The error is reported in the designer UI instead of being thrown, and control
                // then falls through to the base values at the end.
                if (context != null)
                {
                    IUIService uis = context.GetService(typeof(IUIService)) as IUIService;
                    if (uis != null)
                        uis.ShowError(e1);
                }
            }

            // Reached when there is no DataContext property, or after an exception was reported.
            return base.GetStandardValues(context);
        }


    }
}
