/*
 * A panel's design-time designer that keeps its children in the component's "Children" list and
 * reports every add or remove to the component change service. It creates toolbox items inside a
 * designer transaction and moves dragged components in from their old parent panel. A mouse drag
 * sets m_mouseDragStart, m_mouseDragTool and m_mouseDragRect in OnMouseDragBegin, redraws a dashed
 * frame in OnMouseDragMove, and in OnMouseDragEnd either creates the selected tool in the
 * rectangle or selects the children it touches. For OLE drag and drop, OnDragEnter fills
 * m_dragToolboxItem or m_dragComponents, OnDragOver reads them, and OnDragDrop or OnDragLeave
 * consumes and clears them. Border and padding pens are built lazily from BackColor and released
 * in Dispose.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Reflection;
using Renvaren.UIElements.Design.Behavior;

namespace Renvaren.UIElements.Design
{
    #region UIPanelDesigner
    public class UIPanelDesigner : UIScrollViewDesigner
    {
        #region members

        /// <summary>
        /// Toolbox item read from the drag data in OnDragEnter. Together with m_dragComponents it
        /// sets the drag effect, and OnDragDrop or OnDragLeave sets it back to null.
        /// </summary>
        ToolboxItem m_dragToolboxItem;
        /// <summary>
        /// Existing components being dragged. It is filled only when the drag data is not a toolbox
        /// item.
        /// </summary>
        IComponent[] m_dragComponents;
        Pen m_borderPen;
        Pen m_paddingPen;
        /// <summary>
        /// Adorner window graphics, fetched on the first drag move that needs it and disposed in
        /// OnMouseDragEnd.
        /// </summary>
        Graphics m_adornerWindowGraphics;
        /// <summary>
        /// Toolbox item that was selected when the mouse drag began. If it is still set when an
        /// uncancelled drag ends, a component is created in the dragged rectangle instead of
        /// selecting children.
        /// </summary>
        ToolboxItem m_mouseDragTool;
        /// <summary>
        /// While this holds InvalidPoint no mouse drag is active, and OnMouseDragMove ignores
        /// movement.
        /// </summary>
        Point m_mouseDragStart = InvalidPoint;
        /// <summary>
        /// Drag rectangle in screen coordinates, kept with positive width and height. It is empty
        /// when there is no frame on screen to erase.
        /// </summary>
        Rectangle m_mouseDragRect = Rectangle.Empty;

        #endregion

        public UIPanelDesigner ()
        {
        }
        
        /// <summary>
        /// The pens are disposed only when disposing is true, but both references are cleared
        /// either way, so the getters would build fresh pens if asked again.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing)
            {
                if( m_borderPen != null )
                {
                    m_borderPen.Dispose();
                }

                if( m_paddingPen != null )
                {
                    m_paddingPen.Dispose();
                }
            }

            m_borderPen = null;
            m_paddingPen = null;
            
            base.Dispose( disposing );
        }

        #region services and methods

        /// <summary>
        /// Shortcut that always applies the Location and Size defaults to the new child.
        /// </summary>
        internal void AddElement (IComponent newChild, IDictionary defaultValues)
        {
            AddElement(newChild, defaultValues, true);
        }

        /// <summary>
        /// Location comes from defaultValues["Location"], else DefaultElementLocation; size comes
        /// from defaultValues["Size"], else GetDefaultSize. For example, DropComponents passes only
        /// a Location, so the size falls back to GetDefaultSize, which keeps a dropped element's
        /// own positive size. The list change is wrapped in OnComponentChanging/OnComponentChanged
        /// so the designer host records it.
        /// </summary>
        internal virtual void AddElement (IComponent newChild, IDictionary defaultValues, bool applyDefaults)
        {
            IComponentChangeService changeService = (IComponentChangeService) GetService(typeof(IComponentChangeService));

            // A null defaultValues leaves both flags false, so both fallbacks are used.
            bool  containerHasLocation = (defaultValues != null && defaultValues.Contains("Location"));
            bool  containerHasSize = (defaultValues != null && defaultValues.Contains("Size"));

            Point loc = containerHasLocation ? (Point) defaultValues["Location"] : DefaultElementLocation;
            Size  size = containerHasSize ? (Size) defaultValues["Size"] : GetDefaultSize(newChild);

            bool isRootComponent = (DesignerHost != null && DesignerHost.RootComponent == Component);
            // The child goes into this component when it has a parent element or is the designer
            // host's root component; otherwise it goes into ElementContainer.
            IComponent container = ParentElement != null || isRootComponent ? Component : (IComponent) ElementContainer;
            PropertyDescriptor prop = TypeDescriptor.GetProperties(container)["Children"];
            // If the chosen container has no Children property, nothing is added and no change is
            // reported, but ElementContainer.Update still runs below.
            if( prop != null)
            {
                if( changeService != null)
                    changeService.OnComponentChanging(container, prop);
                if( applyDefaults)
                {
                    PropertyDescriptorCollection newProps = TypeDescriptor.GetProperties(newChild);
                    if( newProps != null)
                    {
                        // Set the location prop, if its not already
                        PropertyDescriptor locProp = newProps["Location"];
                        bool alreadySet = false;
                        // Location is written whenever the child exposes it, replacing any value
                        // the child already had.
                        if( locProp != null)
                            locProp.SetValue(newChild, loc);

                        if( !alreadySet)
                        {
                            // set the size prop, if its not already
                            PropertyDescriptor sizeProp = newProps["Size"];
                            if( sizeProp != null)
                                sizeProp.SetValue(newChild, size);
                        }
                    }
                }

                // InitChildLayout is called by reflection on this component before the child
                // enters the list.
                ReflectionHelper.InvokeMethod(Component, "InitChildLayout", newChild);

                // Add the child
                IList children = prop.GetValue(container) as IList;
                // The Children value must implement IList; if it does not, nothing is added, yet
                // the change notification still fires.
                if (children != null)
                {
                    children.Add(newChild);

                    ComponentTray tray = GetService(typeof(ComponentTray)) as ComponentTray;
                    if (tray != null)
                    {
                        // After each add, this component's tray location is reset to Point.Empty
                        // when a component tray service exists.
                        tray.SetTrayLocation(this.Component, Point.Empty);
                    }

                    // The child is marked as not design-time visible. CreateToolCore still keeps
                    // such children in the selection when their designer is a UIElementDesigner.
                    TypeDescriptor.AddAttributes(newChild, new Attribute[] {new DesignTimeVisibleAttribute(false)});
                }

                if( changeService != null)
                    changeService.OnComponentChanged(container, prop, children, children);
            }
            ElementContainer.Update();
        }

        internal void RemoveElement (IComponent oldChild)
        {
            IComponentChangeService changeService = (IComponentChangeService) GetService(typeof(IComponentChangeService));

            // Unlike AddElement, the root-component case is not considered here: with no parent
            // element the list of ElementContainer is used.
            IComponent container = ParentElement != null ? Component : (IComponent)ElementContainer;
            PropertyDescriptor prop = TypeDescriptor.GetProperties(container)["Children"];
            if( prop != null)
            {
                if( changeService!= null)
                    changeService.OnComponentChanging(container, prop);

                // Remove the child
                IList children = prop.GetValue(container) as IList;
                // The Contains check turns removing an absent child into a no-op, while the change
                // notifications are still sent.
                if (children != null && children.Contains(oldChild))
                {
                    children.Remove(oldChild);
                }

                if( changeService != null)
                    changeService.OnComponentChanged(container, prop, children, children);
            }
            ElementContainer.Update();
        }

  
        
        /// <summary>
        /// Determines the default element location in this scroll view.
        /// </summary>
        protected virtual Point DefaultElementLocation
        {
            // A new origin point is returned on each read; subclasses may move the default
            // placement.
            get { return new Point(0, 0); }
        }
        
        /// <summary>
        /// Determines the default size of elements added to this scroll view
        /// if no other default size is specified. This property is called only
        /// if the new element doesn't specify its default size.
        /// </summary>
        protected virtual Size DefaultElementSize
        {
            // Used only by GetDefaultSize, after the Size property, its DefaultValue and a
            // non-public DefaultSize all fail to give a positive width and height.
            get { return new Size(100, 20); }
        }


        /// <summary>
        /// The pen used for drawing the border.
        /// </summary>
        protected virtual Pen BorderPen
        {
            get
            {
                if( m_borderPen == null)
                {
                    // Dark backgrounds (brightness below 0.5) get a lighter dashed border and
                    // light ones a darker border, so the frame stands out. The color is fixed when
                    // the pen is first built and stays until Dispose clears it.
                    Color borderColor = BackColor.GetBrightness() < 0.5 ? ControlPaint.Light(BackColor) : ControlPaint.Dark(BackColor);
                    m_borderPen = new Pen(borderColor);
                    m_borderPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
                }
			    return m_borderPen;
            }
        }


        /// <summary>
        /// The pen used for drawing the padding rectangle.
        /// </summary>
        protected virtual Pen PaddingPen
        {
            get
            {
                // Unlike BorderPen, the dotted padding pen gets its color recomputed on every
                // read, so it follows changes to BackColor.
                Color borderColor = BackColor.GetBrightness() < 0.5 ? ControlPaint.LightLight(BackColor) : ControlPaint.DarkDark(BackColor);
                if( m_paddingPen == null)
                {
                    m_paddingPen = new Pen(borderColor);
                    m_paddingPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
                }
                else
                {
                    m_paddingPen.Color = borderColor;
                }
			    return m_paddingPen;
            }
        }

        public IList Children
        {
            get
            {
                PropertyDescriptor prop = TypeDescriptor.GetProperties(Component)["Children"];
                // Null when the component has no Children property or its value is not an IList.
                return prop == null ? null : prop.GetValue(Component) as IList;
            }
        }

        #endregion

        protected override void OnSetCursor ()
        {
            try
            {
                // The default cursor is used when there is no toolbox service, the toolbox did not
                // set a cursor itself, or the component is inherited read-only. Any exception from
                // the toolbox also falls back to the default cursor.
                if( ToolboxService == null || !ToolboxService.SetCursor() || InheritanceAttribute.Equals(InheritanceAttribute.InheritedReadOnly))
                    Cursor.Current = Cursors.Default;
            }
            catch
            {
                Cursor.Current = Cursors.Default;
            }
        }


        public override GlyphCollection GetGlyphs(GlyphSelectionType selectionType)
        {
            GlyphCollection glyphs = base.GetGlyphs(selectionType);
            // The move glyph is added only for a movable, selected component that is not inherited
            // read-only.
            if ((SelectionRules & SelectionRules.Moveable) == SelectionRules.Moveable
                && InheritanceAttribute != InheritanceAttribute.InheritedReadOnly
                && selectionType != GlyphSelectionType.NotSelected)
            {
                // The bounds are shifted from ElementContainer coordinates into adorner window
                // coordinates.
                Point loc = BehaviorService.ControlToAdornerWindow(ElementContainer);

                Rectangle bounds = BoundsInContainer;
                bounds.Offset(loc);
                // vJump is half the grab handle size, truncated. With a handle size of 10 it is 5,
                // and for a panel narrower than 20 pixels it becomes -5.
                int vJump = (int)((double) Utils.CONTAINERGRABHANDLESIZE * 0.5);
                // adjust if too narrow
                if (bounds.Width < 2 * Utils.CONTAINERGRABHANDLESIZE)
                    vJump = -1 * vJump;

                // Inserted at index 0 so that it lies under the edge glyphs.
                PanelMoveGlyph p = new PanelMoveGlyph(bounds, Utils.CONTAINERGRABHANDLESIZE, vJump, ResizeBehavior);
                // add at the beginning so that it's under the edge glyphs
                glyphs.Insert(0, p);
            }

            return glyphs;
        }

        #region paint

        protected internal override void OnPaintAdornments(PaintEventArgs pe)
        {
            // Nothing is drawn for an unsited component, but the base adornments still are.
            if (Component != null && Component.Site != null)
            {
                // One pixel is taken from width and height so the right and bottom lines fall
                // inside the element. For a 100x50 element the rectangle runs from 0,0 to 99,49.
                Rectangle border = new Rectangle(0, 0, Bounds.Width - 1, Bounds.Height - 1);
                pe.Graphics.DrawRectangle(BorderPen, border);

                Thickness padding = ComponentPadding;
                if (padding != Thickness.Empty)
                {
                    // The padding outline is drawn only for non-empty padding, around
                    // ContentRectangle shrunk the same way.
                    border = ContentRectangle;
                    border.Width--;
                    border.Height--;
                    pe.Graphics.DrawRectangle(PaddingPen, border);
                }
            }

            base.OnPaintAdornments(pe);
        }
        #endregion

        #region associated components
        public override ICollection AssociatedComponents
        {
            get
            {
                IList children = Children;
                if (children != null)
                {
                    // Children are returned in reverse order. For [A, B, C], i = 0 reads
                    // children[2], giving [C, B, A]. Without a Children list the base collection
                    // is used.
                    object[] ac = new object[children.Count];
                    for (int i = 0; i < children.Count; i++)
                        ac[i] = children[children.Count - i - 1];
                    return ac;
                }

                return base.AssociatedComponents;
            }
        }
        #endregion

        #region mouse drag

        protected override void OnMouseDragBegin(int x, int y)
        {
            // An inherited read-only designer does not pick up the selected toolbox item, so the
            // drag can only select.
            if (!InheritanceAttribute.Equals(InheritanceAttribute.InheritedReadOnly) && ToolboxService != null)
            {
                m_mouseDragTool = ToolboxService.GetSelectedToolboxItem((IDesignerHost) GetService(typeof(IDesignerHost)));
            }

            // The panel selects itself first, so the drag works on the panel's own children.
            if (SelectionService != null && !SelectionService.GetComponentSelected(Component))
            {
                // ensure we have selected ourself
                SelectionService.SetSelectedComponents(new object[] { Component }, SelectionTypes.Click);
            }

            m_mouseDragStart = new Point(x, y);
            // The rectangle starts empty, so the first move has no old frame to erase.
            m_mouseDragRect = new Rectangle(m_mouseDragStart, Size.Empty);
        }

        protected override void OnMouseDragMove(int x, int y)
        {
            // Moves outside a drag started by OnMouseDragBegin are ignored.
            if (m_mouseDragStart == InvalidPoint)
                return;

            // Update the selection rectangle
            Rectangle oldRect = m_mouseDragRect;
            // The raw rectangle can have a negative width or height when the mouse moves left of
            // or above the start point.
            m_mouseDragRect = new Rectangle(m_mouseDragStart.X, m_mouseDragStart.Y, (x - m_mouseDragStart.X), (y - m_mouseDragStart.Y));

            // grab Graphics for adornerWindow
            if (m_adornerWindowGraphics == null)
                m_adornerWindowGraphics = BehaviorService.AdornerWindowGraphics;

            // Normalize rect
            if (m_mouseDragRect.Width < 0)
            {
                m_mouseDragRect.X += m_mouseDragRect.Width;
                m_mouseDragRect.Width = -m_mouseDragRect.Width;
            }
            if (m_mouseDragRect.Height < 0)
            {
                m_mouseDragRect.Y += m_mouseDragRect.Height;
                m_mouseDragRect.Height = -m_mouseDragRect.Height;
            }

            // A rectangle with zero width or height is stored but not drawn. The next move then
            // has no outline to erase.
            if (m_mouseDragRect.IsEmpty || m_adornerWindowGraphics == null)
                return;

            // Get Adorner Window's location, in screen coordinates
            Point awloc = BehaviorService.AdornerWindowToScreen();

            // Convert the selection rectangle from screen to adorner window coordinates
            Rectangle rect = new Rectangle(m_mouseDragRect.X - awloc.X, m_mouseDragRect.Y - awloc.Y, m_mouseDragRect.Width, m_mouseDragRect.Height);

            using (Region updateRegion = new Region(rect))
            {
                // The update region is only the one-pixel outline: the rectangle minus itself
                // inflated by -1.
                updateRegion.Exclude(Rectangle.Inflate(rect, -1, -1));

                // Only the old outline is invalidated, not its whole area, so the rest of the
                // adorner window is not repainted.
                if (!oldRect.IsEmpty)
                {
                    // convert to AdornerWindow coords
                    oldRect.X -= awloc.X;
                    oldRect.Y -= awloc.Y;
                    using (Region oldRegion = new Region(oldRect))
                    {
                        oldRegion.Exclude(Rectangle.Inflate(oldRect, -1, -1));
                        BehaviorService.Invalidate(oldRegion);
                    }
                }
                Utils.DrawFrame(m_adornerWindowGraphics, updateRegion, FrameStyle.Dashed, BackColor);
            }

            if (MenuService != null)
            {
                // The status rectangle is reported in the panel's content coordinates, as
                // RectangleToClient followed by ContentFromContainer.
                MenuCommand cmd = MenuService.FindCommand(MenuCommands.SetStatusRectangle);
                if (cmd != null)
                {
                    Rectangle rect2 = ContentFromContainer(ElementContainer.RectangleToClient(m_mouseDragRect));
                    cmd.Invoke(rect2);  // call the command with the new rect
                }
            }
        }

        protected override void OnMouseDragEnd(bool cancel)
        {
            // Invalidate the old selection rectangle
            if (!m_mouseDragRect.IsEmpty && m_adornerWindowGraphics != null)
            {
                // Get Adorner Window's location, in screen coordinates
                Point ptawloc = BehaviorService.AdornerWindowToScreen();
                Rectangle inv = new Rectangle(m_mouseDragRect.X - ptawloc.X, m_mouseDragRect.Y - ptawloc.Y, m_mouseDragRect.Width, m_mouseDragRect.Height);
                using (Region updateRegion = new Region(inv))
                {
                    updateRegion.Exclude(Rectangle.Inflate(inv, -1, -1));
                    BehaviorService.Invalidate(updateRegion);
                }
            }

            // If there is a selected tool, create it
            if (!cancel && m_mouseDragTool != null)
            {
                if (DesignerHost != null)
                    DesignerHost.Activate();

                try
                {
                    // Transform the drag rect from selheet client coords to our panel
                    Rectangle rect = ElementContainer.RectangleToClient(m_mouseDragRect);
                    rect = ContentFromContainer(rect);
                    if (IsTemplate)
                        rect = ConvertTemplateBounds(rect, ConvertTemplateBoundsType.FromParentToTemplate);

                    // Tools whose type is a Windows Forms Control are not created on the panel.
                    // When there is no designer host the tool is created without this check.
                    if (DesignerHost == null || !typeof(Control).IsAssignableFrom(m_mouseDragTool.GetType(DesignerHost)))
                        CreateTool(m_mouseDragTool, rect);
                }
                catch (Exception ex)
                {
                    // Creation errors are shown through DisplayError rather than passed on to the
                    // drag machinery.
                    DisplayError(ex);
                }
            }
            else if (!cancel && !m_mouseDragRect.IsEmpty && SelectionService != null)
            {
                // Without a tool, the drag acts as a rubber-band selection of every child the
                // rectangle intersects. An empty result leaves the current selection unchanged.
                object[] selComponents = GetElementsInRect(m_mouseDragRect, true, false);
                if (selComponents.Length > 0)
                {
                    SelectionService.SetSelectedComponents(selComponents);
                }
            }
            // The drag state is reset even for a cancelled drag, so later moves are ignored until
            // the next OnMouseDragBegin.
            m_mouseDragStart = InvalidPoint;
            m_mouseDragRect = Rectangle.Empty;
            m_mouseDragTool = null;

            if (m_adornerWindowGraphics != null)
            {
                m_adornerWindowGraphics.Dispose();
            }
            m_adornerWindowGraphics = null;
        }

        private object[] GetElementsInRect(Rectangle value, bool screenCoords, bool containRect)
        {
            ArrayList arr = new ArrayList();
            IComponent parentComponent = this.Component;
            // With screenCoords, the rectangle goes from screen to content coordinates so it
            // matches the child designers' Bounds.
            Rectangle parentRect = screenCoords ? ContentFromContainer(ElementContainer.RectangleToClient(value)) : value;

            // Children are matched against this component's own site container, so this component
            // must be sited.
            IContainer parentContainer = Component.Site.Container;

            PropertyDescriptor prop = TypeDescriptor.GetProperties(parentComponent)["Children"];
            if (prop != null)
            {
                IList componentList = prop.GetValue(parentComponent) as IList;
                if (componentList != null)
                {
                    foreach (IComponent child in componentList)
                    {
                        // Children without a UIElementDesigner, or whose ComponentVisible is
                        // false, are skipped.
                        UIElementDesigner childDesigner = DesignerHost.GetDesigner(child) as UIElementDesigner;
                        if (childDesigner != null && childDesigner.ComponentVisible)
                        {
                            Rectangle childRect = childDesigner.Bounds;
                            // && binds tighter than ||, so containRect picks full containment and
                            // otherwise any overlap counts.
                            if (containRect && parentRect.Contains(childRect) || !containRect && childRect.IntersectsWith(parentRect))
                            {
                                // UIElementDesigner also contain children which aren't Sited right!
                                if (child.Site != null && child.Site.Container == parentContainer)
                                    arr.Add(child);
                            }
                        }
                    }
                }
            }

            return arr.ToArray();
        }
        #endregion
        #region drop of components
        #region IToolboxService -- create one tool on the UI Panel

        public void CreateTool(ToolboxItem tool)
        {
            // Without a location, neither Location nor Size is given, so AddElement-style defaults
            // decide placement.
            CreateToolCore(tool, 0, 0, 0, 0, false, false);
        }

        public void CreateTool(ToolboxItem tool, Point location)
        {
            CreateToolCore(tool, location.X, location.Y, 0, 0, true, false);
        }

        public void CreateTool(ToolboxItem tool, Rectangle bounds)
        {
            // Width and height are passed as a size, but CreateToolCore drops the size when either
            // of them is zero.
            CreateToolCore(tool, bounds.X, bounds.Y, bounds.Width, bounds.Height, true, true);
        }

        /// <summary>
        /// A transaction is opened, the localisation mode is checked, default values are built and
        /// the toolbox item creates the components. The item is then marked used, the transaction
        /// committed and the cursor restored, and the new components are selected. The return value
        /// is null only when the transaction checkout is cancelled; otherwise it is an array,
        /// possibly empty.
        /// </summary>
        protected virtual IComponent[] CreateToolCore(ToolboxItem tool, int x, int y, int width, int height, bool hasLocation, bool hasSize)
        {
            IComponent[] comps = null;
            ISelectionService selectionService = (ISelectionService)GetService(typeof(ISelectionService));
            DesignerTransaction t = null;
            // The current cursor is saved here and restored in the outer finally, even on early
            // returns.
            Cursor c = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;

            try
            {
                try
                {
                    if (DesignerHost != null)
                    {
                        // Everything created for one tool belongs to one transaction, committed in
                        // the outer finally.
                        t = DesignerHost.CreateTransaction(string.Format("UIPanelDesignerBatchCreateTool: {0}", tool.ToString()));
                    }
                }
                catch (CheckoutException cox)
                {
                    // A cancelled checkout ends the call before anything is created; any other
                    // checkout failure is thrown again.
                    if (cox == CheckoutException.Canceled)
                        return comps;
                    throw cox;
                }
                try
                {
                    try
                    {
                        // The root is treated as localizing when its Language property is a
                        // CultureInfo other than the invariant culture. Then no component is
                        // added, but the finally blocks still run.
                        if (DesignerHost != null && CurrentlyLocalizing(DesignerHost.RootComponent))
                        {
                            // See VSWhidbey bug 233930
                            IUIService uiSvc = (IUIService) GetService(typeof(IUIService));
                            if (uiSvc != null)
                            {
                                uiSvc.ShowMessage("Components cannot be added in localization mode. Select (Default) in the Language property to return to the default form and add components.");
                            }
                            return new IComponent[0];
                        }
                        // Parent is always set. For bounds (10, 20, 0, 30), Location becomes
                        // (10,20) and Size is left out because the width is zero.
                        Hashtable defaultValues = new Hashtable(3);
                        defaultValues["Parent"] = Component;
                        if (hasLocation)
                        {
                            defaultValues["Location"] = new Point(x, y);
                        }
                        if (hasSize && width != 0 && height != 0)
                        {
                            defaultValues["Size"] = new Size(width, height);
                        }
                        comps = tool.CreateComponents(DesignerHost, defaultValues);
                    }
                    catch (CheckoutException coex)
                    {
                        // A cancelled checkout during creation yields an empty result; other
                        // checkout errors propagate.
                        if (coex == CheckoutException.Canceled)
                            comps = new IComponent[0];
                        else
                            throw;
                    }
                    catch (System.ArgumentException ex)
                    {
                        // Argument errors are shown to the user. comps stays null and is replaced
                        // by an empty array below.
                        IUIService uiSvc = (IUIService)GetService(typeof(IUIService));
                        if (uiSvc != null)
                            uiSvc.ShowError(ex);
                    }
                    catch (Exception ex)
                    {
                        IUIService uiSvc = (IUIService)GetService(typeof(IUIService));
                        // The detail text is the inner exception's text if there is one, else the
                        // whole exception text. For an InvalidOperationException only its Message
                        // is used. Without a UI service the exception is thrown again.
                        string exceptionInfo = string.Empty;
                        if (ex.InnerException != null)
                            exceptionInfo = ex.InnerException.ToString();
                        if (string.IsNullOrEmpty(exceptionInfo))
                            exceptionInfo = ex.ToString();

                        if (ex is InvalidOperationException)
                            exceptionInfo = ex.Message;

                        if (uiSvc == null)
                            throw;
                        uiSvc.ShowError(ex, string.Format("Failed to create component '{0}'. The error message follows:\n '{1}'", tool.DisplayName, exceptionInfo));
                    }


                    if (comps == null)
                    {
                        comps = new IComponent[0];
                    }
                }
                finally
                {
                     // The toolbox is told the item was used only if it is still the selected
                     // item, whether or not creation succeeded.
                     if (ToolboxService != null && tool.Equals(ToolboxService.GetSelectedToolboxItem(DesignerHost)))
                     {
                         ToolboxService.SelectedToolboxItemUsed();
                     }
                }
            }
            finally
            {
                if (t != null)
                {
                    t.Commit();
                }

                Cursor.Current = c;
            }

            // Components that are not design-time visible are dropped from the new selection
            // unless they have a UIElementDesigner. This keeps elements selectable after
            // AddElement hides them.
            if (selectionService != null && comps.Length > 0)
            {
                if (DesignerHost != null)
                    DesignerHost.Activate();
                
                ArrayList selComps = new ArrayList(comps);
                for (int i = 0; i < comps.Length; i++)
                {
                    if (!TypeDescriptor.GetAttributes(comps[i]).Contains(DesignTimeVisibleAttribute.Yes))
                    {
                        if (DesignerHost == null || !(DesignerHost.GetDesigner(comps[i]) is UIElementDesigner))
                            selComps.Remove(comps[i]);
                    }
                }
                
                selectionService.SetSelectedComponents(selComps.ToArray(), SelectionTypes.Replace);
            }

            return comps;
        }
        #endregion

        #region dragging components around

        private void DropComponents(IComponent[] components, Point location)
        {
            // A missing designer host or an empty or null array does nothing.
            if (DesignerHost == null || components == null || components.Length <= 0)
                return;

            ISelectionService selectionService = (ISelectionService)GetService(typeof(ISelectionService));
            DesignerTransaction t = null;
            Cursor c = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                try
                {
                    if (DesignerHost != null)
                    {
                        t = DesignerHost.CreateTransaction(string.Format("UIPanelDesignerDropComponents: {0}", components.Length));
                    }

                    // The designer host is activated inside the try, after the transaction is
                    // created.
                    DesignerHost.Activate();

                    for (int i = 0; i < components.Length; i++)
                    {
                        IComponent comp = components[i];
                        if (comp == null)
                            continue;

                        // Components without a UIElementDesigner are not moved but are still
                        // passed to the selection below.
                        UIElementDesigner designer = DesignerHost.GetDesigner(comp) as UIElementDesigner;
                        if (designer != null)
                        {
                            // A null parent element means the component is not in a parent
                            // element, so there is nothing to remove it from.
                            IComponent currentParent = designer.ParentElement;
                            // remove the designer's parentElement
                            if (currentParent != null)
                            {
                                // else its in the page
                                UIPanelDesigner parentDesigner = DesignerHost.GetDesigner(currentParent) as UIPanelDesigner;
                                if (parentDesigner != null)
                                    parentDesigner.RemoveElement(comp);
                            }

                            // Add into the components collection
                            Hashtable propValues = new Hashtable();
                            // Every dropped component gets the same Location, the drop point.
                            propValues["Location"] = location;
                            AddElement(comp, propValues);
                        }
                    }

                    selectionService.SetSelectedComponents(components, SelectionTypes.Replace);
                }
                catch (CheckoutException coex)
                {
                    // A cancelled checkout stops the loop; components moved before it stay moved
                    // when the finally commits the transaction.
                    if (coex == CheckoutException.Canceled)
                        return;
                    else
                        throw;
                }
            }
            finally
            {
                if (t != null)
                {
                    t.Commit();
                }
                Cursor.Current = c;
            }
        }
        #endregion drop of components

        #region DragAndDrop support
        /// <summary>
        /// Start a drag
        /// </summary>
        protected internal virtual void OnDragEnter(DragEventArgs de)
        {
            // The effect is None when the data holds nothing usable, when the panel is inherited
            // read-only, or when the toolbox item would create a Control. Otherwise it is Move if
            // the source allows it, else Copy. Toolbox data is checked first, so dragged
            // components are read only when the data is not a toolbox item.
            IDesignerHost host = (IDesignerHost)this.GetService(typeof(IDesignerHost));
            if (host == null || de == null || de.Data == null)
            {
                de.Effect = DragDropEffects.None;
                return;
            }

            if (ToolboxService != null && ToolboxService.IsToolboxItem(de.Data))
            {
                m_dragToolboxItem = ToolboxService.DeserializeToolboxItem(de.Data, host);
            }
            else
            {
                m_dragComponents = DragDropService.GetDragComponents(de.Data, this);
            }

            if (m_dragToolboxItem == null && m_dragComponents == null)
            {
                de.Effect = DragDropEffects.None;
            }
            else if ((de.AllowedEffect & DragDropEffects.Move) != 0)
            {
                de.Effect = DragDropEffects.Move;
            }
            else
            {
                de.Effect = DragDropEffects.Copy;
            }

            if (InheritanceAttribute == InheritanceAttribute.InheritedReadOnly)
            {
                de.Effect = DragDropEffects.None;
            }

            if (m_dragToolboxItem != null && DesignerHost != null && typeof(Control).IsAssignableFrom(m_dragToolboxItem.GetType(DesignerHost)))
            {
                de.Effect = DragDropEffects.None;
            }

            // If we can drop, select ourselves
            if (de.Effect != DragDropEffects.None)
            {
                // When the drop is possible, the panel itself is selected if it has a parent
                // element or the container is a nested site; otherwise ElementContainer is
                // selected.
                ISelectionService selSvc = (ISelectionService)GetService(typeof(ISelectionService));
                if (selSvc != null)
                    if (ParentElement != null || Utils.IsNestedSite(ElementContainer))
                    selSvc.SetSelectedComponents(new object[] { Component }, SelectionTypes.Replace);
                else selSvc.SetSelectedComponents(new object[] { ElementContainer }, SelectionTypes.Replace);
            }
        }

        protected internal virtual void OnDragOver(DragEventArgs de)
        {
            // Unlike OnDragEnter, any droppable data gets Copy here, never Move.
            if (InheritanceAttribute != InheritanceAttribute.InheritedReadOnly)
            {
                if (m_dragToolboxItem != null || m_dragComponents != null)
                {
                    de.Effect = DragDropEffects.Copy;
                }
                else
                {
                    de.Effect = DragDropEffects.None;
                }
            }
            else
            {
                de.Effect = DragDropEffects.None;
            }

            // Control-producing toolbox items are refused again on every move.
            if (m_dragToolboxItem != null && DesignerHost != null && typeof(Control).IsAssignableFrom(m_dragToolboxItem.GetType(DesignerHost)))
            {
                de.Effect = DragDropEffects.None;
            }
        }

        protected internal virtual void OnDragLeave(EventArgs e)
        {
            // Leaving the panel discards the drag data, so a later drop elsewhere is not handled
            // here.
            m_dragToolboxItem = null;
            m_dragComponents = null;
        }

        protected internal virtual void OnDragDrop(DragEventArgs de)
        {
            if (InheritanceAttribute != InheritanceAttribute.InheritedReadOnly)
            {
                if (m_dragToolboxItem != null || m_dragComponents != null)
                {
                    if (DesignerHost != null)
                    {
                        DesignerHost.Activate();
                    }

                    try
                    {
                        // The screen drop point is converted to ElementContainer client
                        // coordinates, then to content coordinates to account for scrolling, and
                        // for a template into template coordinates.
                        Point pt = ElementContainer.PointToClient(new Point(de.X, de.Y));
                        // We have to apply again the scroll offset
                        pt = ContentFromContainer(pt);

                        // if this is a template, compensate for the fact that the panel is not part of the visual tree
                        if (IsTemplate)
                        {
                            pt = ConvertTemplateBounds(new Rectangle(pt, Size.Empty), ConvertTemplateBoundsType.FromParentToTemplate).Location;
                        }

                        // A toolbox item takes precedence over dragged components.
                        if (m_dragToolboxItem != null)
                        {
                            CreateTool(m_dragToolboxItem, pt);
                        }
                        else if (m_dragComponents != null)
                        {
                            DropComponents(m_dragComponents, pt);
                        }
                    }
                    catch (Exception ex)
                    {
                        DisplayError(ex);
                    }
                }
            }
            // The drag data is cleared after every drop, including refused drops on read-only
            // panels.
            m_dragToolboxItem = null;
            m_dragComponents = null;
        }

        /// <summary>
        /// Does nothing here; overrides may react to a finished drag.
        /// </summary>
        protected internal virtual void OnDragComplete(DragEventArgs de)
        {
        }

        /// <summary>
        /// Does nothing here, leaving drag feedback to the default behaviour.
        /// </summary>
        protected internal virtual void OnGiveFeedback(GiveFeedbackEventArgs e)
        {
        }
        #endregion drops

        #region helper

        /// <summary>
        /// Sizes are tried in order: the current Size value, its DefaultValue attribute, a
        /// non-public instance DefaultSize property, then DefaultElementSize. The first with
        /// positive width and height wins. For example, a Size of 0x0 with a default of 75x23 gives
        /// 75x23.
        /// </summary>
        private Size GetDefaultSize (IComponent component)
        {
            Size s = Size.Empty;
            if (component != null)
            {
                DefaultValueAttribute dAttr = null;

                PropertyDescriptor prop = TypeDescriptor.GetProperties(component)["Size"];
                if (prop != null)
                {
                    s = (Size) prop.GetValue(component);

                    if (s.Width > 0 && s.Height > 0)
                        return s;

                    dAttr = (DefaultValueAttribute) prop.Attributes[typeof(DefaultValueAttribute)];
                    if (dAttr != null)
                    {
                        s = (Size) dAttr.Value;
                        if (s.Width > 0 && s.Height > 0)
                            return s;
                    }
                }

                Type cType = component.GetType();
                PropertyInfo pInfo = cType.GetProperty("DefaultSize", BindingFlags.Instance | BindingFlags.NonPublic);
                if (pInfo != null)
                {
                    s = (Size)pInfo.GetValue(component, null);
                    if (s.Width > 0 && s.Height > 0)
                        return s;
                }
            }
            return DefaultElementSize;
        }

        private bool CurrentlyLocalizing (IComponent rootComponent)
        {
            if (rootComponent != null)
            {
                // Verify we are not localizing
                PropertyDescriptor languageProp = TypeDescriptor.GetProperties(rootComponent)["Language"];
                // Localizing is reported only when the root has a CultureInfo-typed Language
                // property whose value is not the invariant culture.
                if (languageProp != null && languageProp.PropertyType == typeof(System.Globalization.CultureInfo))
                {
                    System.Globalization.CultureInfo language = (System.Globalization.CultureInfo)languageProp.GetValue(rootComponent);
                    if (!language.Equals(System.Globalization.CultureInfo.InvariantCulture))
                    {
                        return true;
                    }
                }
            }
            return false;
        }
        #endregion helper

        #endregion drop of components
        
        #region drop checks

        /// <summary>
        /// The Children collection's public properties are scanned for an indexer named Item whose
        /// type accepts the component's type. For example, an indexer typed as a base element type
        /// accepts any derived element. A null component, a missing Children property or a null
        /// value all give false.
        /// </summary>
        internal bool CanDropComponent(IComponent component)
        {
            if (component == null)
                return false;

            PropertyDescriptor prop = TypeDescriptor.GetProperties(this.Component)["Children"];
            if (prop == null)
                return false;

            object children = prop.GetValue(this.Component);
            if (children == null)
                return false;

            PropertyInfo[] list = children.GetType().GetProperties();
            foreach (PropertyInfo info in list)
            {
                if (info.Name == "Item" && info.PropertyType.IsAssignableFrom(component.GetType()))
                {
                    return true;
                }
            }

            return false;
        }

        #endregion drop checks

    }
    #endregion
}
