using System;
using System.Collections.Generic;
using System.Collections;
using System.Drawing.Design;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;
using Renvaren.UIElements.Design.Behavior;
using Renvaren.UIElements.Core;

namespace Renvaren.UIElements.Design.Theme
{
    /// <summary>
    /// A class encapsulating library designer style.
    /// </summary>
    /// <remarks> <para type="warning">
    /// This class represents objects stored in a library controller at design time. You don't need to deal with
    /// objects of this class in the user's application.
    /// </para> <para>
    /// For detailed information about library design refer to 
    /// <see cref="Renvaren.UIElements.Design.Theme.ControllerDesigner">ControllerDesigner class</see>.
    /// </para></remarks>
    public class DesignStyle : IDictionary<string, object>, ITypeDescriptorContext
    {
        /// <summary>
        /// Only the indexer reads and writes this map. Every IDictionary and ICollection member
        /// below throws NotSupportedException, so stored values can be reached by key alone.
        /// </summary>
        Dictionary<string, object> m_styleValues = new Dictionary<string, object>();
        private IComponentChangeService m_componentChangeService;				// Cached reference to IComponentChangeService for the site
        private ISite m_site = null;
        private object m_instance;
        private PropertyDescriptor m_propertyDescritpor;
        private object m_propertyValue;

        // setter & getter -> accessor for liburary elements styles
        public object this[string key]
        {
            // A missing key yields null, the same as a key stored with a null value.
            get
            {
                object value = null;
                if (m_styleValues.TryGetValue(key, out value)) return value;
                else return null;
            }
            // Assigning to an existing key replaces its value; no key is rejected.
            set { m_styleValues[key] = value; }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DesignStyle"/> class.
        /// </summary>
        /// <param name="site">Site of the instance for which DesignStyle is created</param>
        /// <param name="component">Instance of an object for which DesignStyle is created.</param>
        public DesignStyle(ISite site, object component)
        {
            // With no component, or a site that has no container, the style stays empty and no
            // site is kept.
            if (component == null)
                return;

            if (site == null || site.Container == null)
                return;

            m_site = site;
            m_instance = component;

            // Builds a name-to-descriptor map for InitStyle. Hashtable.Add throws
            // ArgumentException if two descriptors share a name.
            PropertyDescriptorCollection objectPropertyDescriptorCollection = TypeDescriptor.GetProperties(component);
            Hashtable props = new Hashtable(objectPropertyDescriptorCollection.Count);
            foreach (PropertyDescriptor property in objectPropertyDescriptorCollection)
                props.Add(property.Name, property);

            this.InitStyle(component, props);
        }
        /// <summary>
        /// Takes a caller-built map instead of reading the component's properties. Only its Values
        /// are used, and each must be a PropertyDescriptor or the loop in InitStyle throws
        /// InvalidCastException.
        /// </summary>
        public DesignStyle(ISite site, object component, IDictionary properties)
        {
            if (component == null)
                return;

            if (site == null || site.Container == null)
                return;

            m_site = site;
            m_instance = component;
            this.InitStyle(component, properties);
        }
        private void InitStyle(object component, IDictionary properties)
        {           
            foreach (PropertyDescriptor property in properties.Values)
            {
                // Left out: styled descriptors, design-only properties, and properties that are
                // both hidden from serialization and not browsable.
                if (property is StyledPropertyDescriptor)
                    continue;
                if (object.Equals(property.Attributes[typeof(DesignOnlyAttribute)], DesignOnlyAttribute.Yes))
                    continue;
                if (property.SerializationVisibility == System.ComponentModel.DesignerSerializationVisibility.Hidden && !property.IsBrowsable)
                    continue;


                // Set before any converter call, because this object is passed to the converter as
                // the ITypeDescriptorContext and exposes the current descriptor and value.
                m_propertyDescritpor = property;

                // the value of the property may have been explicitly set, in which case, we
                // want to write out the value of the property even if it's the same
                // Check this via ExtendedPropertyDescriptor as it already implements such functionality (through shouldSerialize).
                // Check explicitly if property is dirty (it should be in current implementation...)
                if (property.ShouldSerializeValue(component))
                {
                    this.m_propertyValue = property.GetValue(component);


                    // Reference types skip null values and anything enumerable; string implements
                    // IEnumerable, so string values are skipped too. Value types, primitives and
                    // enums are stored as read. Types that are neither classes nor value types,
                    // such as interfaces, are not stored.
                    if (property.PropertyType.IsClass)
                    {
                        //do not serialize styled objects
                        if (this.m_propertyValue is IEnumerable || this.m_propertyValue == null)
                            continue;

                        //if property is serializable -> clone it and serialize an instance of property itself
                        if (property.PropertyType.IsSerializable)
                        {
                            //index serializable property fix
                            this[property.Name] = ThemeHelper.CloneStyleValue(this.m_propertyValue);
                            continue;
                        }

                        //try serializing the property object with its typeconverter
                        if (property.Converter != null && property.Converter.GetCreateInstanceSupported())
                        {
                            try
                            {
                                // Converter round trip: read each sub-property of the value, then
                                // have the converter build a new instance from that name-to-value
                                // map.
                                PropertyDescriptorCollection propCollection = property.Converter.GetProperties(this, m_propertyValue);
                                Hashtable newPropValues = new Hashtable(propCollection.Count);

                                for (int i = 0; i < propCollection.Count; i++)
                                {
                                    // workaround for BackColorConverter bug - it returns Parent backcolor
                                    // instead of self backcolor
                                    if (property.Name != null && property.Name.Equals(propCollection[i].Name))
                                        newPropValues[propCollection[i].Name] = m_propertyValue;
                                    else newPropValues[propCollection[i].Name] = propCollection[i].GetValue(m_propertyValue);
                                }
                                this[property.Name] = property.Converter.CreateInstance(this, newPropValues);
                            }
                            catch
                            {
                                //if conversion is not possible fallback to cloning the property
                                this[property.Name] = ThemeHelper.CloneStyleValue(this.m_propertyValue);
                            }
                            continue;
                        }

                        //fallback to serializing property object itself
                        this[property.Name] = new DesignStyle(m_site, m_propertyValue);
                    }
                    else if (property.PropertyType.IsValueType || property.PropertyType.IsPrimitive || property.PropertyType.IsEnum)
                        this[property.Name] = this.m_propertyValue;
                }
            }

            // Context state is cleared once all properties are read. The ITypeDescriptorContext
            // and IServiceProvider members only have a site, instance and descriptor while
            // InitStyle runs.
            m_site = null;
            m_instance = null;
            m_propertyDescritpor = null;
            m_propertyValue = null;
            m_componentChangeService = null;
        }

