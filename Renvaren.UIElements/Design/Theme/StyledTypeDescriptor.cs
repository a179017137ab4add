/*
 * Wraps another type descriptor and replaces properties whose style gives a default value with
 * StyledPropertyDescriptor instances carrying that DefaultValueAttribute. GetProperties copies the
 * base properties into a hashtable keyed by name, then runs the virtual PreFilterProperties on it.
 * It builds a read-only collection from the result and caches the unfiltered collection after the
 * first call. Derived types can override PreFilterProperties to change the resulting set.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace Renvaren.UIElements.Design.Theme
{
    /// <summary>
    /// Type descriptor for styled component.
    /// </summary>
    public class StyledTypeDescriptor : CustomTypeDescriptor
    {
        #region fields

        /// <summary>
        /// Never cleared, so style changes made after the first unfiltered call are not reflected.
        /// </summary>
        private PropertyDescriptorCollection m_propertyDescriptors;

        IServiceProvider m_serviceProvider;

        DesignStyle m_propertyStyle;

        #endregion //fields

        #region ctors

        ///<summary>
        /// Creates the StyledTypeDescriptor.
        ///</summary>
        ///<param name="baseDescriptor"></param>
        ///<param name="serviceProvider"></param>
        ///<param name="propertyStyle"></param>
        public StyledTypeDescriptor(ICustomTypeDescriptor baseDescriptor, IServiceProvider serviceProvider, DesignStyle propertyStyle)
            : base(baseDescriptor)
        {
            m_serviceProvider = serviceProvider;
            m_propertyStyle = propertyStyle;
        }

        #endregion //ctors

        #region public methods

        ///<summary>
        /// Returns collection of properties.
        ///</summary>
        ///<returns></returns>
        public override PropertyDescriptorCollection GetProperties()
        {
            return GetProperties((Attribute[])null);
        }

        ///<summary>
        /// Returns filtered collection of properties.
        ///</summary>
        ///<param name="attributes"></param>
        ///<returns></returns>
        public override PropertyDescriptorCollection GetProperties(Attribute[] attributes)
        {
            // The unfiltered collection is built on the first call and then cached; filtered
            // collections are built on each call.
            PropertyDescriptorCollection result = m_propertyDescriptors;
            if (result == null || attributes != null)
            {
                PropertyDescriptorCollection baseProps = base.GetProperties(attributes);

                Hashtable newProps = new Hashtable(baseProps.Count);
                foreach (PropertyDescriptor propertyDescriptor in baseProps)
                {
                    // Keyed by name, so if two descriptors share a name, only the last one is
                    // kept.
                    newProps[propertyDescriptor.Name] = propertyDescriptor;
                }

                PreFilterProperties(newProps);

                PropertyDescriptor[] propertyArray = new PropertyDescriptor[newProps.Count];
                // The result follows the hashtable's enumeration order, not the order of the base
                // collection.
                newProps.Values.CopyTo(propertyArray, 0);
                // The true argument makes the returned collection read-only.
                result = new PropertyDescriptorCollection(propertyArray, true);
                if (attributes == null)
                {
                    m_propertyDescriptors = result;
                }
            }
            return result;
        }

        #endregion //public methods

        #region protected methods

        ///<summary>
        /// Prefilter properties.
        ///</summary>
        ///<param name="properties"></param>
        protected virtual void PreFilterProperties(IDictionary properties)
        {
            //	Copys original properties
            object[] keys = new object[properties.Count];
            // The keys are copied because the loop replaces entries while iterating.
            properties.Keys.CopyTo(keys, 0);

            //	Changes default values of same properties
            DesignStyle style = PropertyStyle;
            foreach (object key in keys)
            {
                PropertyDescriptor propertyDescriptor = properties[key] as PropertyDescriptor;
                string propertyName = Convert.ToString(key);
                if (propertyDescriptor != null)
                {                //default value
                    // Requires a non-null PropertyStyle; a null style value keeps the base
                    // descriptor.
                    object defaultValue = style[propertyName];
                    if (defaultValue != null)
                    {
                        Attribute attr = new DefaultValueAttribute(defaultValue);
                        // The service provider given to the constructor is handed to every styled
                        // descriptor.
                        properties[key] = new StyledPropertyDescriptor(
                            propertyDescriptor, m_serviceProvider, new Attribute[] { attr });
                    }
                }
            }
        }
        ///<summary>
        /// Returns properties style.
        ///</summary>
        protected DesignStyle PropertyStyle
        {
            get { return m_propertyStyle; }
        }

        #endregion //protected methods

    }
}
