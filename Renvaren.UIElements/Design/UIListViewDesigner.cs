/*
 * Provides the list view designer. It exposes two template components, DataTemplate and
 * SelectedDataTemplate, as designer properties that read and write the component's same-named
 * properties by reflection. Templates that have a UIElementDesigner are reported as associated
 * components, in that order, and the order drives layout. Each template is shifted down by the
 * heights of the templates before it, laid out at the top with no top margin, painted inside the
 * list view and outlined with a dashed border. Component change events trigger a repaint when this
 * list view is an ancestor of the changed component.
 */
#region Using directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Renvaren.UIElements;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;

#endregion

namespace Renvaren.UIElements.Design
{
    /// <summary>
    /// Provides design time functionality for <see cref="UIListView"/> control.
    /// </summary>
    public class UIListViewDesigner : UIScrollViewDesigner
    {
        #region fields

        /// <summary>
        /// Created on first use and reused; its color is refreshed on every access.
        /// </summary>
        Pen m_borderPen;

        #endregion //fields

        #region ctors

        /// <summary>
        /// Creates a new UIListViewDesigner instance.
        /// </summary>
        public UIListViewDesigner()
        {
        }

        #endregion //ctors

        #region public members

        /// <summary>
        /// Initializes the designer with the specified component.
        /// </summary>
        /// <param name="component">The UIElement to associate this designer with.</param>
        public override void Initialize(System.ComponentModel.IComponent component)
        {
            base.Initialize(component);

            if (ComponentChangeService != null)
            {
                // Subscribed here and removed in Dispose with an equal delegate, so the handler
                // does not outlive the designer.
                ComponentChangeService.ComponentChanged += new ComponentChangedEventHandler(OnComponentChanged);
            }
        }

        /// <summary>
        /// <see cref="ComponentDesigner.Dispose(bool)"/>
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && ComponentChangeService != null)
            {
                ComponentChangeService.ComponentChanged -= new ComponentChangedEventHandler(OnComponentChanged);
            }

