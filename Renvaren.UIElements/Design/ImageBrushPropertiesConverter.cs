/*
 * Converts an image brush's TransparentColor, RepeatBlockCenter and RepeatBlockSize to and from a
 * rectangle string for the property grid, and to an InstanceDescriptor for generated code.
 * ConvertFrom parses the text as a Rectangle, keeps the transparent colour of the current value,
 * and passes all three values to CreateInstance, which builds a new brush through its (Color,
 * Size, Point) constructor. GetProperties exposes only those three members, in a fixed order, so
 * the grid can expand the brush and edit them one by one.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Globalization;
using System.Collections;

using System.Drawing;

namespace Renvaren.UIElements.Design
{
    public class ImageBrushPropertiesConverter : TypeConverter
    {
        #region ImageBrushPropertiesConverter implementation

        public ImageBrushPropertiesConverter()
        {
        }

        /// <summary>
        /// Strings are accepted because the grid's text box edits the repeat block as rectangle
        /// text.
        /// </summary>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            if (sourceType == typeof(string))
            {
                return true;
            }

            return base.CanConvertFrom(context, sourceType);
        }

        /// <summary>
        /// An InstanceDescriptor lets the designer serializer write the brush as a constructor
        /// call.
        /// </summary>
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            if (destinationType == typeof(InstanceDescriptor))
            {
                return true;
            }

            return base.CanConvertTo(context, destinationType);
        }
        
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string sValue = value as string;
            if (sValue == null)
            {
                return base.ConvertFrom(context, culture, value);
            }

            // find out where the old values are and get the defaults
            TypeConverter rectConverter = TypeDescriptor.GetConverter(typeof(Rectangle));
            // The rectangle's Location becomes RepeatBlockCenter and its Size becomes
            // RepeatBlockSize; with a comma list separator, "1, 2, 3, 4" gives center (1,2) and
            // size 3×4.
            Rectangle repeatBlock = (Rectangle)rectConverter.ConvertFromString(context, culture, sValue);
            Hashtable hash = new Hashtable();
            // The text holds no colour, so the current value's TransparentColor is carried over
            // and editing the block does not reset it; with no context it falls back to
            // Color.Transparent.
            object oldColorKey = Color.Transparent;

            if (context != null)
            {
                object oldImageBrush = context.PropertyDescriptor.GetValue(context.Instance);
                PropertyDescriptor colorKey = TypeDescriptor.GetProperties(oldImageBrush)["TransparentColor"];
                if (colorKey != null)
                {
                    oldColorKey = colorKey.GetValue(oldImageBrush);
                }
            }

            // populate the new properties
            hash["TransparentColor"] = oldColorKey;
            hash["RepeatBlockCenter"] = repeatBlock.Location;
            hash["RepeatBlockSize"] = repeatBlock.Size;

            return CreateInstance(context, hash);
        }
        
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == null)
            {
                throw new ArgumentNullException("destinationType");
            }
            if (value != null)
            {
                PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(value);
                // The value must expose these three properties with these exact types, because the
                // casts assume it.
                Color transparentColor = (Color) properties["TransparentColor"].GetValue(value);
                Size repeatBlockSize = (Size) properties["RepeatBlockSize"].GetValue(value);
                Point repeatBlockCenter = (Point) properties["RepeatBlockCenter"].GetValue(value);
                if (destinationType == typeof(string))
                {
                    TypeConverter rectConverter = TypeDescriptor.GetConverter(typeof(Rectangle));
                    // Produces the same rectangle text that ConvertFrom parses, so the text
                    // round-trips.
                    string repeatBlock = rectConverter.ConvertToString(context, culture, new Rectangle(repeatBlockCenter, repeatBlockSize));
                    return repeatBlock;                    
                }
                if (destinationType == typeof(InstanceDescriptor))
                {
                    Type[] paramTypes = null;
                    object[] paramValues = null;
                    
                    // Picks the shortest constructor that still carries the needed data: size 0×0
                    // with center (-1,-1) needs only the colour, and an empty or transparent
                    // colour needs only size and center.
                    if (repeatBlockSize == new Size(0,0) && repeatBlockCenter == new Point(-1,-1))
                    {
                        paramTypes = new Type[] {typeof(Color)};
                        paramValues = new object[] {transparentColor};
                    }
                    else if (transparentColor.IsEmpty || transparentColor == Color.Transparent)
                    {
                        paramTypes = new Type[] {typeof(Size), typeof(Point)};
                        paramValues = new object[] {repeatBlockSize, repeatBlockCenter};
                    }
                    else
                    {
                        paramTypes = new Type[] {typeof(Color), typeof(Size), typeof(Point)};
                        paramValues = new object[] {transparentColor, repeatBlockSize, repeatBlockCenter};
                    }
                
                    if (paramTypes != null && paramValues != null)
                    {
                        // If the brush type has no public constructor with the chosen signature,
                        // the code falls through to the base conversion.
                        System.Reflection.ConstructorInfo ctr = value.GetType().GetConstructor(paramTypes);
                        if (ctr != null)
                        {
                            return new InstanceDescriptor(ctr, paramValues);
                        }
                    }

                }
            }

            return base.ConvertTo(context, culture, value, destinationType);
        }
        
        public override object CreateInstance(ITypeDescriptorContext context, IDictionary propertyValues)
        {
            if (context == null)
            {
                throw new ArgumentNullException("context");
            }
            if (propertyValues == null)
            {
                throw new ArgumentNullException("propertyValues");
            }
            
            Type[] paramTypes = new Type[] {typeof(Color), typeof(Size), typeof(Point)};
            // The order of the values must match the (Color, Size, Point) parameter types above,
            // and keys missing from the dictionary become null arguments.
            object[] paramValues = new object[] { propertyValues["TransparentColor"], propertyValues["RepeatBlockSize"], propertyValues["RepeatBlockCenter"]};
            
            //first attempt to create the instance based on the available context properties
            object editedValue = TypeDescriptor.CreateInstance(context, context.PropertyDescriptor.PropertyType, paramTypes, paramValues);
            
            //if the previous failed, just use the old instance
            if (editedValue == null)
            {
                editedValue = context.PropertyDescriptor.GetValue(context.Instance);
            }
            return editedValue;
        }
        
        /// <summary>
        /// Returning true makes the grid rebuild the brush through CreateInstance after a
        /// sub-property is edited.
        /// </summary>
        public override bool GetCreateInstanceSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
        {
            if (value != null)
            {
                PropertyDescriptorCollection propertyDescriptorCollection = TypeDescriptor.GetProperties(value, attributes);
                PropertyDescriptor propertyDescriptor = propertyDescriptorCollection["TransparentColor"];
                // Only these three descriptors are kept, and the Sort below fixes their display
                // order.
                propertyDescriptorCollection = new PropertyDescriptorCollection(new PropertyDescriptor[] {propertyDescriptor,propertyDescriptorCollection["RepeatBlockCenter"],propertyDescriptorCollection["RepeatBlockSize"]});

                // Get the properties
                propertyDescriptorCollection = propertyDescriptorCollection.Sort(new string[]{ "TransparentColor", "RepeatBlockCenter", "RepeatBlockSize" });
                return propertyDescriptorCollection;
            }
            return base.GetProperties(context, value, attributes);
        }
        
        public override bool GetPropertiesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        
        #endregion ImageBrushPropertiesConverter implementation
        
    }
}