        /// <summary>
        /// Resolved from the site on first use and cached until InitStyle clears it.
        /// </summary>
        private IComponentChangeService ComponentChangeService
        {
            get
            {
                if (m_componentChangeService == null)
                    m_componentChangeService = m_site.GetService(typeof(IComponentChangeService)) as IComponentChangeService;
                return m_componentChangeService;
            }
        }

        #region ITypeDescriptorContext implementation
        IContainer ITypeDescriptorContext.Container
        {
            get
            {
                return m_site.Container;
            }
        }
        object ITypeDescriptorContext.Instance
        {
            get
            {
                return this.m_instance;
            }
        }

        /// <summary>
        /// Reports the property value being converted as the changed component, together with its
        /// descriptor.
        /// </summary>
        void ITypeDescriptorContext.OnComponentChanged()
        {
            if (ComponentChangeService != null)
                ComponentChangeService.OnComponentChanged(
                    this.m_propertyValue,
                    this.m_propertyDescritpor,
                    null,
                    null);
        }

        bool ITypeDescriptorContext.OnComponentChanging()
        {
            if (ComponentChangeService != null)
            {
                try
                {
                    ComponentChangeService.OnComponentChanging(
                        this.m_propertyValue,
                        this.m_propertyDescritpor);
                }
                catch (CheckoutException e)
                {
                    // Only the shared Canceled instance turns into a false result; any other
                    // checkout failure propagates.
                    if (e != CheckoutException.Canceled)
                    {
                        // We don't want to prevent the caller from updating
                        // its state unless OnComponentChanging is thrown due
                        // to the status of the component being changed (i.e.
                        // the user clicking Cancel in a checkout dialog).

                        throw e;
                    }
                    return false;
                }
            }
            return true;
        }

        PropertyDescriptor ITypeDescriptorContext.PropertyDescriptor
        {
            get
            {
                return this.m_propertyDescritpor;
            }
        }

        #endregion
        #region IServiceProvider implementation
        object IServiceProvider.GetService(Type serviceType)
        {
            return m_site.GetService(serviceType);
        }
        #endregion
        #region IDictionary<string,object> Members

        /// <summary>
        /// These explicit members throw, so the type satisfies IDictionary without offering
        /// enumeration, counting, lookup or removal.
        /// </summary>
        void IDictionary<string, object>.Add(string key, object value)
        {
            throw new NotSupportedException();
        }

        bool IDictionary<string, object>.ContainsKey(string key)
        {
            throw new NotSupportedException();
        }

        ICollection<string> IDictionary<string, object>.Keys
        {
            get { throw new NotSupportedException(); }
        }

        bool IDictionary<string, object>.Remove(string key)
        {
            throw new NotSupportedException();
        }

        bool IDictionary<string, object>.TryGetValue(string key, out object value)
        {
            throw new NotSupportedException();
        }

        ICollection<object> IDictionary<string, object>.Values
        {
            get { throw new NotSupportedException(); }
        }

        #endregion

        #region ICollection<KeyValuePair<string,object>> Members

        void ICollection<KeyValuePair<string, object>>.Add(KeyValuePair<string, object> item)
        {
            throw new NotSupportedException();
        }

        void ICollection<KeyValuePair<string, object>>.Clear()
        {
            throw new NotSupportedException();
        }

        bool ICollection<KeyValuePair<string, object>>.Contains(KeyValuePair<string, object> item)
        {
            throw new NotSupportedException();
        }

        void ICollection<KeyValuePair<string, object>>.CopyTo(KeyValuePair<string, object>[] array, int arrayIndex)
        {
            throw new NotSupportedException();
        }

        int ICollection<KeyValuePair<string, object>>.Count
        {
            get { throw new NotSupportedException(); }
        }

        bool ICollection<KeyValuePair<string, object>>.IsReadOnly
        {
            get { throw new NotSupportedException(); }
        }

        bool ICollection<KeyValuePair<string, object>>.Remove(KeyValuePair<string, object> item)
        {
            throw new NotSupportedException();
        }

        #endregion

        #region IEnumerable<KeyValuePair<string,object>> Members

        IEnumerator<KeyValuePair<string, object>> IEnumerable<KeyValuePair<string, object>>.GetEnumerator()
        {
            throw new NotSupportedException();
        }

        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            throw new NotSupportedException();
        }

        #endregion
    }
}
