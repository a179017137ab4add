/*
 * Builds grid location values for a designer's expandable property editing: CreateInstance
 * rebuilds the value from its four edited sub-properties through a four-int constructor found by
 * reflection, and GetProperties fixes the order in which those sub-properties are shown.
 */
using System;
using System.Collections;
using System.Reflection;
using System.ComponentModel;
using System.Collections.Generic;

namespace Renvaren.UIElements.Design
{
    public class GridLocationConverter : TypeConverter
    {
        public GridLocationConverter()
            : base()
        {
        }

        public override object CreateInstance(ITypeDescriptorContext context, IDictionary propertyValues)
        {
            // The instance is required as well, because the constructor is found through its
            // GridLocation property, so a missing instance is reported as a null context.
            if (context == null || context.Instance == null)
                throw new ArgumentNullException("context");
            if (propertyValues == null)
                throw new ArgumentNullException("propertyValues");

            PropertyInfo rowInfo = context.Instance.GetType().GetProperty("GridLocation", BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance);
            if (rowInfo != null)
            {
                // Arguments go in Column, Row, ColumnSpan, RowSpan order, and each dictionary
                // value must be a boxed int or Invoke throws.
                ConstructorInfo ctor = rowInfo.PropertyType.GetConstructor(new Type[] { typeof(int), typeof(int), typeof(int), typeof(int) });
                if (ctor != null)
                    return ctor.Invoke(new object[] { propertyValues["Column"], propertyValues["Row"], propertyValues["ColumnSpan"], propertyValues["RowSpan"] });
            }
            // Reached when the instance has no GridLocation property or that property's type lacks
            // the four-int constructor.
            return base.CreateInstance(context, propertyValues);
        }

        public override bool GetCreateInstanceSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
        {
            return TypeDescriptor.GetProperties(value, attributes).
                Sort(new string[] { "Column", "Row", "ColumnSpan", "RowSpan" });
        }
        public override bool GetPropertiesSupported(ITypeDescriptorContext context)
        {
            return true;
        }
    }
}
