/*
 * Designs a button bar component: it seeds every new bar with three items and exposes the bar's
 * items to the design surface as associated components. The "Items" property is read through
 * TypeDescriptor, so the designer works with any component that exposes such a property as an
 * IList. New items are created through the designer host, using the item type reported by the
 * property's UIBarItemCollectionEditor. Each new item is initialized by its own designer, marked
 * as not visible at design time, and appended to the list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Renvaren.UIElements.Design
{
    public class UIBaseButtonBarDesigner : UIControlDesigner
    {
        public UIBaseButtonBarDesigner()
        {
        }

        public override void InitializeNewComponent(System.Collections.IDictionary defaultValues)
        {
            base.InitializeNewComponent(defaultValues);
            // The items are added after base initialization, when the component is already sited.
            // Each call appends one item, so a new bar starts with three.
            AddEmptyButton();
            AddEmptyButton();
            AddEmptyButton();
        }

        /// <summary>
        /// Returns the Items list in reverse order, so items A, B, C come back as C, B, A; it uses
        /// the base list when there is no Items property.
        /// </summary>
        public override System.Collections.ICollection AssociatedComponents
        {
            get
            {
                IList items = Items;
                if (items != null)
                {
                    object[] revItems = new object[items.Count];
                    for (int i = 0; i < items.Count; ++i)
                    {
                        revItems[i] = items[items.Count - i - 1];
                    }
                    return revItems;
                }
                return base.AssociatedComponents;
            }
        }

        /// <summary>
        /// Returns null when the component has no Items property; the cast throws if that
        /// property's value is not an IList.
        /// </summary>
        public IList Items
        {
            get
            {
                PropertyDescriptor prop = TypeDescriptor.GetProperties(this.Component)["Items"];
                if (prop != null)
                {
                    return (IList)prop.GetValue(this.Component);
                }
                return null;
            }
        }

        /// <summary>
        /// Each guard returns silently, so a component without Items, or without a
        /// UIBarItemCollectionEditor on that property, gets no item.
        /// </summary>
        private void AddEmptyButton()
        {
            if (this.Component == null)
            {
                return;
            }
            PropertyDescriptorCollection props = TypeDescriptor.GetProperties(this.Component);
            if (props == null)
            {
                return;
            }
            PropertyDescriptor pd = props["Items"];
            if (pd == null)
            {
                return;
            }
            IList il = pd.GetValue(this.Component) as IList;
            // The item type comes from the collection editor attached to Items, so the created
            // items have the same type the editor would add.
            UIBarItemCollectionEditor ed = pd.GetEditor(typeof(System.Drawing.Design.UITypeEditor)) as UIBarItemCollectionEditor;
            if (il != null && ed != null)
            {
                Type t = ed.ItemType;
                if (t != null)
                {
                    IComponent comp = this.DesignerHost.CreateComponent(t);
                    if (this.DesignerHost != null && comp != null)
                    {
                        // The new item's designer, when it implements IComponentInitializer, sets
                        // it up with no default values, as happens for a component dropped from
                        // the toolbox.
                        IComponentInitializer init = this.DesignerHost.GetDesigner(comp) as IComponentInitializer;
                        if (init != null)
                        {
                            init.InitializeNewComponent(null);
                        }
                        // The item is marked DesignTimeVisible(false) before it joins the list, so
                        // it is reached through Items rather than shown as a separate visible
                        // component.
                        TypeDescriptor.AddAttributes(comp, new Attribute[] { new DesignTimeVisibleAttribute(false) });
                        il.Add(comp);
                    }
                }
            }
        }
    }
}