            base.Dispose(disposing);
        }

        #endregion

        #region protected members

        /// <summary>
        /// <see cref="UIElementDesigner.PreFilterProperties(IDictionary)"/>
        /// </summary>
        protected override void PreFilterProperties(IDictionary properties)
        {
            // The base runs first, so these two entries replace whatever the base stored under the
            // same names.
            base.PreFilterProperties(properties);

            // The descriptor is created on the designer type, so the grid reads and writes the
            // template through this designer's property.
            properties["DataTemplate"] = TypeDescriptor.CreateProperty(typeof(UIListViewDesigner), "DataTemplate", typeof(IComponent), new Attribute[] { });
            properties["SelectedDataTemplate"] = TypeDescriptor.CreateProperty(typeof(UIListViewDesigner), "SelectedDataTemplate", typeof(IComponent), new Attribute[] { });
        }

        protected override void PreFilterTemplateProperties(IDictionary properties)
        {
            // Template elements lose AutoSize and VerticalAlignment in the grid;
            // UpdateTemplateLayout sets their vertical alignment to Top.
            properties.Remove("AutoSize");
            properties.Remove("VerticalAlignment");
        }

        protected override void UpdateTemplateLayout(UIElementDesigner templateDesigner)
        {
            ElementLayout layout = templateDesigner.ComponentLayout;
            Thickness margin = layout.Margin;
            margin.Top = 0;
            // Keeps the horizontal alignment and size, forces Top alignment and sets the top
            // margin to 0. For example, a top margin of 8 becomes 0 while the other sides keep
            // their values.
            layout = new ElementLayout(layout.HorizontalAlignment, VAlignment.Top, margin, layout.Size);
            templateDesigner.ComponentLayout = layout;
        }

        protected override Rectangle ConvertTemplateBounds(UIElementDesigner templateDesigner, Rectangle bounds, UIElementDesigner.ConvertTemplateBoundsType type)
        {
            bounds = base.ConvertTemplateBounds(templateDesigner, bounds, type);

            if (templateDesigner == null)
            {
                return bounds;
            }

            // Sums the heights of the templates listed before this one. Example: with a
            // DataTemplate 40 high, SelectedDataTemplate gets offset 40 and DataTemplate gets 0.
            int offset = 0;
            ICollection associatedComponents = AssociatedComponents;
            foreach (object obj in associatedComponents)
            {
                // Stops at the template itself, so only the templates before it count.
                if (obj == templateDesigner.Component)
                {
                    break;
                }

                IComponent component = obj as IComponent;
                if (component != null)
                {
                    // The reflected Bounds value must be a Rectangle, or the unboxing cast throws.
                    Rectangle rect = (Rectangle)ReflectionHelper.GetProperty(component, "Bounds");
                    offset += rect.Height;
                }
            }

            // Converting from layout to designer adds the offset; the other direction subtracts
            // it, so the two conversions undo each other.
            bounds.Offset(0, type == UIElementDesigner.ConvertTemplateBoundsType.LayoutToDesigner ? offset : -offset);
            return bounds;
        }

        /// <summary>
        /// Template for listitems.
        /// </summary>
        [Category("Templates")]
        [TypeConverter(typeof(Design.DataTemplateConverter))]
        [DefaultValue(null)]
        public System.ComponentModel.IComponent DataTemplate
        {
            get
            {
                IComponent component = ReflectionHelper.GetProperty(Component, "DataTemplate") as IComponent;
                // Returns the template only while it is sited in design mode; otherwise null,
                // which also keeps it out of AssociatedComponents.
                if (component != null && component.Site != null && component.Site.DesignMode)
                {
                    return component;
                }
                return null;
            }
            set
            {
                // The old template is captured first. The new one is laid out and assigned, and
                // then the old one gets this designer's ParentElement as its Parent.
                IComponent currentTemplate = this.DataTemplate;
                this.ApplyTemplateLayout(value);
                ReflectionHelper.SetProperty(Component, "DataTemplate", value);
                if (currentTemplate != null)
                {
                    ReflectionHelper.SetProperty(currentTemplate, "Parent", this.ParentElement);
                }
            }
        }

        /// <summary>
        /// Template for selected listitems.
        /// </summary>
        [Category("Templates")]
        [TypeConverter(typeof(Design.DataTemplateConverter))]
        [DefaultValue(null)]
        public System.ComponentModel.IComponent SelectedDataTemplate
        {
            get
            {
                IComponent component = ReflectionHelper.GetProperty(Component, "SelectedDataTemplate") as IComponent;
                if (component != null && component.Site != null && component.Site.DesignMode)
                {
                    return component;
                }
                return null;
            }
            set
            {
                // Same order of steps as the DataTemplate setter.
                IComponent currentTemplate = this.SelectedDataTemplate;
                this.ApplyTemplateLayout(value);
                ReflectionHelper.SetProperty(Component, "SelectedDataTemplate", value);
                if (currentTemplate != null)
                {
                    ReflectionHelper.SetProperty(currentTemplate, "Parent", this.ParentElement);
                }
            }
        }

        #endregion //protected members

        #region private members

        private void OnComponentChanged(object sender, ComponentChangedEventArgs e)
        {
            // Walks up the Parent chain by reflection, starting at the changed component's parent.
            // Example: a label changed inside DataTemplate goes label, then template, then list
            // view, which matches and invalidates. The walk ends when Parent is null or not an
            // IComponent.
            IComponent comp = e.Component as IComponent;
            while (comp != null)
            {
                comp = ReflectionHelper.GetProperty(comp, "Parent") as IComponent;
                if (comp == Component && ElementContainer != null)
                {
                    // If ElementContainer is null, the walk continues past this component instead
                    // of stopping.
                    ElementContainer.Invalidate(this.BoundsInContainer);
                    break;
                }
            }
        }

        internal override void OnPaintElement(object sender, PaintEventArgs e, Rectangle rect)
        {
            //draw templates
            ICollection associatedComponents = AssociatedComponents;
            foreach (object obj in associatedComponents)
            {
                IComponent component = obj as IComponent;
                if (component != null)
                {
                    // Templates are drawn first, with an empty rectangle, and the list view's own
                    // painting follows through the base call.
                    UIElementDesigner designer = DesignerHost.GetDesigner(component) as UIElementDesigner;
                    if (designer != null)
                    {
                        Utils.DrawElement(designer, e, Rectangle.Empty);
                    }
                }
            }

            base.OnPaintElement(sender, e, rect);
        }

        protected internal override void OnPaintAdornments(PaintEventArgs pe)
        {
            Rectangle bounds = ContentRectangle;
            ICollection associatedComponents = AssociatedComponents;
            foreach (object obj in associatedComponents)
            {
                IComponent component = obj as IComponent;
                if (component != null)
                {
                    UIElementDesigner designer = DesignerHost.GetDesigner(component) as UIElementDesigner;
                    // Panel templates get no outline.
                    if (designer != null && !(designer is UIPanelDesigner))
                    {
                        Rectangle border = designer.Bounds;
                        border.Offset(bounds.Location);
                        // Width and height shrink by 1 because DrawRectangle covers width+1 by
                        // height+1 pixels; this keeps the outline inside the template's bounds.
                        border.Width -= 1;
                        border.Height -= 1;
                        pe.Graphics.DrawRectangle(BorderPen, border);
                    }
                }
            }

            base.OnPaintAdornments(pe);
        }

        protected override void OnLayoutChanged(object sender, EventArgs e)
        {
            ICollection associatedComponents = AssociatedComponents;
            foreach (object obj in associatedComponents)
            {
                // Each template recalculates its bounds by reflection before the base handles the
                // layout change.
                ReflectionHelper.InvokeMethod(obj, "RecalculateBounds", new Type[] { }, new object[] { });
            }

            base.OnLayoutChanged(sender, e);
        }

        /// <summary>
        /// Gets associated components.
        /// </summary>
        public override System.Collections.ICollection AssociatedComponents
        {
            get
            {
                // DataTemplate is added before SelectedDataTemplate, and ConvertTemplateBounds
                // relies on this order for its offsets.
                ArrayList list = new ArrayList(2);
                AddTemplate(list, this.DataTemplate);
                AddTemplate(list, this.SelectedDataTemplate);

                return list.ToArray();
            }
        }

        protected virtual Pen BorderPen
        {
            get
            {
                // The border contrasts with BackColor: dark backgrounds (brightness below 0.5) get
                // a lighter color, the rest a darker one.
                Color borderColor = (this.BackColor.GetBrightness() < 0.5) ? ControlPaint.Light(this.BackColor) : ControlPaint.Dark(this.BackColor);
                if (m_borderPen == null)
                {
                    m_borderPen = new Pen(borderColor);
                    m_borderPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
                }
                else
                {
                    m_borderPen.Color = borderColor;
                }

                return m_borderPen;
            }
        }

        #endregion //private members

        private void AddTemplate(ArrayList list, IComponent template)
        {
            if (template != null)
            {
                // A template is listed only when the host has a UIElementDesigner for it.
                UIElementDesigner designer = DesignerHost.GetDesigner(template) as UIElementDesigner;

                if (designer != null)
                {
                    list.Add(template);
                }
            }
        }

        private void ApplyTemplateLayout(IComponent template)
        {
            if (template == null)
            {
                return;
            }
            // A template without a UIElementDesigner is assigned without any layout change.
            UIElementDesigner templateDesigner = DesignerHost.GetDesigner(template) as UIElementDesigner;
            if (templateDesigner != null)
            {
                this.UpdateTemplateLayout(templateDesigner);
            }
        }

    }

}
