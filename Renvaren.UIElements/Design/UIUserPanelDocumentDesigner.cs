/*
 * Acts as the root designer that opens a component derived from UIPanel as a document of its own.
 * Initialize builds the panel's element control by reflection, creates a designer frame, and
 * registers the event handler, overlay, split window, behavior, selection manager and inheritance
 * services with the designer host. Several of these are keyed by types that are fetched by name
 * from the Windows Forms design assembly. Dispose unhooks the events, releases the same objects
 * and removes those services again. Component change events drive a component tray, which is
 * created for the first design-time-visible component that is not an element and is torn down when
 * its last component is removed. As toolbox user, the designer rejects Windows Forms tools and
 * passes the others to the panel designer that contains the current selection.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;
using System.ComponentModel.Design;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using Renvaren.UIElements.Design;
using System.Drawing;
using System.Reflection;

namespace Renvaren.UIElements.Design
{
    [ToolboxItemFilter("", ToolboxItemFilterType.Custom)]
    public class UIUserPanelDocumentDesigner : UIPanelDesigner, IRootDesigner, IToolboxUser
    {
        /// <summary>
        /// Element control built by reflection in Initialize. It stays null when the component has
        /// no UIPanel ancestor or the control type or its constructor is not found.
        /// </summary>
        private Control m_elementContainer;

        /// <summary>
        /// Designer frame that GetView returns; the host also uses it as the overlay service and
        /// the split window service.
        /// </summary>
        private Control m_frame;
        /// <summary>
        /// Object created by Utils.CreateDesignerExtenders, held only as object and disposed
        /// through reflection.
        /// </summary>
        private object m_designerExtenders;
        private BehaviorService m_behaviorService;
        private InheritanceService m_inheritanceService;
        /// <summary>
        /// Created in Initialize and registered under its own runtime type, which
        /// m_selectionManagerType keeps so Dispose can remove it.
        /// </summary>
        private IDisposable m_selectionManager;
        private IDisposable m_commandSet;

        /// <summary>
        /// Set when the tray's layout is suspended while the host is loading, so OnLoadComplete
        /// knows to resume it.
        /// </summary>
        private bool m_trayLayoutSuspended;
        /// <summary>
        /// Created lazily by OnComponentAdded and disposed by OnComponentRemoved when it becomes
        /// empty; it is null while no tray exists.
        /// </summary>
        private ComponentTray m_componentTray;

        /// <summary>
        /// Service types looked up by name in Initialize; Dispose uses the same Type objects as
        /// keys when it removes the services.
        /// </summary>
        private System.Type m_eventHandlerServiceType;
        private System.Type m_selectionManagerType;
        private System.Type m_overlayServiceType;
        private System.Type m_splitWindowServiceType;


        public UIUserPanelDocumentDesigner() {}


        /// <summary>
        /// Unhooks event handlers and releases each owned object, nulling every field after its
        /// release, and then removes the registered services from the host before the base dispose
        /// runs.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                IDesignerHost dh = (IDesignerHost)GetService(typeof(IDesignerHost));

                if (dh != null)
                {
                    if (m_componentTray != null)
                    {
                        // The tray service is removed only when a tray exists, because it is added
                        // only when one is created.
                        dh.RemoveService(typeof(System.Windows.Forms.Design.ComponentTray));
                    }

                    IComponentChangeService cc = (IComponentChangeService)GetService(typeof(IComponentChangeService));
                    if (cc != null)
                    {
                        cc.ComponentAdded -= new ComponentEventHandler(this.OnComponentAdded);
                        cc.ComponentChanged -= new ComponentChangedEventHandler(this.OnComponentChanged);
                        cc.ComponentRemoved -= new ComponentEventHandler(this.OnComponentRemoved);
                    }
                }

                ISelectionService selectionService = (ISelectionService)GetService(typeof(ISelectionService));
                if (selectionService != null)
                {
                    selectionService.SelectionChanged -= new EventHandler(this.OnSelectionChanged);
                }

                if (m_behaviorService != null)
                {
                    m_behaviorService.Dispose();
                }
                m_behaviorService = null;

                if (m_selectionManager != null)
                {
                    m_selectionManager.Dispose();
                }
                m_selectionManager = null;

                if (m_componentTray != null)
                {
                    // The tray is detached from the split window by invoking the service's
                    // RemoveSplitWindow method through reflection, since the service type is known
                    // only at run time.
                    object tw = GetService(m_splitWindowServiceType);
                    if (tw != null)
                    {
                        MethodInfo removeSplitWindow = m_splitWindowServiceType.GetMethod("RemoveSplitWindow");
                        if (removeSplitWindow != null)
                        {
                            removeSplitWindow.Invoke(tw, new object[] { m_componentTray });
                        }
                    }

                    m_componentTray.Dispose();
                }
                m_componentTray = null;


                if (m_frame != null)
                {
                    m_frame.Dispose();
                }
                m_frame = null;


                if (m_elementContainer != null)
                {
                    // The element container is released through its DisposeInternal method, called
                    // by reflection.
                    ReflectionHelper.InvokeMethod(m_elementContainer, "DisposeInternal");
                }
                m_elementContainer = null;


                if (m_commandSet != null)
                {
                    m_commandSet.Dispose();
                }
                m_commandSet = null;

                if (m_inheritanceService != null)
                {
                    m_inheritanceService.Dispose();
                }
                m_inheritanceService = null;


                if (m_designerExtenders != null)
                {
                    // Dispose is looked up with an empty parameter type list, so the parameterless
                    // overload is called.
                    ReflectionHelper.InvokeMethod(m_designerExtenders, "Dispose", new Type[0]);
                }
                m_designerExtenders = null;


                // Each service is removed with the type it was added under in Initialize.
                if (dh != null)
                {
                    dh.RemoveService(typeof(BehaviorService));
                    dh.RemoveService(m_selectionManagerType);
                    dh.RemoveService(typeof(IInheritanceService));
                    dh.RemoveService(m_eventHandlerServiceType);
                    dh.RemoveService(m_overlayServiceType);
                    dh.RemoveService(m_splitWindowServiceType);
                }
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Before the base initialization, it builds the panel's element control by reflection when
        /// the component derives from Renvaren.UIElements.UIPanel. The control needs the constructor
        /// that takes the panel type; otherwise there is no element container.
        /// </summary>
        public override void Initialize(IComponent component)
        {
            if (component != null)
            {
                Type panelType = component.GetType();
                // Walks up the base types until one has the exact full name; panelType ends as
                // null when no ancestor matches, and then no container is built.
                while (panelType != null && panelType.FullName != "Renvaren.UIElements.UIPanel")
                {
                    panelType = panelType.BaseType;
                }
                if (panelType != null)
                {
                    // The control type is looked up by name in the assembly that declares UIPanel.
                    Type panelControlType = panelType.Assembly.GetType("Renvaren.UIElements.Controls.UIElementPanelControl");
                    if (panelControlType != null)
                    {
                        ConstructorInfo ci = panelControlType.GetConstructor(new Type[] { panelType });
                        if (ci != null)
                        {
                            m_elementContainer = ci.Invoke(new object[] { component }) as Control;
                            ReflectionHelper.SetProperty(component, "BackColor", Color.Transparent);
                        }
                    }
                }
            }

            // The element container is built before this call, so it already exists when the base
            // designer initializes.
            base.Initialize(component);


            // create an extender provider service
            IExtenderProviderService eps = GetService(typeof(IExtenderProviderService)) as IExtenderProviderService;
            if(eps != null)
            {
                this.m_designerExtenders = Utils.CreateDesignerExtenders(eps);
            }
           

            // create the designer frame and behavior service
            if (DesignerHost != null)
            {
                // The frame is created from the component's site, and it backs three services
                // registered below.
                this.m_frame = Utils.CreateDesignerFrame(component.Site);

                // The interface types are fetched by name from the assembly that holds
                // DocumentDesigner, and the Types are stored for use in Dispose.
                this.m_eventHandlerServiceType = typeof(DocumentDesigner).Assembly.GetType("System.Windows.Forms.Design.IEventHandlerService");
                EventHandlerService ehs = new EventHandlerService(m_frame);
                DesignerHost.AddService(m_eventHandlerServiceType, ehs);

                m_overlayServiceType = typeof(DocumentDesigner).Assembly.GetType("System.Windows.Forms.Design.IOverlayService");
                // One frame object serves as both the overlay service and the split window
                // service.
                DesignerHost.AddService(m_overlayServiceType, m_frame);
                m_splitWindowServiceType = typeof(DocumentDesigner).Assembly.GetType("System.Windows.Forms.Design.ISplitWindowService");
                DesignerHost.AddService(m_splitWindowServiceType, m_frame);
                       

                m_behaviorService = Utils.CreateBehaviorService(this.Component.Site, m_frame);
                DesignerHost.AddService(typeof(BehaviorService), m_behaviorService);

                // create the selection manager
                m_selectionManager = Utils.CreateSelectionManager(new SelectionManagerDesignerHost(DesignerHost), m_behaviorService);
                m_selectionManagerType = m_selectionManager.GetType();
                DesignerHost.AddService(m_selectionManagerType, m_selectionManager);


                IComponentChangeService cc = (IComponentChangeService)GetService(typeof(IComponentChangeService));
                if (cc != null)
                {
                    // These subscriptions are undone in Dispose.
                    cc.ComponentAdded += new ComponentEventHandler(this.OnComponentAdded);
                    cc.ComponentChanged += new ComponentChangedEventHandler(this.OnComponentChanged);
                    cc.ComponentRemoved += new ComponentEventHandler(this.OnComponentRemoved);
                }


                // create an inheritance service so inherited components can
                // show up both here and in the editor
                m_inheritanceService = new DocumentInheritanceService(this);
                DesignerHost.AddService(typeof(IInheritanceService), m_inheritanceService);
                // Inherited components of the root are added to the root's site container so they
                // appear in the designer.
                m_inheritanceService.AddInheritedComponents(this.Component, Component.Site.Container);


                // OnLoadComplete unsubscribes itself, so this handler runs once.
                DesignerHost.LoadComplete += new System.EventHandler(this.OnLoadComplete);

                
            }

            // The command set is created even when there is no DesignerHost.
            m_commandSet = Utils.CreateControlCommandSet(component.Site);


            if (this.ElementContainer != null)
            {
                // EnableDesignMode makes the container designable as a child under the name
                // "ElementContainer".
                EnableDesignMode(ElementContainer, "ElementContainer");
            }

            // The frame's Initialize(Control) method is called by reflection with the element
            // container, which may be null.
            ReflectionHelper.InvokeMethod(m_frame, "Initialize", new Type[] { typeof(Control) }, this.ElementContainer);

            if (this.ElementContainer != null && ElementContainer.Parent != null)
            {
                // OnPaint draws a border around the container on the container's parent.
                ElementContainer.Parent.Paint += new PaintEventHandler(OnPaint);
            }
        }

        /// <summary>
        /// Chooses the panel designer that should receive a new tool. It starts from the primary
        /// selection when its designer is a UIElementDesigner, and otherwise from the first
        /// selected component that has one. It then follows ParentElement up to the nearest
        /// UIPanelDesigner. For example, selecting a button inside a nested panel gives the nested
        /// panel's designer, and with no element selected the result is this designer.
        /// </summary>
        private UIPanelDesigner GetSelectedPanelDesigner()
        {
            UIPanelDesigner panelDesigner = null;
            if (SelectionService != null && DesignerHost != null)
            {
                IComponent currentComponent = SelectionService.PrimarySelection as System.ComponentModel.IComponent;
                if (currentComponent == null || !(DesignerHost.GetDesigner(currentComponent) is UIElementDesigner))
                {
                    currentComponent = null;
                    // search for an elementcontrol, regardless of the primary selection
                    foreach (object item in SelectionService.GetSelectedComponents())
                    {
                        System.ComponentModel.IComponent temp = item as System.ComponentModel.IComponent;
                        if (temp != null && DesignerHost.GetDesigner(temp) is UIElementDesigner)
                        {
                            currentComponent = temp;
                            break;
                        }
                    }
                }
                if (currentComponent != null)
                {
                    IComponent component = currentComponent;
                    while (component != null)
                    {
                        UIElementDesigner designer = DesignerHost.GetDesigner(component) as UIElementDesigner;
                        if (designer is UIPanelDesigner)
                        {
                            panelDesigner = designer as UIPanelDesigner;
                            break;
                        }
                        // A component without an element designer has no parent here, so the walk
                        // stops and the fallback to this designer applies.
                        Component parent = designer != null ? designer.ParentElement : null;
                        component = parent;
                    }
                }
            }
            if (panelDesigner == null)
            {
                panelDesigner = this;
            }
            return panelDesigner;
        }

        /// <summary>
        /// Only the Moveable, TopSizeable and LeftSizeable flags are cleared; every other rule the
        /// base returns is kept.
        /// </summary>
        public override System.Windows.Forms.Design.SelectionRules SelectionRules
        {
            get
            {
                //the panel can be neither moved nor sized from its top and left edges.
                return base.SelectionRules & ~(SelectionRules.Moveable | SelectionRules.TopSizeable | SelectionRules.LeftSizeable);
            }
        }


        /// <summary>
        /// Makes Size serialize visibly, removes the placement properties, and hides Children while
        /// still serializing its contents.
        /// </summary>
        protected override void PreFilterProperties(IDictionary properties)
        {
            base.PreFilterProperties(properties);

            PropertyDescriptor prop = properties["Size"] as PropertyDescriptor;
            if (prop != null)
            {
                List<Attribute> list = new List<Attribute>();

                // Every attribute of Size is copied, but any DesignerSerializationVisibility
                // attribute is replaced with Visible, so Size is written out even if the base had
                // hidden it.
                for (int i = 0; i < prop.Attributes.Count; i++)
                {
                    Attribute attr = prop.Attributes[i];
                    if (attr is DesignerSerializationVisibilityAttribute)
                    {
                        attr = new DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible);
                    }
                    list.Add(attr);
                }

                properties["Size"] = TypeDescriptor.CreateProperty(prop.ComponentType, prop, list.ToArray());
            }

            // These placement properties are no longer offered for the root panel.
            properties.Remove("HorizontalAlignment");
            properties.Remove("VerticalAlignment");
            properties.Remove("Location");
            properties.Remove("Margin");

            prop = properties["Children"] as PropertyDescriptor;
            if (prop != null)
            {
                // Children is hidden from the grid; Content visibility makes the serializer write
                // the collection's items rather than assign the collection.
                properties["Children"] = TypeDescriptor.CreateProperty(prop.ComponentType, prop, 
                    new BrowsableAttribute(false),
                    new DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content));
            }
        }

        /// <summary>
        /// Runs once when loading completes: it resumes tray layout if it was suspended during the
        /// load, then starts listening for selection changes and selects the root. The sender is
        /// cast directly to IDesignerHost.
        /// </summary>
        private void OnLoadComplete(object sender, EventArgs e)
        {
            IDesignerHost host = (IDesignerHost)sender;
            host.LoadComplete -= new System.EventHandler(this.OnLoadComplete);

            if (this.m_trayLayoutSuspended && this.m_componentTray != null)
            {
                this.m_componentTray.ResumeLayout();
            }


            ISelectionService selectionService = (ISelectionService)GetService(typeof(ISelectionService));
            if (selectionService != null)
            {
                selectionService.SelectionChanged += new EventHandler(this.OnSelectionChanged);
                // Replacing the selection with the root component means the document opens with
                // the panel selected.
                selectionService.SetSelectedComponents(new object[] { Component }, SelectionTypes.Replace);
            }
        }

        private void OnSelectionChanged(object sender, System.EventArgs e)
        {
        }

        /// <summary>
        /// Draws a one-pixel ControlDark frame just outside the container. For bounds
        /// (10,10,100,50), Inflate gives (9,9,102,52) and the decrements give width 101 and height
        /// 51. DrawRectangle then covers x 9 to 110 and y 9 to 60, one pixel beyond each edge of x
        /// 10 to 109 and y 10 to 59.
        /// </summary>
        private void OnPaint(object sender, PaintEventArgs e)
        {
            if (ElementContainer != null)
            {
                using (Pen p = new Pen(SystemColors.ControlDark))
                {
                    Rectangle rectangle = ElementContainer.Bounds;
                    rectangle.Inflate(1, 1);
                    rectangle.Width -= 1;
                    rectangle.Height -= 1;
                    e.Graphics.DrawRectangle(p, rectangle);
                }
            }
        }

        /// <summary>
        /// Only components that are not the element container, have no UIElementDesigner, and are
        /// design-time visible reach the tray; every other component is ignored.
        /// </summary>
        private void OnComponentAdded(object sender, System.ComponentModel.Design.ComponentEventArgs e)
        {
            IDesignerHost dh = this.DesignerHost;
            if (dh != null)
            {
                IComponent component = e.Component;
                if (component != null && !component.Equals(this.ElementContainer))
                {
                    UIElementDesigner designer = dh.GetDesigner(component) as UIElementDesigner;
                    if (designer != null)
                    {
                        return;
                    }
                    if (TypeDescriptor.GetAttributes(component).Contains(DesignTimeVisibleAttribute.Yes))
                    {
                        if (m_componentTray == null)
                        {
                            // A tray is created only when the split window service is available;
                            // without it, components are not put in a tray.
                            object tw = GetService(m_splitWindowServiceType);
                            if (tw != null)
                            {
                                // The new tray is attached through AddSplitWindow by reflection,
                                // set to 80 pixels high with small icons and no auto-arrange, and
                                // registered as the ComponentTray service.
                                m_componentTray = new ComponentTray(this, Component.Site);

                                MethodInfo addSplitWindow = m_splitWindowServiceType.GetMethod("AddSplitWindow");
                                if (addSplitWindow != null)
                                {
                                    addSplitWindow.Invoke(tw, new object[] { m_componentTray });
                                }

                                m_componentTray.Height = 80;
                                m_componentTray.ShowLargeIcons = false;
                                m_componentTray.AutoArrange = false;

                                dh.AddService(typeof(ComponentTray), m_componentTray);
                            }
                        }
                        if (m_componentTray != null)
                        {
                            // While the host is still loading, layout is suspended once for all
                            // the components added; OnLoadComplete resumes it.
                            if (dh != null && dh.Loading && !this.m_trayLayoutSuspended)
                            {
                                this.m_trayLayoutSuspended = true;
                                this.m_componentTray.SuspendLayout();
                            }
                            this.m_componentTray.AddComponent(component);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Removes components that are not elements from the tray. When the count reaches zero, the
        /// tray is detached from the split window, unregistered and disposed, and the field is
        /// nulled, so the next qualifying add creates a new tray.
        /// </summary>
        private void OnComponentRemoved(object sender, System.ComponentModel.Design.ComponentEventArgs e)
        {
            if (m_componentTray != null && DesignerHost != null && !Utils.IsUIElementType(e.Component))
            {
                m_componentTray.RemoveComponent(e.Component);
                if (m_componentTray.ComponentCount == 0)
                {
                    object tw = GetService(m_splitWindowServiceType);
                    if (tw != null)
                    {
                        MethodInfo removeSplitWindow = m_splitWindowServiceType.GetMethod("RemoveSplitWindow");
                        if (removeSplitWindow != null)
                        {
                            removeSplitWindow.Invoke(tw, new object[] { m_componentTray });
                        }
                    }
                    DesignerHost.RemoveService(typeof(ComponentTray));

                    m_componentTray.Dispose();
                    m_componentTray = null;
                }
            }
        }

        private void OnComponentChanged(object sender, System.ComponentModel.Design.ComponentChangedEventArgs e)
        {
        }


        /// <summary>
        /// Only the Default and WindowsForms technologies are accepted, and any other throws
        /// ArgumentException. The frame returned is null when there was no DesignerHost during
        /// Initialize.
        /// </summary>
        object IRootDesigner.GetView(ViewTechnology technology)
        {
            if (technology != ViewTechnology.Default && technology != ViewTechnology.WindowsForms)
            {
                throw new ArgumentException();
            }
            return m_frame;
        }

        ViewTechnology[] IRootDesigner.SupportedTechnologies
        {
            // A new array is returned on each call, so callers cannot change a shared one.
            get { return new ViewTechnology[] { ViewTechnology.Default, ViewTechnology.WindowsForms }; }
        }


        /// <summary>
        /// Filter matched against each tool's filters to detect Windows Forms toolbox items.
        /// </summary>
        private ToolboxItemFilterAttribute m_windowsFormsFilter = new ToolboxItemFilterAttribute("System.Windows.Forms");

        /// <summary>
        /// Rejects a tool when any of its filters matches the Windows Forms filter, or when its
        /// type resolves in the Control assembly and derives from Control. For example, a TextBox
        /// tool is rejected by its type, while a type defined elsewhere resolves to null and passes
        /// this check.
        /// </summary>
        protected virtual bool GetToolSupported(ToolboxItem tool)
        {
            foreach (ToolboxItemFilterAttribute filter in tool.Filter)
            {
                if (m_windowsFormsFilter.Match(filter))
                {
                    return false;
                }
            }
            Type toolType = typeof(Control).Assembly.GetType(tool.TypeName);
            if (toolType != null && typeof(Control).IsAssignableFrom(toolType))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Activates the host, then lets the chosen panel designer create the tool unless that
        /// designer is inherited read-only. The toolbox is told the selected item was used only
        /// after it was actually created.
        /// </summary>
        protected virtual void ToolPicked(ToolboxItem tool)
        {
            IDesignerHost host = DesignerHost;
            if (host != null)
            {
                host.Activate();
            }
            try
            {
                UIPanelDesigner panelDesigner = GetSelectedPanelDesigner();
                if (!InvokeGetInheritanceAttribute(panelDesigner).Equals(InheritanceAttribute.InheritedReadOnly))
                {
                    panelDesigner.CreateTool(tool);
                    if (ToolboxService != null)
                    {
                        ToolboxService.SelectedToolboxItemUsed();
                    }
                }
            }
            catch (Exception ex)
            {
                // The error is shown in the designer; only exceptions that
                // Utils.IsCriticalException flags are rethrown, and the rest are swallowed.
                DisplayError(ex);
                if (Utils.IsCriticalException(ex))
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// The explicit interface members forward to the protected virtual methods, so subclasses
        /// can override the behaviour.
        /// </summary>
        bool IToolboxUser.GetToolSupported(ToolboxItem tool)
        {
            return GetToolSupported(tool);
        }

        void IToolboxUser.ToolPicked(ToolboxItem tool)
        {
            ToolPicked(tool);
        }

        /// <summary>
        /// Decides which inherited members of the root component are shown as inherited components
        /// in this document.
        /// </summary>
        class DocumentInheritanceService : InheritanceService
        {
            UIUserPanelDocumentDesigner m_designer;
            Type m_uiElementType;

            public DocumentInheritanceService(UIUserPanelDocumentDesigner designer)
            {
                m_designer = designer;
                m_uiElementType = m_designer.Component.GetType();
                // m_uiElementType stays null when the component does not derive from
                // Renvaren.UIElements.UIElement.
                while (m_uiElementType != null && m_uiElementType.FullName != "Renvaren.UIElements.UIElement")
                {
                    m_uiElementType = m_uiElementType.BaseType;
                }
            }

            /// <summary>
            /// Ignores null members, members declared in an assembly whose full name contains the
            /// given public key token, and members that are neither fields nor methods. A private
            /// or assembly-level field or method whose type derives from UIElement is kept when its
            /// value's Parent chain reaches the root component; every other case is left to the
            /// base service.
            /// </summary>
            protected override bool IgnoreInheritedMember(MemberInfo member, IComponent component)
            {
                if (member == null || member.DeclaringType.Assembly.FullName.Contains("PublicKeyToken=7444f602060105f9"))
                    return true;

                bool isPrivateOrProtected = false;

                Type valueType = null;
                FieldInfo field = member as FieldInfo;
                MethodInfo method = member as MethodInfo;
                if (field != null)
                {
                    isPrivateOrProtected = field.IsPrivate || field.IsAssembly;
                    valueType = field.FieldType;
                }
                else if (method != null)
                {
                    isPrivateOrProtected = method.IsPrivate || method.IsAssembly;
                    valueType = method.ReturnType;
                }
                else
                {
                    return true;
                }
                if (isPrivateOrProtected && m_uiElementType.IsAssignableFrom(valueType))
                {
                    IComponent value = null;
                    if (field != null)
                    {
                        // The field value, or the result of calling the method with no arguments,
                        // is cast to IComponent.
                        value = (IComponent)field.GetValue(component);
                    }
                    else if (method != null)
                    {
                        value = (IComponent)method.Invoke(component, null);
                    }
                    IComponent control = m_designer.Component;
                    // Parent is read by reflection at each step; the loop ends at the root
                    // component, meaning the member is kept, or at null.
                    while (value != null && !object.ReferenceEquals(value, control))
                    {
                        value = ReflectionHelper.GetProperty(value, "Parent") as IComponent;
                    }
                    if (value != null)
                    {
                        return false;
                    }
                }
                return base.IgnoreInheritedMember(member, component);
            }
        }

    }
}
