/*
 * Provides a Container that wraps each site it creates in a PasteContainerSite. That site forwards
 * Component, Container, DesignMode and Name to the original site but answers service requests
 * itself. It offers only IDictionaryService, backed by a hashtable created on first write, so
 * components in this container can store and look up key/value pairs on their site. Every other
 * service request returns null.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;

namespace Renvaren.UIElements.Design
{
    /// <summary>
    /// A container whose sites provide a dictionary service.
    /// </summary>
    internal class PasteContainer : Container
    {
        /// <summary>
        /// Constructs default paste container.
        /// </summary>
        public PasteContainer()
            : base()
        {
        }

        /// <summary>
        /// Creates a new ISite for the Component within this container with name specified.
        /// </summary>
        protected override ISite CreateSite(IComponent component, string name)
        {
            ISite site = base.CreateSite(component, name);
            if (site != null)
            {
                // Only a non-null base site is wrapped; null is passed through.
                return new PasteContainerSite(site);
            }
            else
            {
                return site;
            }
        }

        internal class PasteContainerSite : ISite, IServiceProvider, IDictionaryService
        {
            private ISite m_baseSite;
            private Hashtable m_dictionary;

            public PasteContainerSite(ISite site)
            {
                m_baseSite = site;
            }

            IComponent ISite.Component
            {
                get { return m_baseSite.Component; }
            }

            IContainer ISite.Container
            {
                get { return m_baseSite.Container; }
            }

            bool ISite.DesignMode
            {
                get { return m_baseSite.DesignMode; }
            }

            string ISite.Name
            {
                get { return m_baseSite.Name; }
                set { m_baseSite.Name = value; }
            }

            object IServiceProvider.GetService(Type serviceType)
            {
                // The base site's services are never consulted; every other service type yields
                // null.
                if (serviceType == typeof(IDictionaryService))
                {
                    return this;
                }
                return null;
            }

            object IDictionaryService.GetKey(object value)
            {
                if (m_dictionary != null)
                {
                    // Linear search that returns the first key whose value equals the argument.
                    // Hashtable enumeration order is not defined, so when values repeat, which key
                    // comes back is not fixed. A null argument always yields null.
                    foreach (DictionaryEntry e in m_dictionary)
                    {
                        object val = e.Value;
                        if (value != null && value.Equals(val))
                        {
                            return e.Key;
                        }
                    }
                }
                return null;
            }

            object IDictionaryService.GetValue(object key)
            {
                if (m_dictionary != null)
                {
                    return m_dictionary[key];
                }
                return null;
            }

            void IDictionaryService.SetValue(object key, object value)
            {
                if (m_dictionary == null)
                {
                    // Created on the first SetValue, so reads before any write return null.
                    m_dictionary = new Hashtable();
                }
                // Setting null removes the key, so a later GetValue returns null, as it does for a
                // missing key.
                if (value == null)
                {
                    m_dictionary.Remove(key);
                    return;
                }
                m_dictionary[key] = value;
            }
        }

    }
}
