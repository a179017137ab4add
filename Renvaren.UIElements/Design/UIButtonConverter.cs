/*
 * Expands a button value in the property grid while hiding a fixed list of binding, layout,
 * appearance, image and focus properties, so only the remaining properties appear for editing.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Collections.Generic;

namespace Renvaren.UIElements.Design
{
    public class UIButtonConverter : ExpandableObjectConverter
    {
        /// <summary>
        /// Names listed here are removed from the expanded view by GetProperties.
        /// </summary>
        private static readonly string[] FilterProperties = new string[]{ "DataBindings", "AppearanceStyle", "BorderColor", "BorderThickness", "TabIndex", "Enabled", "HorizontalAlignment","AutoCheck",
        "Margin","Size","Location", "Visible", "AutoSize", "VerticalAlignment", "Image", "ImageAlignment", "ImageIndex", "ImageList", "ImageTranspatentColor", "Tag", "Text", "IsFocusable", "FocusedBackground", "FocusedText",
        "FocusedImage", "PressedImage", "TextImageRelation", "RoundedCornerRadius", "RoundedCornerStyles"};

        public UIButtonConverter()
            : base()
        {
        }
        public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
        {
            // The base expansion supplies the value's properties, and each one is kept only when
            // its name is not in FilterProperties.
            PropertyDescriptorCollection props = base.GetProperties(context, value, attributes);

            // return filtered properties
            List<PropertyDescriptor> filteredProps = new List<PropertyDescriptor>();
            foreach (PropertyDescriptor p in props)
            {
                if (!FilterProperty(p.Name))
                    filteredProps.Add(p);
            }

            return new PropertyDescriptorCollection(filteredProps.ToArray());
        }

        private bool FilterProperty(string name)
        {
            foreach (string pName in FilterProperties)
            {
                // Names must match exactly and case-sensitively, and a listed name the value does
                // not have is simply never matched.
                if (pName.Equals(name))
                    return true;
            }

            return false;
        }
    }
}
