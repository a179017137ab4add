/*
 * Wraps another property descriptor so that a property whose default is a DesignStyle object
 * counts as unchanged until one of the value's own sub-properties changes. Attributes given to the
 * constructor are merged over the wrapped descriptor's attributes, and the DefaultValueAttribute
 * found there supplies both the plain default and, when its value is a DesignStyle, the default
 * style. Reads go through GetValue, which registers each returned object with
 * StyledTypeDescriptionProvider together with the service provider and style. The serialization
 * and reset checks then inspect or reset that object's sub-properties, while the remaining members
 * forward to the wrapped descriptor.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Collections.Generic;
using System.ComponentModel.Design;

namespace Renvaren.UIElements.Design.Theme
{
    public class StyledPropertyDescriptor : PropertyDescriptor
    {
        private IServiceProvider m_serviceProvider;
        private PropertyDescriptor m_basePropertyDescriptor;
        private Attribute[] m_attributes;
        private AttributeCollection m_attributesCollection = null;

        /// <summary>
        /// The merged attribute collection is built lazily on first use of Attributes, not here.
        /// </summary>
        public StyledPropertyDescriptor(PropertyDescriptor pd, IServiceProvider serviceProvider, params Attribute[] attributes)
            : base(pd)
        {
            m_serviceProvider = serviceProvider;
            m_basePropertyDescriptor = pd;
            m_attributes = attributes;
            m_attributesCollection = null;
        }
        public override bool CanResetValue(object component)
        {
            // With a default style, the property is resettable only when some sub-property of its
            // value would be serialized.
            if (!this.ShouldSerializeStyleValue(component))
                return false;

            if (!IsReadOnly)
            {
                DefaultValueAttribute defaultByPropertyAttribute = Attributes[typeof(DefaultValueAttribute)] as DefaultValueAttribute;
                if (defaultByPropertyAttribute != null)
                {
                    object defaultByProperty = defaultByPropertyAttribute.Value;
                    object value = GetValue(component);
                    // Both values must be non-null to count as equal, so a null value is always
                    // reported as resettable. For example, a default of 5 with a value of 5 gives
                    // false, and a value of 7 gives true.
                    if (value != null && defaultByProperty != null && defaultByProperty.Equals(value))
                        return false;

                    return true;
                }
            }
            return m_basePropertyDescriptor.CanResetValue(component);
        }
        public override object GetEditor(Type editorBaseType)
        {
            return m_basePropertyDescriptor.GetEditor(editorBaseType);
        }
        public override object GetValue(object component)
        {
            object obj = m_basePropertyDescriptor.GetValue(component);
            // Registration happens on every read, including the reads made by CanResetValue,
            // ShouldSerializeValue and the style helpers.
            if (DefaultStyle != null)
                StyledTypeDescriptionProvider.RegisterInstance(obj, m_serviceProvider, DefaultStyle);
            return obj;
        }
        public override void ResetValue(object component)
        {
            DefaultValueAttribute defaultValue = Attributes[typeof(DefaultValueAttribute)] as DefaultValueAttribute;
           
            // Without a default style, the plain default is written through SetValue. With a
            // style, the wrapped descriptor resets instead, and SetStyleValue then resets the
            // style's sub-properties.
            if (DefaultStyle == null && defaultValue != null)
                this.SetValue(component, defaultValue.Value);
            else
            	m_basePropertyDescriptor.ResetValue(component);

            this.SetStyleValue(component);
        }
        public override void SetValue(object component, object value)
        {
            // This is a reference comparison: assigning the exact default style object resets
            // instead of storing it. It cannot loop, because ResetValue only calls SetValue when
            // there is no default style.
            if (value != null && value == DefaultStyle)
                this.ResetValue(component);
            else
                m_basePropertyDescriptor.SetValue(component, value);
        }
        public override bool ShouldSerializeValue(object component)
        {
            // Mirrors CanResetValue, except that the final fallback asks the wrapped descriptor
            // whether to serialize rather than whether it can reset.
            if (!this.ShouldSerializeStyleValue(component))
                return false;

            // our DefaultValueAttribute/ResetProperty implementation
            if (!IsReadOnly)
            {
                DefaultValueAttribute defaultByPropertyAttribute = Attributes[typeof(DefaultValueAttribute)] as DefaultValueAttribute;
                if (defaultByPropertyAttribute != null)
                {
                    object defaultByProperty = defaultByPropertyAttribute.Value;
                    object value = GetValue(component);
                    if (value != null && defaultByProperty != null && defaultByProperty.Equals(value))
                        return false;
                    return true;
                }
            }
            
            return m_basePropertyDescriptor.ShouldSerializeValue(component);
        }

        protected virtual bool ShouldSerializeStyleValue(object component)
        {
            DesignStyle ds = DefaultStyle;
            if (ds != null)
            {
                bool changed = false;
                object val = GetValue(component);
                PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(val);
                foreach (PropertyDescriptor p in properties)
                {
                    // Hidden sub-properties are ignored, and any single other sub-property that
                    // should serialize marks the whole value as changed. With no default style,
                    // the result is always true.
                    if (p.SerializationVisibility != DesignerSerializationVisibility.Hidden)
                        changed |= p.ShouldSerializeValue(val);
                }
                if (!changed)
                    return false;
            }
            return true;
        }

        protected virtual void SetStyleValue(object component)
        {
            DesignStyle ds = DefaultStyle;
            if (ds != null)
            {
                object val = GetValue(component);
                PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(val);
                // Every sub-property is reset, hidden ones included, unlike in the check made by
                // ShouldSerializeStyleValue.
                foreach (PropertyDescriptor prop in properties)
                    prop.ResetValue(val);
            }
        }

        public override AttributeCollection Attributes
        {
            get 
            {
                if (m_attributesCollection == null)
                {
                    // Keyed by TypeId, so the constructor's attributes, added second, overwrite
                    // wrapped attributes of the same kind. The result follows Hashtable order, and
                    // it is cached, so later changes to the wrapped attributes are not seen.
                    Hashtable hash = new Hashtable();
                    AttributeCollection attributes = m_basePropertyDescriptor.Attributes;

                    foreach (Attribute att in attributes)
                        hash[att.TypeId] = att;

                    foreach (Attribute att in m_attributes)
                        hash[att.TypeId] = att;

                    Attribute[] newAtts = new Attribute[hash.Count];
                    hash.Values.CopyTo(newAtts, 0);
                    m_attributesCollection = new AttributeCollection(newAtts);
                }
                return m_attributesCollection;
            }
        }

        public override Type ComponentType
        {
            get { return m_basePropertyDescriptor.ComponentType; }
        }
        public override TypeConverter Converter
        {
            get { return m_basePropertyDescriptor.Converter; }
        }
        public override bool IsLocalizable
        {
            get { return m_basePropertyDescriptor.IsLocalizable; }
        }
        public override bool IsReadOnly
        {
            get { return m_basePropertyDescriptor.IsReadOnly; }
        }
        public override Type PropertyType
        {
            get { return m_basePropertyDescriptor.PropertyType; }
        }

        private bool m_defaultStyleQueried = false;
        private DesignStyle m_defaultStyle = null;

        protected DesignStyle DefaultStyle
        {
            get { 
                // Computed only once. A DefaultValueAttribute whose value is not a DesignStyle
                // leaves the style null, and the descriptor then works with the plain default
                // value.
                if (!m_defaultStyleQueried) {
                    m_defaultStyleQueried = true;
                    Attribute a = Attributes[typeof(DefaultValueAttribute)];
                    if (a != null) {
                        m_defaultStyle = ((DefaultValueAttribute)a).Value as DesignStyle;
                    }
                    else {
                        m_defaultStyle = null;
                    }
                }
                return m_defaultStyle; 
            }
        }      
    }
}
