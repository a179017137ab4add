/*
 * Puts an invisible Control at the element designer's component position on the design surface so
 * the designer can treat the element like a control. It shares the component's site and parents
 * itself to the parent of the root control, or of the root element designer's container. When the
 * selection service selects this control, the selection moves to the designer's component.
 * Handlers attached through reflection to the component's LayoutChanged and ParentChanged events
 * recompute the bounds from BoundsInContainer.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using System.Windows.Forms.Design.Behavior;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.ComponentModel;
using System.CodeDom;
using System.Windows.Forms.Design;


namespace Renvaren.UIElements.Design.Internals
{
    #region Element

    internal class Element : Control
    {
        UIElementDesigner m_elementDesigner;
        ISelectionService m_selectionService;
        BehaviorService m_behaviorService;

        public Element(UIElementDesigner elementDesigner)
            : base()
        {
            m_elementDesigner = elementDesigner;

            Visible = false;
            // Borrowing the component's site gives access to the same designer services used
            // below.
            this.Site = m_elementDesigner.Component.Site;

            m_behaviorService = (BehaviorService)this.Site.GetService(typeof(BehaviorService));
            m_selectionService = (ISelectionService)this.Site.GetService(typeof(ISelectionService));

            if (m_selectionService != null)
            {
                m_selectionService.SelectionChanged += new EventHandler(OnSelectionServiceSelectionChanged);
            }

            IDesignerHost host = (IDesignerHost)this.Site.GetService(typeof(IDesignerHost));
            Control rootControl = host.RootComponent as Control;

            // When the root component is not a Control, the root element designer's container
            // supplies the parent; if neither exists, Parent stays null and layout is skipped.
            if (rootControl != null)
                Parent = rootControl.Parent;
            else
            {
                UIElementDesigner itemDesigner = host.GetDesigner(host.RootComponent) as UIElementDesigner;
                if (itemDesigner != null && itemDesigner.ElementContainer != null)
                    Parent = itemDesigner.ElementContainer.Parent;
            }

            // Events are found by name, so a component type without these events simply gets no
            // automatic layout updates.
            EventInfo ei = m_elementDesigner.Component.GetType().GetEvent("LayoutChanged");

            if (ei != null)
                ei.AddEventHandler(m_elementDesigner.Component, new EventHandler(OnLayoutChanged));

            ei = m_elementDesigner.Component.GetType().GetEvent("ParentChanged");

            if (ei != null)
                ei.AddEventHandler(m_elementDesigner.Component, new EventHandler(OnParentChanged));

            UpdateLayout();
        }

        protected override void Dispose(bool disposing)
        {
            // Component disposal removes a sited component from its site's container; the site
            // belongs to the element's component, so it is cleared first so that disposing this
            // control does not remove that component's entry.
            this.Site = null;

            base.Dispose(disposing);
        }

        private void OnSelectionServiceSelectionChanged(object sender, EventArgs e)
        {
            if (m_selectionService != null && m_selectionService.PrimarySelection == this)
            {
                // Only if we are selected do we want to set
                // selected icons.  This control is invisible
                // so we don't want to show selection around it.
                //
                m_selectionService.SetSelectedComponents(new object[] { m_elementDesigner.Component },
                   SelectionTypes.Click);
            }
        }

        public void UpdateLayout()
        {
            OnLayoutChanged(this, EventArgs.Empty);
        }

        private void OnLayoutChanged(object sender, EventArgs e)
        {
            if (m_behaviorService != null && m_elementDesigner.ElementContainer != null && Parent != null)
            {
                Rectangle b = m_elementDesigner.BoundsInContainer;
                // The bounds go from container client coordinates to screen coordinates and then
                // to Parent client coordinates; a container at screen (100,200) with element
                // location (10,5) gives (110,205), and a Parent whose client origin is at screen
                // (90,150) gives (20,55).
                Point ptScreen = m_elementDesigner.ElementContainer.PointToScreen(b.Location);
                Point ptClient = Parent.PointToClient(ptScreen);

                Bounds = new Rectangle(ptClient, b.Size);
            }
        }

        private void OnParentChanged(object sender, EventArgs e)
        {
            UpdateLayout();
        }
    }
    #endregion class Element
}
