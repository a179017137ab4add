/*
 * Adds a bound-property icon next to data-bound properties in the property grid. The constructor
 * registers OnGetUIValueItem with the property value UI service. When the grid asks for the items
 * of a property, the handler goes from the context instance to its designer host and
 * UIElementDesigner. It adds one BindingUIItem for each DataBindingsDictionary entry whose key
 * equals the property name, and each item shows the shared BoundBitmap with a tooltip naming the
 * data source and data member. The handler's lifetime is reference counted: the count starts at 1,
 * AddRef raises it, and Release tears everything down at zero.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing.Design;
using System.ComponentModel;
using System.Drawing;
using System.ComponentModel.Design;

namespace Renvaren.UIElements.Design.Binding
{
    ///<summary>
    /// Handler of custom ui for design bindings of the Databinding editor.
    ///</summary>
    internal class DesignBindingValueUIHandler : IDisposable
    {
        #region fields

        IPropertyValueUIService m_propertyValueUIService;
        Bitmap m_boundBitmap;
        /// <summary>
        /// Starts at 1 to count the creator, so a single Release without any AddRef tears the
        /// handler down.
        /// </summary>
        int m_refCount = 1;

        #endregion //fields

        #region ctors

        /// <summary>
        /// Creates new DesignBindingValueUIHandler.
        /// </summary>
        public DesignBindingValueUIHandler(IPropertyValueUIService propertyValueUIService)
        {
            m_propertyValueUIService = propertyValueUIService;
            if (m_propertyValueUIService != null)
            {
                // The handler is registered only when a service was supplied.
                m_propertyValueUIService.AddPropertyValueUIHandler(new PropertyValueUIHandler(OnGetUIValueItem));
            }
        }

        #endregion //ctors

        #region public methods

        /// <summary>
        /// Disposes DesignBindingValue types.
        /// </summary>
        public void Dispose()
        {
            // Frees only the bitmap and does not unregister the handler; if BoundBitmap is read
            // later, it creates the bitmap again.
            if (m_boundBitmap != null)
            {
                m_boundBitmap.Dispose();
            }
            m_boundBitmap = null;
        }

        /// <summary>
        /// Increments reference count.
        /// </summary>
        public void AddRef()
        {
            m_refCount++;
        }

        /// <summary>
        /// Decrements reference count.
        /// </summary>
        public void Release(IDesignerHost host)
        {
            // The count never drops below zero, so another Release at zero repeats the teardown.
            // Example: after construction (1) and one AddRef (2), the first Release leaves 1 and
            // the second tears down.
            if (m_refCount > 0)
            {
                m_refCount--;
            }
            if (m_refCount <= 0)
            {
                if (host != null)
                {
                    IServiceContainer serviceContainer = host.GetService(typeof(IServiceContainer)) as IServiceContainer;
                    if (serviceContainer != null)
                    {
                        // Passing true as promote also removes the service from parent service
                        // containers.
                        serviceContainer.RemoveService(typeof(DesignBindingValueUIHandler), true);
                    }
                }
                if (m_propertyValueUIService != null)
                {
                    // A new delegate for the same target and method compares equal to the one
                    // added in the constructor, so this removes that registration.
                    m_propertyValueUIService.RemovePropertyValueUIHandler(new PropertyValueUIHandler(OnGetUIValueItem));
                }
                Dispose();
            }
        }

        /// <summary>
        /// Called when ui value are to be drawn.
        /// </summary>
        public void OnGetUIValueItem(ITypeDescriptorContext context, PropertyDescriptor propDesc, ArrayList valueUIItemList)
        {
            // Each guard returns without adding items, so only properties of sited components
            // whose designer is a UIElementDesigner can get an icon.
            if (context == null || context.Instance == null)
            {
                return;
            }

            IComponent component = context.Instance as IComponent;
            if (component == null || component.Site == null)
            {
                return;
            }

            IDesignerHost designerHost = component.Site.GetService(typeof(IDesignerHost)) as IDesignerHost;
            if (designerHost == null)
            {
                return;
            }

            UIElementDesigner designer = designerHost.GetDesigner(component) as UIElementDesigner;
            if (designer == null)
            {
                return;
            }

            //add bindings
            foreach (KeyValuePair<string, object> kv in designer.DataBindingsDictionary)
            {
                // The match against propDesc.Name is exact and case-sensitive. Every matching
                // entry adds its own item.
                if (!string.IsNullOrEmpty(kv.Key) && kv.Key.Equals(propDesc.Name))
                {
                    valueUIItemList.Add(new BindingUIItem(this, kv.Value));
                }
            }
        }

        ///<summary>
        /// Called when custom ui properties was select
        ///</summary>
        private void OnPropertyValueUIItemInvoke(ITypeDescriptorContext context, PropertyDescriptor descriptor, PropertyValueUIItem invokedItem)
        {
        }

        ///<summary>
        ///Returns image for binding representation.
        ///</summary>
        public Bitmap BoundBitmap
        {
            get
            {
                if (m_boundBitmap == null)
                {
                    // Loads the embedded resource "BoundProperty.bmp" resolved against this type's
                    // namespace. MakeTransparent without arguments makes the color of the
                    // bottom-left pixel transparent.
                    m_boundBitmap = new Bitmap(typeof(DesignBindingValueUIHandler), "BoundProperty.bmp");
                    m_boundBitmap.MakeTransparent();
                }
                return m_boundBitmap;
            }
        }

        #endregion //public methods

        #region types

        ///<summary>
        /// BindingUIItem
        ///</summary>
        private class BindingUIItem : PropertyValueUIItem
        {
            /// <summary>
            /// The binding object, exposed through Binding.
            /// </summary>
            object m_binding;

            /// <summary>
            /// Creates new custom binding property descriptor.
            /// </summary>
            /// <param name="handler">data binding handler</param>
            /// <param name="binding">binding</param>
            public BindingUIItem(DesignBindingValueUIHandler handler, object binding)
                : base(handler.BoundBitmap, new PropertyValueUIItemInvokeHandler(handler.OnPropertyValueUIItemInvoke), GetToolTip(binding))
            {
                m_binding = binding;
            }

            /// <summary>
            /// Builds "source - member". Example: if BindableElement.DataContext is a component
            /// sited as "customers" and DataMember is "Name", the result is "customers - Name".
            /// Without a sited data context it is "(List) - Name", and without a DataMember
            /// property it is just the source.
            /// </summary>
            private static string GetToolTip(object binding)
            {
                string dataSource = string.Empty;
                PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(binding);

                //get data source
                {
                    PropertyDescriptor property = properties["BindableElement"];
                    if (property != null)
                    {
                        object bindable = property.GetValue(binding);
                        if (bindable != null)
                        {
                            Type t = bindable.GetType();
                            // Reads DataContext through TypeDescriptor, so any bindable object
                            // with that property works, but only a sited IComponent supplies a
                            // name.
                            property = TypeDescriptor.GetProperties(bindable)["DataContext"];
                            if (property != null)
                            {
                                IComponent component = property.GetValue(bindable) as IComponent;
                                if (component != null && component.Site != null)
                                {
                                    dataSource = component.Site.Name;
                                }
                            }
                        }
                    }
                }
                if (string.IsNullOrEmpty(dataSource))
                {
                    dataSource = "(List)";
                }
                //get data member
                {
                    PropertyDescriptor property = properties["DataMember"];
                    if (property != null)
                    {
                        // Convert.ToString returns an empty string for null, so a null member
                        // still appends " - ".
                        dataSource = dataSource + " - " + Convert.ToString(property.GetValue(binding));
                    }
                }
                return dataSource;
            }

            public object Binding
            {
                get
                {
                    return m_binding;
                }
            }
        }
        #endregion //types
    }
}
