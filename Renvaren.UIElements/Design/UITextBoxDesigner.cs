/*
 * Designer for a text-box element built on the scroll-view designer. It reshapes the properties
 * offered for templates, exposes the component's "Buttons" collection, which it finds by name
 * through TypeDescriptor, and offers an "Add Button" verb. That verb creates a component of the
 * collection's item type through the designer host, initializes it, hides it from the component
 * tray and adds it to the collection. AssociatedComponents reports the same buttons so the
 * designer treats them as owned by the control.
 */
using System;
using System.Reflection;
using System.Collections;
using System.ComponentModel;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;

namespace Renvaren.UIElements.Design
{
	public class UITextBoxDesigner : UIScrollViewDesigner
	{
		public UITextBoxDesigner():
            base()
		{}

        /// <summary>
        /// Size and HorizontalAlignment are re-created with their existing attributes, except that
        /// any DesignerSerializationVisibility attribute is replaced by Visible. A property with no
        /// such attribute keeps its default, and names that are absent are skipped.
        /// </summary>
        protected override void PreFilterTemplateProperties(System.Collections.IDictionary properties)
        {
            string[] props = new string[] { 
                    "Size", 
                    "HorizontalAlignment" };
            foreach (string n in props)
            {
                PropertyDescriptor pd = properties[n] as PropertyDescriptor;
                if (pd == null)
                    continue;

                List<Attribute> attributes = new List<Attribute>();
                for (int i = 0; i < pd.Attributes.Count; i++)
                {
                    Attribute attr = pd.Attributes[i];
                    if (attr is DesignerSerializationVisibilityAttribute)
                        attr = new DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible);
                    attributes.Add(attr);
                }
                properties[n] = TypeDescriptor.CreateProperty(pd.ComponentType, pd, attributes.ToArray());
            }

            // Removing a key that the dictionary does not hold leaves it unchanged, so these lines
            // need no checks.
            properties.Remove("AutoSize");
            properties.Remove("Location");
               properties.Remove("Margin");
            properties.Remove("Layout");
            properties.Remove("VerticalAlignment");
        }
        #region AssociatedComponents
/// <summary>
/// Gets components owned by the control.
/// </summary>
public override ICollection AssociatedComponents
{
    get
    {
        // The buttons are returned in reverse order, so [A, B, C] yields [C, B, A]. An empty list
        // yields an empty array; the base collection is used only when there is no Buttons
        // property.
        IList l = this.Buttons;
        if (l != null)
        {
            object[] objs = new object[l.Count];
            for (int i = 0; i < l.Count; i++)
            {
                objs[i] = l[l.Count - i - 1];
            }
            return objs;
        }
        return base.AssociatedComponents;
    }
}
/// <summary>
/// Gets a collection of scrollbar buttons.
/// </summary>
public IList Buttons
{
    get
    {
        PropertyDescriptor pd = TypeDescriptor.GetProperties(Component)["Buttons"];
        if (pd != null)
        {
            return (IList)pd.GetValue(Component);
        }
        return null;
    }
}
#endregion

        #region Design time menu
        DesignerVerbCollection m_verbs;
        /// <summary>
        /// Gets verbs for design time menu.
        /// </summary>
        public override DesignerVerbCollection Verbs
        {
            get
            {
                // Built once on first access and cached for later calls.
                if (m_verbs == null)
                {
                    m_verbs = new DesignerVerbCollection(new DesignerVerb[]{
                new DesignerVerb("Add Button", new EventHandler(OnAddButton))
                });
                }
                return m_verbs;
            }
        }
        /// <summary>
        /// Execute an action when the Add Button menu item is selected.
        /// </summary>
        /// <param name="sender"><see cref="DesignerVerb"/></param>
        /// <param name="e">EventArgs</param>
        protected virtual void OnAddButton(object sender, EventArgs e)
        {
            System.Collections.IList l = this.Buttons;
            if (l == null)
            {
                return;
            }

            // create a new instance
            Type type = System.Windows.Forms.ListBindingHelper.GetListItemType(l);
            // The item type comes from the list itself, for example through a typed indexer.
            // Nothing is created when the type cannot be found or when there is no designer host.
            if (type != null && this.DesignerHost != null)
            {
                IComponent c = this.DesignerHost.CreateComponent(type);
                if (c != null)
                {
                    // A designer that supports initialization sets its defaults here; null means
                    // no default values are supplied.
                    IComponentInitializer ci = DesignerHost.GetDesigner(c) as IComponentInitializer;
                    if (ci != null)
                    {
                        ci.InitializeNewComponent(null);
                    }
                    // DesignTimeVisible(false) keeps the new button out of the component tray. It
                    // is added to the list only after initialization.
                    TypeDescriptor.AddAttributes(c, new Attribute[] {
                        new DesignTimeVisibleAttribute(false) });

                    l.Add(c);
                }
            }
        }
        #endregion
    }
}
