/*
 * Provides two component designers. OptionItemDesigner sets a new item's Text to its site name. In
 * PostFilterProperties it wraps each property that its style gives a default in a
 * StyledPropertyDescriptor carrying that DefaultValueAttribute. The style is built from the first
 * properties dictionary seen and then cached. OptionPageDesigner inherits this behavior and also
 * reports the page's sections, read by reflection from the component's Sections property, as
 * associated components in reverse order.
 */
#region Using directives

using System;
using System.Collections;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using Renvaren.UIElements;

#endregion

namespace Renvaren.UIElements.Design
{
    /// <summary>
    /// Provides design time functionality for the <see cref="OptionItem"/> control.
    /// </summary>
    public class OptionItemDesigner : ComponentDesigner
    {
        #region fields

        /// <summary>
        /// Filled on first access to DesignerHost.
        /// </summary>
        IDesignerHost m_designerHost;

        Design.Theme.DesignStyle m_optionItemStyle;

        #endregion //fields

        #region ctors

        /// <summary>
        /// Creates a new <see cref="OptionItemDesigner"/> instance.
        /// </summary>
        public OptionItemDesigner()
        {
        }

        #endregion //ctors

        #region public members

        /// <summary>
        /// Text is set only when the component is sited and Text is a writable, browsable string
        /// property. For example, an item sited as "optionItem1" gets the Text "optionItem1" before
        /// base initialization runs.
        /// </summary>
        public override void InitializeNewComponent(IDictionary defaultValues)
        {
            ISite site = Component.Site;
            if (site != null)
            {
                PropertyDescriptor property = TypeDescriptor.GetProperties(Component)["Text"];
                if (property != null && property.PropertyType == typeof(string) && !property.IsReadOnly && property.IsBrowsable)
                {
                    property.SetValue(Component, site.Name);
                }
            }
            base.InitializeNewComponent(defaultValues);
        }

        #endregion //public methods

        #region protected members

        /// <summary>
        /// <see cref="ControlDesigner.PostFilterProperties(IDictionary)"/>
        /// </summary>
        protected override void PostFilterProperties(IDictionary properties)
        {
            // The keys are copied because the loop below replaces entries in properties while
            // iterating.
            object[] keys = new object[properties.Count];
            properties.Keys.CopyTo(keys, 0);

            //	Changes default values of same properties
            Design.Theme.DesignStyle style = GetOptionItemStyle(Component, properties);
            foreach (object key in keys)
            {
                PropertyDescriptor propertyDescriptor = properties[key] as PropertyDescriptor;
                string propertyName = Convert.ToString(key);
                if (propertyDescriptor != null)
                {                //default value
                    // A null style value leaves the original descriptor in place.
                    object defaultValue = style[propertyName];
                    if (defaultValue != null)
                    {
                        Attribute attr = new DefaultValueAttribute(defaultValue);
                        properties[key] = new Design.Theme.StyledPropertyDescriptor(
                            propertyDescriptor, DesignerHost, new Attribute[] { attr });
                    }
                }
            }

            base.PostFilterProperties(properties);
        }

        #endregion //protected members

        protected Design.Theme.DesignStyle GetOptionItemStyle(object component, IDictionary properties)
        {
            if (m_optionItemStyle == null)
            {
                // Uses the site of the designer's Component; no hook runs on the new style.
                m_optionItemStyle = new Design.Theme.DesignStyle(Component.Site, component, properties);
            }
            return m_optionItemStyle;
        }

        /// <summary>
        /// Gets the DesignerHost of the component associated with this ComponentDesigner.
        /// </summary>
        protected IDesignerHost DesignerHost
        {
            get
            {
                if (m_designerHost == null)
                {
                    // A null service is not cached, so each access asks again until one is found.
                    m_designerHost = (IDesignerHost)GetService(typeof(IDesignerHost));
                }
                return m_designerHost;
            }
        }
    }

    /// <summary>
    /// Provides design time functionality for the <see cref="OptionPage"/> control.
    /// </summary>
    public class OptionPageDesigner : OptionItemDesigner
    {
        #region ctors

        /// <summary>
        /// Creates a new <see cref="OptionPageDesigner"/> instance.
        /// </summary>
        public OptionPageDesigner()
        {
        }

        #endregion //ctors

        #region public methods

        /// <summary>
        /// Gets the associated <see cref="OptionSection"/> components.
        /// </summary>
        public override ICollection AssociatedComponents
        {
            get
            {

                // Read on every access, so the list always reflects the page's current sections.
                IList sections = this.Sections;

                if (sections != null)
                {
                    object[] components = new object[sections.Count];
                    for (int index = 0; index < sections.Count; index++)
                    {
                        // Reverses the order: sections [A, B, C] give components [C, B, A],
                        // because index 0 reads sections[2].
                        components[index] = sections[sections.Count - index - 1];
                    }
                    return components;
                }
                else
                {
                    // Used when the reflected Sections value is null or not an IList.
                    return base.AssociatedComponents;
                }
            }
        }

        /// <summary>
        /// Gets sections of this page.
        /// </summary>
        public IList Sections
        {
            get
            {
                IList sections = ReflectionHelper.GetProperty(Component, "Sections") as IList;
                return sections;
            }
        }

        #endregion //public methods
    }

}
