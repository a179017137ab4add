/*
 * Provides design-time support for a component that wraps an inner panel, which it reaches by
 * reflection through the UIControl, Panel and PanelType properties. Initialize checks a license
 * and registers shared services on the root component's site: drag-drop, the binding value UI and
 * the command set. It also exposes the inner panel as a nested component named "Panel". GetGlyphs
 * walks the panel's element tree to collect adorner glyphs, adds scrollbar glyphs for the primary
 * selection when content overflows, and invalidates only the area whose selection glyphs changed.
 * Mouse drags draw a dashed band and, on release, either create the chosen toolbox item inside the
 * panel or select the children under the band.
 */
namespace Renvaren.UIElements.Controls.Design
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;
	using System.Windows.Forms.Design.Behavior;
	using System.Drawing.Design;


	using Renvaren.UIElements.Design;
	using Renvaren.UIElements.Design.Behavior;
	using Renvaren.UIElements.Design.Binding;
	using Renvaren.UIElements.Design.Theme;

	/// <summary>
	/// Designer for the UIElementControl class.
	/// </summary>
	[LicenseProvider("Renvaren.License.RenvarenLicenseProvider, Renvaren.License, Version=1.0.0.0, Culture=neutral, PublicKeyToken=7444f602060105f9")]
	public class UIElementPanelControlDesigner : ParentControlDesigner
	{
		#region fields

		/// <summary>
		/// Shared command set, found in or added to the root site's services when loading
		/// completes, and disposed in Dispose.
		/// </summary>
		private UIElementCommandSet	m_commandSet;

		/// <summary>
		/// Shared handler held through the root service container; the Release in Dispose pairs
		/// with the creation or AddRef in Initialize.
		/// </summary>
		private DesignBindingValueUIHandler m_designBindingValueUIHandler;

		private IDesignerHost m_designerHost;
		private IToolboxService m_toolboxService;
		private ISelectionService m_selectionService;
		private IMenuCommandService m_menuService;
		/// <summary>
		/// Built once, on the first property filter pass, and reused for every later pass.
		/// </summary>
		private DesignStyle m_componentStyle;
		/// <summary>
		/// Created on first use by PaddingPen from the control's back colour; disposed in Dispose.
		/// </summary>
		private Pen m_paddingPen;


		private ScrollbarBehavior m_scrollbarBehavior;
		private ScrollbarGlyph m_vScrollbarGlyph;
		private ScrollbarGlyph m_hScrollbarGlyph;

		/// <summary>
		/// Union of the bounds of the selected elements' glyphs from the last GetGlyphs pass, so
		/// that only the changed area is invalidated.
		/// </summary>
		private Rectangle m_lastGlyphsRectangle = Rectangle.Empty;
		/// <summary>
		/// Primary selection seen by the last GetGlyphs pass; a change forces invalidation even
		/// when the glyph bounds are equal.
		/// </summary>
		private object m_lastPrimarySelection;
		/// <summary>
		/// Adorner window graphics, fetched on the first drag move and disposed when the drag ends.
		/// </summary>
		private Graphics m_adornerWindowGraphics;
		/// <summary>
		/// InvalidPoint marks that no drag is in progress; OnMouseDragMove ignores moves until
		/// OnMouseDragBegin stores a real start.
		/// </summary>
		private Point m_mouseDragStart = InvalidPoint;
		/// <summary>
		/// Rubber-band rectangle in screen coordinates, kept with a non-negative width and height.
		/// </summary>
		private Rectangle m_mouseDragRect = Rectangle.Empty;
		/// <summary>
		/// Toolbox item selected when the drag began; if set when the drag ends, the item is
		/// created in the band instead of a selection being made.
		/// </summary>
		private ToolboxItem m_mouseDragTool;

		#endregion


		/// <summary>Creates a new designer.</summary>
		public UIElementPanelControlDesigner()
	    {
	    }

		#region methods

		/// <summary>
		/// The pen and the shared binding handler are released only when disposing, while the
		/// command set is disposed on either path.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (m_paddingPen != null)
				{
					m_paddingPen.Dispose();
				}

				if (m_designBindingValueUIHandler != null)
					m_designBindingValueUIHandler.Release(DesignerHost);
			}

			m_paddingPen = null;
			m_designBindingValueUIHandler = null;
			if (m_commandSet != null)
				m_commandSet.Dispose();
			m_commandSet = null;
			base.Dispose (disposing);
		}

		public override void Initialize(IComponent component)
		{
			base.Initialize (component);

			License license = null;
			try
			{
				// An ArgumentException during validation is treated like a missing license, so
				// both cases reach the LicenseException below and stop initialization.
				license = LicenseManager.Validate(typeof(UIElementPanelControlDesigner), this.Component);
			}
			catch (ArgumentException)
			{
				license = null;
			}

			if (license == null)
			{
				throw new LicenseException(this.Component.GetType(), this.Component, this.Component.GetType().Name + ": License provider not found. Please reinstall Renvaren MobileForms Toolkit.");
			}

			if (Component != null)
			{
				// Marks the wrapped UIControl as not visible at design time, so it does not appear
				// as a separate component.
				TypeDescriptor.AddAttributes(UIControl, new Attribute[] {new DesignTimeVisibleAttribute(false)});
			}

			if (DesignerHost != null && DesignerHost.RootComponent != null)
			{
				// Shared services go on the root component's site so that every designer in the
				// same document gets the same instance from GetService.
				IServiceContainer sc = DesignerHost.RootComponent.Site as IServiceContainer;
				if (sc != null)
				{
					// Only the first designer registers a DragDropService; passing true promotes
					// it to parent service containers.
					if (GetService(typeof(DragDropService)) == null)
						sc.AddService(typeof(DragDropService), new DragDropService(sc), true);
				}

				IPropertyValueUIService uis = GetService(typeof(IPropertyValueUIService)) as IPropertyValueUIService;
				if (uis != null)
				{
					// The first designer creates the binding handler; each later one reuses it and
					// calls AddRef, which matches the Release in Dispose.
					m_designBindingValueUIHandler = GetService(typeof(DesignBindingValueUIHandler)) as DesignBindingValueUIHandler;
					if (m_designBindingValueUIHandler == null)
					{
						m_designBindingValueUIHandler = new DesignBindingValueUIHandler(uis);
						sc.AddService(typeof(DesignBindingValueUIHandler), m_designBindingValueUIHandler, true);
					}
					else
						m_designBindingValueUIHandler.AddRef();
				}

				// Creating the command set waits until loading finishes; InitializeNewComponent
				// calls the handler directly for components added after load.
				DesignerHost.LoadComplete += new EventHandler(DesignerHostLoadComplete);
			}

			// Registers the inner panel as a nested component so it gets its own designer and can
			// be edited; skipped when this component is itself nested.
			if (this.Component != null && Panel != null && !Utils.IsNestedSite(this.Component))
				EnableDesignMode(Panel, "Panel");
		}

		public override void InitializeNewComponent(IDictionary defaultValues)
		{
			base.InitializeNewComponent(defaultValues);
			// A new component is created after the host has loaded, so LoadComplete will not fire;
			// calling the handler here creates or AddRefs the command set at once.
			DesignerHostLoadComplete(DesignerHost, EventArgs.Empty);
		}

		private void DesignerHostLoadComplete(object sender, EventArgs e)
		{
			// Senders that are not an IDesignerHost are ignored; otherwise the handler
			// unsubscribes itself first, so it acts at most once per subscription.
			if (sender is IDesignerHost)
			{
				IDesignerHost host = sender as IDesignerHost;
				host.LoadComplete -= new EventHandler(DesignerHostLoadComplete);

				IServiceContainer sc = host.RootComponent.Site as IServiceContainer;
				if (sc != null)
				{
					// Same create-or-AddRef pattern as the binding handler in Initialize.
					m_commandSet = GetService(typeof(UIElementCommandSet)) as UIElementCommandSet;
					if (m_commandSet == null)
					{
						ISite site = DesignerHost.RootComponent.Site;

						if (site != null)
						{
							m_commandSet = new UIElementCommandSet(site);
							sc.AddService(typeof(UIElementCommandSet), m_commandSet, true);
						}
					}
					else
						m_commandSet.AddRef();
				}
			}
		}

		/// <summary>
		/// Returns false only when no INestedContainer service exists; otherwise it returns true,
		/// whether the child was already present or has just been added. Null arguments throw.
		/// </summary>
		protected bool EnableDesignMode(IComponent child, string name)
		{
			if (child == null)
				throw new ArgumentNullException("child");
			if (name == null)
				throw new ArgumentNullException("name");

			INestedContainer container = GetService(typeof(INestedContainer)) as INestedContainer;
			if (container == null)
				return false;
			// Scanning with Equals keeps the same child from being added twice, for example when
			// PanelType registers a panel again.
			for (int i = 0; i < container.Components.Count; i++)
			{
				if (container.Components[i].Equals(child))
					return true;
			}
			container.Add(child, name);
			return true;
		}



		protected override void PreFilterProperties(IDictionary properties)
		{
			// The style is built before the base filters run and is cached from this first call.
			// PanelType is then swapped for a descriptor declared on this designer, so edits go
			// through the PanelType property below, which rebuilds the panel.
			GetComponentStyle(Component, properties);
			base.PreFilterProperties(properties);

			PropertyDescriptor pd = properties["PanelType"] as PropertyDescriptor;
			if (pd != null)
			{
				// Copying the original attributes keeps the metadata of the replaced property.
				Attribute[] atts = new Attribute[pd.Attributes.Count];
				pd.Attributes.CopyTo(atts, 0);
				properties["PanelType"] = TypeDescriptor.CreateProperty(typeof(UIElementPanelControlDesigner), "PanelType", typeof(PanelType), atts);
			}
		}

		protected override void PostFilterProperties(IDictionary properties)
		{
			// The keys are copied first because the loop replaces entries in properties, and an
			// IDictionary cannot be changed while it is being enumerated.
			object[] propertyNames = new object[properties.Count];
			properties.Keys.CopyTo(propertyNames, 0);
			DesignStyle style = GetComponentStyle(Component, properties);
			foreach (object propertyName in propertyNames)
			{
				PropertyDescriptor td = properties[propertyName] as PropertyDescriptor;
				string name = Convert.ToString(propertyName);
				if (td != null)
				{
					// When the style holds a value for this property name, that value becomes the
					// reported DefaultValue of a wrapping StyledPropertyDescriptor; properties
					// without a style value keep their descriptor.
					object o = style[name];
					if (o != null)
					{
						DefaultValueAttribute da = new DefaultValueAttribute(o);
						properties[propertyName] = new StyledPropertyDescriptor(td, DesignerHost, new Attribute[] {da});
					}
				}
			}
			base.PostFilterProperties(properties);
		}

		protected override void OnSetCursor()
		{
			Cursor current = Cursor.Current;

			if (m_toolboxService == null)
			{
				m_toolboxService = (IToolboxService) GetService(typeof(IToolboxService));
			}

			try
			{
				// The toolbox sets the cursor while a tool is selected; otherwise the default
				// cursor is used, as it also is for read-only inherited components and when the
				// toolbox throws.
				if ((m_toolboxService == null || !m_toolboxService.SetCursor()) || this.InheritanceAttribute.Equals(InheritanceAttribute.InheritedReadOnly))
				{
					Cursor.Current = Cursors.Default;
				}
			}
			catch
			{
				Cursor.Current = Cursors.Default;
			}
		}


		public override ICollection AssociatedComponents
		{
			get
			{
				// When the panel has a UIPanelDesigner, the panel's associated components are
				// reported as this component's; otherwise the base list is used.
				Component c = Panel;
				if (c != null)
				{
					UIPanelDesigner d = DesignerHost.GetDesigner(c) as UIPanelDesigner;
					if (d != null)
						return d.AssociatedComponents;
				}
				return base.AssociatedComponents;
			}
		}

		public override SelectionRules SelectionRules
		{
			get
			{
				// When the component's AutoSize property is true, every resize rule is cleared and
				// the other rules, such as moving, are kept.
				SelectionRules selectionRules = base.SelectionRules;
				if (Component != null)
				{
					PropertyDescriptor pdAutoSize = TypeDescriptor.GetProperties(this.Component)["AutoSize"];
					if (pdAutoSize != null)
					{
						// The cast assumes that AutoSize is a Boolean property.
						Boolean autoSize = (Boolean) pdAutoSize.GetValue(this.Component);
						if (autoSize)
						{
							selectionRules &= ~SelectionRules.AllSizeable;
						}
					}
				}
				return selectionRules;
			}
		}


		/// <summary>The UIControl managed by this designer.</summary>
		public Component UIControl
		{
			get
			{
				// The value is read by reflection; the result is null when the value is not a
				// Component.
				Component control = ReflectionHelper.GetProperty(this.Component, "UIControl") as Component;
				return control;
			}
		}

		/// <summary>The Panel managed by this designer.</summary>
		public Component Panel
		{
			get
			{
				Component panel = ReflectionHelper.GetProperty(this.Component, "Panel") as Component;
				return panel;
			}
		}

		/// <summary>Gets or sets the type of panel to switch between the different panel layout options.</summary>
		[DefaultValue (PanelType.Canvas)]
		public PanelType PanelType
		{
			get
			{
				if (Component != null)
				{
					return (PanelType) ReflectionHelper.GetProperty(this.Component, "PanelType");
				}
				// Canvas is returned when there is no component, which matches the declared
				// DefaultValue.
				return PanelType.Canvas;
			}
			set
			{
				// Setting the current value does nothing; otherwise the component builds a new
				// panel and the old one is destroyed through the designer host.
				if (this.PanelType != value && this.Component != null)
				{
					// A design-time license context is installed and locked while the new panel is
					// built; the finally block unlocks it and restores the previous context, even
					// if the swap throws.
					object lockKey = new object();
					LicenseContext previousContext = LicenseManager.CurrentContext;

					LicenseManager.CurrentContext = new DesigntimeLicenseContext();

					LicenseManager.LockContext(lockKey);
					try
					{
						// The old panel is captured before the set, because Panel returns the new
						// panel afterwards.
						Component old = Panel;
						ReflectionHelper.SetProperty(this.Component, "PanelType", value);
						if (old != null)
						{
							DesignerHost.DestroyComponent(old);
						}

						if (Panel != null)
						{
							// The new panel gets the same treatment as in Initialize: it is hidden
							// at design time and registered as the nested "Panel".
							TypeDescriptor.AddAttributes(Panel, new Attribute[] {new DesignTimeVisibleAttribute(false)});
							EnableDesignMode(Panel, "Panel");
						}
					}
					finally
					{
						LicenseManager.UnlockContext(lockKey);
						LicenseManager.CurrentContext = previousContext;
					}
				}
			}
		}

		protected virtual Pen PaddingPen
		{
			get
			{
				// Dark backs (brightness under 0.5) get a very light dotted pen, and light backs a
				// very dark one. The pen is cached, so later BackColor changes do not alter it.
				if (m_paddingPen == null)
				{
					Color penColor;
					if (Control.BackColor.GetBrightness() < 0.5)
						penColor = ControlPaint.LightLight(Control.BackColor);
					else
						penColor = ControlPaint.DarkDark(Control.BackColor);
					m_paddingPen = new Pen(penColor);
					m_paddingPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
				}
				return m_paddingPen;
			}
		}


		#region services

		protected IDesignerHost DesignerHost
		{
			get
			{
				// Each service property looks its service up on first use and caches it; a null
				// result is looked up again on the next access.
				if (m_designerHost == null)
				{
					m_designerHost = GetService(typeof(IDesignerHost)) as IDesignerHost;
				}
				return m_designerHost;
			}
		}

		protected ISelectionService SelectionService
		{
			get
			{
				if (m_selectionService == null)
				{
					m_selectionService = GetService(typeof(ISelectionService)) as ISelectionService;
				}
				return m_selectionService;
			}
		}


		protected IMenuCommandService MenuService
		{
			get
			{
				if (m_menuService == null)
				{
					m_menuService = GetService(typeof(IMenuCommandService)) as IMenuCommandService;
				}
				return m_menuService;
			}
		}

	

		#endregion

		protected override ControlBodyGlyph GetControlGlyph(GlyphSelectionType selectionType)
		{
			return base.GetControlGlyph (selectionType);
		}



		public override GlyphCollection GetGlyphs(GlyphSelectionType selectionType)
		{
			// Base glyphs come first. The element tree is then walked twice, first adding each
			// element designer's own glyphs and then each element's body glyph, so body glyphs
			// follow all the others.
			ArrayList selectedComponents = new ArrayList(SelectionService.GetSelectedComponents());
			object primarySelection = SelectionService.PrimarySelection;

			GlyphCollection glyphs = base.GetGlyphs(selectionType);

			// m_lastGlyphsRectangle is cleared here and rebuilt by AddElementGlyphs during the
			// walks; the old value is kept so that both the old and the new areas are repainted.
			Rectangle lastRect = m_lastGlyphsRectangle;
			m_lastGlyphsRectangle = Rectangle.Empty;

			AddAllElementsGlyphs(glyphs, this.Panel, selectedComponents, primarySelection, false);
			AddAllElementsGlyphs(glyphs, this.Panel, selectedComponents, primarySelection, true);

			// Scrollbars appear only for the primary selection, and each one only when the panel's
			// document size is larger than its content size in that direction.
			if (selectionType == GlyphSelectionType.SelectedPrimary)
			{
				UIPanelDesigner pd = DesignerHost.GetDesigner(Panel) as UIPanelDesigner;
				if (pd != null)
				{

					Rectangle dr = this.BehaviorService.ControlRectInAdornerWindow(Control);

							Size contentSize = pd.DocumentSize;
							Size realSize = pd.ContentSize;
							Point scrollPos = pd.ScrollPosition;

					if (contentSize.Height - realSize.Height > 0)
					{
						if (VScrollbarGlyph != null)
						{
							VScrollbarGlyph.SetBounds(dr);
							VScrollbarGlyph.Minimum = 0;
							// Maximum is the overflow plus LargeChange. For example, a document
							// height of 500, a content height of 300 and a LargeChange of 10 give
							// a Maximum of 210.
							VScrollbarGlyph.Maximum = (contentSize.Height - realSize.Height) + VScrollbarGlyph.LargeChange;
							VScrollbarGlyph.SetValue(scrollPos.Y);

							// Inserting at index 0 puts the scrollbars ahead of every element
							// glyph in the collection.
							glyphs.Insert(0, VScrollbarGlyph);
						}
					}

					if (contentSize.Width - realSize.Width > 0)
					{
						if (HScrollbarGlyph != null)
						{
							HScrollbarGlyph.SetBounds(dr);
							HScrollbarGlyph.Minimum = 0;
							HScrollbarGlyph.Maximum = (contentSize.Width - realSize.Width) + HScrollbarGlyph.LargeChange;
							HScrollbarGlyph.SetValue(scrollPos.X);

							glyphs.Insert(0, HScrollbarGlyph);
						}
					}

				}
			}

			// Repaints the union of the old and new selection areas only when the primary
			// selection or the bounds changed. Widening by one pixel covers the right and bottom
			// edges: old {10,10,50,20} with empty new bounds invalidates {10,10,51,21}.
			Rectangle updateRect = UnionUpdateRectangle(lastRect, m_lastGlyphsRectangle);
			if (!updateRect.IsEmpty)
			{
				if (m_lastPrimarySelection != primarySelection || lastRect != m_lastGlyphsRectangle)
				{
					updateRect.Width += 1;
					updateRect.Height += 1;
					BehaviorService.Invalidate(updateRect);
				}
			}
			m_lastPrimarySelection = primarySelection;

			return glyphs;
		}

		/// <summary>
		/// Depth-first, children before parent, so a parent's glyphs follow its children's.
		/// Children come from a UIElementDesigner's AssociatedComponents, or else from a "Children"
		/// property.
		/// </summary>
		private void AddAllElementsGlyphs(GlyphCollection glyphs, Component parent, ArrayList selectedComponents, object primarySelection, bool isBody)
		{
			ICollection components = null;
			UIElementDesigner d = DesignerHost.GetDesigner(parent) as UIElementDesigner;
			if (d != null)
			{
				components = d.AssociatedComponents;
			}
			else
			{
				PropertyDescriptor pd = TypeDescriptor.GetProperties(parent)["Children"];
				if (pd != null)
				{
					components = pd.GetValue(parent) as ICollection;
				}
			}

			if (components != null)
			{
				foreach (object o in components)
				{
					Component childComponent = o as Component;
					if (childComponent != null)
					{
						AddAllElementsGlyphs(glyphs, childComponent, selectedComponents, primarySelection, isBody);
					}
				}
			}

			// The top panel itself gets no glyphs unless this component sits in a nested site; its
			// descendants are still handled.
			if (!Utils.IsNestedSite(this.Component) && parent == this.Panel)
				return;

			// An element is primary when it equals primarySelection, selected when it is only in
			// the list, and otherwise not selected.
			GlyphSelectionType gst = GlyphSelectionType.NotSelected;
			if (selectedComponents.Contains(parent))
			{
				if (parent.Equals(primarySelection))
					gst = GlyphSelectionType.SelectedPrimary;
				else
					gst = GlyphSelectionType.Selected;
			}

			AddElementGlyphs(glyphs, parent, gst, isBody);

		}

		private void AddElementGlyphs(GlyphCollection glyphs, Component c, GlyphSelectionType selType, bool isBody)
		{
			// Elements without a UIElementDesigner, or whose designer reports them as not visible,
			// add nothing. The bounds of selected glyphs are merged into m_lastGlyphsRectangle.
			UIElementDesigner d = DesignerHost.GetDesigner(c) as UIElementDesigner;

			if (d != null && d.ComponentVisible)
			{
				if (isBody)
				{
					ElementBodyGlyph g = d.GetElementGlyph(selType);
					glyphs.Add(g);

					if (selType == GlyphSelectionType.SelectedPrimary || selType == GlyphSelectionType.Selected)
						m_lastGlyphsRectangle = UnionUpdateRectangle(m_lastGlyphsRectangle, g.Bounds);
				}
				else
				{
					GlyphCollection g = d.GetGlyphs(selType);
					glyphs.AddRange(g);

					if (selType == GlyphSelectionType.SelectedPrimary || selType == GlyphSelectionType.Selected)
					{
						foreach (Glyph g2 in g)
							m_lastGlyphsRectangle = UnionUpdateRectangle(m_lastGlyphsRectangle, g2.Bounds);
					}
				}
			}
		}

		/// <summary>
		/// Treats an empty rectangle as absent, because Rectangle.Union would stretch to include
		/// it: {0,0,0,0} with {100,100,10,10} would give {0,0,110,110}, whereas here the result is
		/// {100,100,10,10}.
		/// </summary>
		private Rectangle UnionUpdateRectangle(Rectangle a, Rectangle b)
		{
			if (a.IsEmpty)
			{
				return b;
			}
			if (b.IsEmpty)
			{
				return a;
			}
			return Rectangle.Union(a, b);
		}









		protected ScrollbarBehavior ScrollbarBehavior
		{
			get
			{
				if (m_scrollbarBehavior == null)
				{
					// Created once for the component's site and shared by both scrollbar glyphs.
					m_scrollbarBehavior = new ScrollbarBehavior(this.Component.Site);
				}
				return m_scrollbarBehavior;
			}
		}

		protected ScrollbarGlyph HScrollbarGlyph
		{
			get
			{
				// Each glyph is created on first use and subscribes to ScrollBarValueChanged only
				// at that time.
				if (m_hScrollbarGlyph == null)
				{
					m_hScrollbarGlyph = new ScrollbarGlyph(ScrollbarGlyphType.Horizontal, ScrollbarBehavior);
					m_hScrollbarGlyph.ValueChanged += new EventHandler(ScrollBarValueChanged);
				}
				return m_hScrollbarGlyph;
			}
		}

		protected ScrollbarGlyph VScrollbarGlyph
		{
			get
			{
				if (m_vScrollbarGlyph == null)
				{
					m_vScrollbarGlyph = new ScrollbarGlyph(ScrollbarGlyphType.Vertical, ScrollbarBehavior);
					m_vScrollbarGlyph.ValueChanged += new EventHandler(ScrollBarValueChanged);
				}
				return m_vScrollbarGlyph;
			}
		}


		private void ScrollBarValueChanged(object sender, EventArgs e)
		{
			// Sends both scrollbar values to the panel's SetScrollPosition(Point, int) by
			// reflection, with 0 as the second argument.
			ReflectionHelper.InvokeMethod(Panel, "SetScrollPosition", new Type[]{typeof(Point), typeof(int)}, new object[]{new Point(HScrollbarGlyph.Value, VScrollbarGlyph.Value), 0});
		}


		#region drag and drop and control selection

		protected override void OnDragEnter(DragEventArgs de)
		{
			// Each drag handler forwards to the shared DragDropService registered in Initialize,
			// and enter also passes Panel. Nothing happens without that service, and the base
			// handlers are not called.
			DragDropService ddService = GetService(typeof(DragDropService)) as DragDropService;
			if (ddService != null)
				ddService.OnDragEnter(Panel, de);
		}

		protected override void OnDragOver(DragEventArgs de)
		{
			DragDropService ddService = GetService(typeof(DragDropService)) as DragDropService;
			if (ddService != null)
				ddService.OnDragOver(de);
		}

		protected override void OnDragLeave(EventArgs e)
		{
			DragDropService ddService = GetService(typeof(DragDropService)) as DragDropService;
			if (ddService != null)
				ddService.OnDragLeave(e);
		}

		protected override void OnDragDrop(DragEventArgs de)
		{
			DragDropService ddService = GetService(typeof(DragDropService)) as DragDropService;
			if (ddService != null)
				ddService.OnDragDrop(de);
		}

		protected override void OnDragComplete(DragEventArgs de)
		{
			DragDropService ddService = GetService(typeof(DragDropService)) as DragDropService;
			if (ddService != null)
				ddService.OnDragComplete(de);
		}

		protected override void OnGiveFeedback(GiveFeedbackEventArgs e)
		{
			DragDropService ddService = GetService(typeof(DragDropService)) as DragDropService;
			if (ddService != null)
				ddService.OnGiveFeedback(e);
		}

		protected DesignStyle GetComponentStyle(object component, IDictionary properties)
		{
			// Built only on the first call; later calls return the cached style whatever component
			// or properties they pass. PreFilterStyleValues lets a subclass adjust the new style
			// once.
			if (m_componentStyle == null)
			{
				m_componentStyle = new DesignStyle(Component.Site, component, properties);
				PreFilterStyleValues(m_componentStyle);
			}
			return m_componentStyle;
		}

		protected virtual void PreFilterStyleValues(DesignStyle style)
		{
		}

		protected override void OnMouseDragBegin(int x, int y)
		{
			// Read-only inherited components never pick up a toolbox tool, so their drags can only
			// select.
			if (!this.InheritanceAttribute.Equals(InheritanceAttribute.InheritedReadOnly))
			{
				if (m_toolboxService == null)
				{
					m_toolboxService = (IToolboxService) GetService(typeof(IToolboxService));
				}
				if (m_toolboxService != null)
				{
					m_mouseDragTool = m_toolboxService.GetSelectedToolboxItem((IDesignerHost)this.GetService(typeof(IDesignerHost)));
				}
			}
			Control.Capture = true;
			if (SelectionService != null)
			{
				// A nested component selects its container's owner instead of itself; otherwise
				// this component is selected.
				if (this.Component.Site is INestedSite)
				{
					INestedSite ns = (INestedSite)this.Component.Site;
					if (ns != null)
					{
						INestedContainer nc = ns.Container as INestedContainer;
						if (nc != null)
						{
							SelectionService.SetSelectedComponents(new object[] { nc.Owner}, SelectionTypes.Click);
						}
					}
				}
				else
				{
					SelectionService.SetSelectedComponents(new object[] { this.Component}, SelectionTypes.Click);
				}
			}
			m_mouseDragStart = new Point(x, y);
			// The drag starts as a zero-size rectangle at (x, y), which OnMouseDragMove then
			// stretches.
			m_mouseDragRect = new Rectangle(m_mouseDragStart, Size.Empty);
		}

		protected override void OnMouseDragMove(int x, int y)
		{
			if (m_mouseDragStart != InvalidPoint)
			{
				Rectangle lastMouseDragRect = m_mouseDragRect;
				// Drag points are in screen coordinates. A negative size is flipped: a start of
				// (100,100) and a move to (60,130) give X 60, width 40, Y 100, height 30.
				m_mouseDragRect = new Rectangle(m_mouseDragStart.X, m_mouseDragStart.Y, x - m_mouseDragStart.X, y - m_mouseDragStart.Y);
				if (m_adornerWindowGraphics == null)
				{
					m_adornerWindowGraphics = BehaviorService.AdornerWindowGraphics;
				}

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

				if (!m_mouseDragRect.IsEmpty && m_adornerWindowGraphics != null)
				{
					Point screenPoint = BehaviorService.AdornerWindowToScreen();
					// Converts to adorner window coordinates by subtracting the window's screen
					// origin; the region is then cut down to a one-pixel outline.
					Rectangle mdr = new Rectangle(m_mouseDragRect.X - screenPoint.X, m_mouseDragRect.Y - screenPoint.Y, m_mouseDragRect.Width, m_mouseDragRect.Height);
					using (Region r = new Region(mdr))
					{
						r.Exclude(Rectangle.Inflate(mdr, -1, -1));
						// Only the previous outline is invalidated to erase it, and the new dashed
						// frame is drawn over it.
						if (!lastMouseDragRect.IsEmpty)
						{
							lastMouseDragRect.X -= screenPoint.X;
							lastMouseDragRect.Y -= screenPoint.Y;

							using (Region r2 = new Region(lastMouseDragRect))
							{
								r2.Exclude(Rectangle.Inflate(lastMouseDragRect, -1, -1));
								BehaviorService.Invalidate(r2);
							}

						}
						Utils.DrawFrame(m_adornerWindowGraphics, r, FrameStyle.Dashed, this.Control.BackColor);
					}

					if (MenuService != null)
					{
						// The band is reported in the control's client coordinates through the
						// SetStatusRectangle command, when that command exists.
						MenuCommand menuCommand = MenuService.FindCommand(MenuCommands.SetStatusRectangle);
						if (menuCommand != null)
						{
							Rectangle statusRect = this.Control.RectangleToClient(m_mouseDragRect);
							menuCommand.Invoke(statusRect);
						}
					}
				}
			}
		}

		protected override void OnMouseDragEnd(bool cancel)
		{
			Control.Capture = false;
			// Erases the last frame. Every path then resets the drag state and disposes the
			// adorner graphics.
			if (!m_mouseDragRect.IsEmpty && m_adornerWindowGraphics != null)
			{
				Point screenPoint = BehaviorService.AdornerWindowToScreen();
				Rectangle mdr = new Rectangle(m_mouseDragRect.X - screenPoint.X, m_mouseDragRect.Y - screenPoint.Y, m_mouseDragRect.Width, m_mouseDragRect.Height);
				using (Region r = new Region(mdr))
				{
					r.Exclude(Rectangle.Inflate(mdr, -1, -1));
					BehaviorService.Invalidate(r);
				}
			}

			if (!cancel && m_mouseDragTool != null)
			{
				UIPanelDesigner pd = DesignerHost.GetDesigner(Panel) as UIPanelDesigner;
				if (pd != null)
				{
					if (DesignerHost != null)
						DesignerHost.Activate();

					try
					{
						// Converts the band from screen coordinates to the element container's
						// client coordinates and then to content coordinates through the panel
						// designer.
						Rectangle elemRect = pd.ElementContainer.RectangleToClient(m_mouseDragRect);
						elemRect = pd.ContentFromContainer(elemRect);

						// Only toolbox items whose type is not a Control are passed to CreateTool;
						// any exception is shown through DisplayError.
						if ((DesignerHost == null || !typeof(Control).IsAssignableFrom(m_mouseDragTool.GetType(DesignerHost)))  )
						{
							pd.CreateTool(m_mouseDragTool, elemRect);
						}

					}
					catch (Exception ex)
					{
						this.DisplayError(ex);
					}
				}
			}
			else if (!cancel && !m_mouseDragRect.IsEmpty && SelectionService != null)
			{
				// Selects the children that intersect the band; an empty result leaves the current
				// selection unchanged.
				object[] selectedObjects = GetElementsInRect(m_mouseDragRect, true, false);
				if (selectedObjects.Length > 0)
					SelectionService.SetSelectedComponents(selectedObjects);
			}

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
			ArrayList componentList = new ArrayList();

			IComponent c = this.Component;

			// Children come from this component's "Children" list. They match by intersecting the
			// rectangle, or by lying inside it when containRect is true, and only those sited in
			// the same container (after the nested check) are returned.
			Rectangle contentRect = screenCoords ? this.Control.RectangleToClient(value) : value;

			IContainer container = this.Component.Site.Container;
			container = Utils.CheckForNestedContainer(container);

			PropertyDescriptor pd = TypeDescriptor.GetProperties(c)["Children"];
			if (pd != null)
			{
				IList collection = pd.GetValue(c) as IList;
				if (collection != null)
				{
					foreach (IComponent c2 in collection)
					{
						UIElementDesigner childDesigner = DesignerHost.GetDesigner(c2) as UIElementDesigner;
						if (childDesigner != null)
						{
							Rectangle compRect = childDesigner.Bounds;

							if ((containRect && contentRect.Contains(compRect)) ||
								(!containRect && compRect.IntersectsWith(contentRect)))
							{
								if (c2.Site != null && c2.Site.Container == container)
									componentList.Add(c2);
							}
						}
					}
				}
			}

			return componentList.ToArray();
		}

		#endregion

		#endregion
	}
}
