using System;
using System.Collections.Generic;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using Renvaren.UIElements.Design.Binding;

namespace Renvaren.UIElements.Design
{
    /// <summary>
    /// Used for <see cref="UIElement"/> bindings in the property grid 
    /// </summary>
    public class DataMemberConverter : TypeConverter
    {
        #region ctor

        /// <summary>
        /// Creates new instance of the DataMemberConverter
        /// </summary>
        public DataMemberConverter()
        {
        }

        #endregion ctor

        #region overrides

        /// <summary>
        /// Checks if it can be converted from string
        /// </summary>
        /// <param name="context">Design time context</param>
        /// <param name="sourceType">Source type</param>
        /// <returns>True if its possible to convert the source type, false otherwise</returns>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            if (sourceType == typeof(string))
            {
                return true;
            }

            return base.CanConvertFrom(context, sourceType);
        }

        /// <summary>
        /// Convert the given string value to the current item.
        /// </summary>
        /// <param name="context">Design time context</param>
        /// <param name="culture">Current culture</param>
        /// <param name="value">The string that should be converted to string.</param>
        /// <returns>The value converted to the string or null if its not possible.</returns>
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            // "(None)" is the grid's display text for an empty member, so it maps back to an empty
            // string; every other value passes through unchanged.
            if (value != null && value.Equals("(None)"))
            {
                return String.Empty;
            }
            return value;
        }

        /// <summary>
        /// Convert the value into the string representation.
        /// </summary>
        /// <param name="context">Design time context</param>
        /// <param name="culture">Current culture</param>
        /// <param name="value">The value to be converted to the string.</param>
        /// <param name="destinationType">The type of destination value.</param>
        /// <returns>The string representation of the given value.</returns>
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            // Null and empty members both show as "(None)", matching ConvertFrom.
            if (destinationType == typeof(string) && (value == null || value.Equals(string.Empty)))
            {
                return "(None)";
            }

            return base.ConvertTo(context, culture, value, destinationType);
        }


        /// <summary>
        /// Returns true.
        /// </summary>
        /// <param name="context">Design time context</param>
        /// <returns>True.</returns>
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        /// <summary>
        /// Gets the list of possible values for data member
        /// </summary>
        /// <param name="context">The current design time context</param>
        /// <returns>The list of possible values for the data member</returns>
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            try
            {
                if (context == null || context.Instance == null || context.PropertyDescriptor == null)
                {
                    // In this case we don't have information, so delegate to base.
                    return base.GetStandardValues(context);
                }

                PropertyDescriptorCollection pdc = TypeDescriptor.GetProperties(context.Instance);

                if (pdc == null)
                {
                    return base.GetStandardValues(context);
                }

                PropertyDescriptor dataSourceProperty = pdc["DataSource"];
                
                if (dataSourceProperty != null)
                {
                    // A fresh BindingContext is enough here because only the list of property
                    // names is read.
                    BindingContext dummyContext = new BindingContext();
                    object dataSource = null;
                    string dataMember = null;
                    // An explicitly set DataSource takes precedence over the DataContext path.
                    if (dataSourceProperty.ShouldSerializeValue(context.Instance))
                    {
                        dataSource = dataSourceProperty.GetValue(context.Instance);
                    }
                    else
                    {
                        // Without a set DataSource, a non-empty DataSourceMember switches the
                        // lookup to DataContext, using that member as the path.
                        dataMember = pdc["DataSourceMember"] != null ? pdc["DataSourceMember"].GetValue(context.Instance) as string : null;

                        if (string.IsNullOrEmpty(dataMember))
                        {
                            dataSource = dataSourceProperty.GetValue(context.Instance);
                        }
                        else
                        {
                            // The "(DataContext)" marker, compared case-insensitively, means the
                            // DataContext itself, so no member path is applied.
                            if (string.Compare(dataMember, "(DataContext)", true) == 0)
                            {
                                dataMember = null;
                            }
                            dataSource = (pdc["DataContext"] != null) ? pdc["DataContext"].GetValue(context.Instance) : null;
                        }
                    }

                    // When the instance has no DataSource property, this point is not reached and
                    // the base values are returned.
                    List<string> strList = ElementBindingHelper.GetDataSourcePropertyList(dummyContext, dataSource, dataMember);
                   
                    return new StandardValuesCollection(strList);
                }
            }
            catch (Exception ex)
            {
                if (context != null)
                {
                    IUIService uiService = context.GetService(typeof(IUIService)) as IUIService;
                    if (uiService != null)
                    {
                        uiService.ShowError(ex);
                    }
                }
            }
            return base.GetStandardValues(context);
        }       
        #endregion overrides
    }
}
