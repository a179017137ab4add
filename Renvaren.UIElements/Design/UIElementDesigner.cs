/*
 * Provides the design-time behaviour for the library's UIElement components: it validates the
 * licence, hooks the element's events by reflection, shapes the property grid, and builds the
 * selection, resize and alignment glyphs the behaviour service draws. Most of the element's
 * members are reached by name through ReflectionHelper or TypeDescriptor, so an element type that
 * lacks a member simply skips that feature. Service and behaviour objects are fetched or created
 * on first use and cached in fields. Template elements pass bounds, layout and property filtering
 * up to the designer of their tree parent, which a derived designer can override. When an element
 * is created outside a UIPanelDesigner, InitializeNewComponent finds or creates a panel control
 * and re-adds the element there.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Reflection;
using Microsoft.Win32;
using Renvaren.UIElements.Design.Behavior;
using Renvaren.UIElements.Controls;
using Renvaren.UIElements.Controls.Design;
using Renvaren.UIElements.Design.Internals;
using System.Windows.Forms.Design.Behavior;

namespace Renvaren.UIElements.Design
{
	/// <summary>
	/// Designer for Renvaren UIElement.
	/// </summary>
	[LicenseProvider("Renvaren.License.RenvarenLicenseProvider, Renvaren.License, Version=1.0.0.0, Culture=neutral, PublicKeyToken=7444f602060105f9")]
	public class UIElementDesigner : ComponentDesigner
	{
		/// <summary>
		/// source point used when not able to convert point between ElementContainers that are not parent and child
		/// </summary>
		protected static readonly Point InvalidPoint = new Point(int.MinValue, int.MinValue);

		/// <summary>
		/// Cached service references, each filled on first access by its property and never
		/// refreshed afterwards.
		/// </summary>
		private IDesignerHost m_designerHost;
		private IComponentChangeService m_componentChangeService;
		private ISelectionService m_selectionService;
		private IMenuCommandService m_menuService;
		private BehaviorService m_behaviorService;
		private IToolboxService m_toolboxService;
		/// <summary>
		/// Behaviours handed to the glyphs; one instance of each is created per designer and shared
		/// by all glyphs it produces.
		/// </summary>
		private SelectorBehavior m_moveSelectorBehavior;
		private ResizeBehavior m_resizeBehavior;
		private AlignmentBehavior m_alignmentBehavior;
		/// <summary>
		/// Backing value for the shadowed Visible property; it is stored on the designer only and
		/// never written to the component.
		/// </summary>
		private bool m_visible = true;

		/// <summary>
		/// Backing value for the design-only Locked property; SelectionRules and GetGlyphs read it
		/// to block moving and resizing.
		/// </summary>
		private bool m_locked;
		private Renvaren.UIElements.Design.Theme.DesignStyle m_elementStyle;
		/// <summary>
		/// Paint delegate built in Initialize for the element's own Paint event type; it is kept so
		/// Dispose can remove the exact same delegate instance.
		/// </summary>
		private Delegate m_paintEventHandler;
		/// <summary>
		/// DataBindings object read from the component in Initialize, kept so its CollectionChanged
		/// handler can be removed in Dispose.
		/// </summary>
		private object m_dataBindings;
        /// <summary>
        /// CollectionChanged event of the DataBindings object; being non-null also stops Initialize
        /// from hooking the handler twice.
        /// </summary>
        private System.Reflection.EventInfo m_collectionChangedEvent;
		/// <summary>
		/// Maps a bound property name to its binding object; kept current by OnDataBindingsChanged
		/// and created lazily by DataBindingsDictionary.
		/// </summary>
		private Dictionary<string, object> m_dataBindingsDcitionary;

		/// <summary>
		/// Set by the base OnMouseDragMove and read back by DoOnMouseDragMove right after the call.
		/// </summary>
		private bool m_mouseDragMoveCancel;
		
		/// <summary>
		/// When overridden in a derived class, releases the unmanaged resources used by the <see cref="T:System.ComponentModel.Design.ComponentDesigner"></see> and optionally releases the managed resources.
		/// </summary>
		/// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
		protected override void Dispose(bool disposing)
		{
			// Handlers are removed through the same event lookups Initialize used; EventHandler
			// delegates compare by target and method, so a freshly built one removes the original.
			if (disposing)
			{
				// Each lookup is repeated by name because any of these events may be absent on a
				// given element type.
				EventInfo evt = Component.GetType().GetEvent("ParentChanged");
				if (evt != null)
					evt.RemoveEventHandler(Component, new EventHandler(this.OnParentChanged));

				evt = Component.GetType().GetEvent("LayoutChanged");
				if (evt != null)
					evt.RemoveEventHandler(Component, new EventHandler(this.OnLayoutChanged));

				// Paint uses a custom delegate type, so only the stored instance from Initialize
				// can detach it.
				evt = Component.GetType().GetEvent("Paint");
				if ((evt != null) && (m_paintEventHandler != null))
					evt.RemoveEventHandler(Component, m_paintEventHandler);

				evt = Component.GetType().GetEvent("AppearanceStyleChanged");
				if ((evt != null) && (m_paintEventHandler != null))
					evt.RemoveEventHandler(Component, new EventHandler(this.OnAppearanceStyleChanged));

				// Both the event and the DataBindings object are needed to detach, matching the
				// pair captured in Initialize.
				if ((m_collectionChangedEvent != null) && (m_dataBindings != null))
					m_collectionChangedEvent.RemoveEventHandler(m_dataBindings, new CollectionChangeEventHandler(OnDataBindingsChanged));

				if (m_dataBindingsDcitionary != null)
					m_dataBindingsDcitionary.Clear();

				// remove some hard references
				if (ParentElement != null)
				{
					// Tells the owning panel designer to drop its reference to this element so the
					// disposed designer is no longer reachable from the panel.
					UIPanelDesigner parentDesigner = DesignerHost.GetDesigner(ParentElement) as UIPanelDesigner;
					if (parentDesigner != null)
						parentDesigner.RemoveElement(Component);
				}

				// The action glyph helper is only created on demand by ActionGlyphControl, so it
				// may still be null here.
				if (m_actionGlyphControl != null)
					m_actionGlyphControl.Dispose();
			}
			// References are cleared even when disposing is false, so later calls on this designer
			// see null state instead of stale objects.
			m_actionGlyphControl = null;
			m_paintEventHandler = null;
			m_collectionChangedEvent = null;
			m_dataBindings = null;
			m_dataBindingsDcitionary = null;
			base.Dispose(disposing);
		}

		/// <summary>
		/// Initializes the designer with the specified component.
		/// </summary>
		/// <param name="component">The <see cref="T:System.ComponentModel.IComponent"></see> to associate with the designer.</param>
		public override void Initialize(IComponent component)
		{
			// The base call sets Component, which the licence check and all event hooks below rely
			// on.
			base.Initialize(component);

			// validate licence
			License lic = null;
			// An ArgumentException from validation is treated like a missing licence, so both end
			// in the same LicenseException and the designer is not set up.
			try
			{
				lic = LicenseManager.Validate(typeof(UIElementDesigner), Component);
			}
			catch (ArgumentException)
			{
				lic = null;
			}
			// Throwing here stops initialization before any event hook is attached.
			if (lic == null)
				throw new LicenseException(Component.GetType(), Component, Component.GetType().Name + ": License provider not found. Please reinstall Renvaren MobileForms Toolkit.");

			// add hook on Parent change
			if (Component != null)
			{
				// Hooks are attached by name; an element type without a given event just skips
				// that hook.
				EventInfo evt = Component.GetType().GetEvent("ParentChanged");
				if (evt != null)
					evt.AddEventHandler(Component, new EventHandler(this.OnParentChanged));

				evt = Component.GetType().GetEvent("LayoutChanged");
				if (evt != null)
					evt.AddEventHandler(Component, new EventHandler(this.OnLayoutChanged));

				evt = Component.GetType().GetEvent("Paint");
				if (evt != null)
				{
					// OnPaintElement is bound to whatever delegate type the element's Paint event
					// declares; CreateDelegate throws if its signature does not match that type.
					MethodInfo mi = this.GetType().GetMethod
						(
							"OnPaintElement",
							BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance
						);
					this.m_paintEventHandler = Delegate.CreateDelegate(evt.EventHandlerType, this, mi);
					evt.AddEventHandler(Component, m_paintEventHandler);
				}

				evt = Component.GetType().GetEvent("AppearanceStyleChanged");
				if (evt != null)
					evt.AddEventHandler(Component, new EventHandler(this.OnAppearanceStyleChanged));

				// add hook for DataBindings
				m_dataBindings = ReflectionHelper.GetProperty(Component, "DataBindings");
				if (m_dataBindings != null && m_collectionChangedEvent == null)
				{
					m_collectionChangedEvent = m_dataBindings.GetType().GetEvent("CollectionChanged");
					if (m_collectionChangedEvent != null)
						m_collectionChangedEvent.AddEventHandler(m_dataBindings, new CollectionChangeEventHandler(this.OnDataBindingsChanged));
				}
			}
		}

		/// <summary>
		/// Sets a default Text, then places the new element: with a parent in defaultValues it is
		/// added to a panel designer, creating a panel control if needed; with no defaultValues it
		/// only fills an empty Size from DefaultSize.
		/// </summary>
		public override void InitializeNewComponent(IDictionary defaultValues)
		{
			ISite site = Component.Site;

			// default Text property is same as component name
			if (site != null)
			{
				// Text is only set when it is a writable, browsable string property, so elements
				// without a plain Text property keep their own default.
				PropertyDescriptor textProp = TypeDescriptor.GetProperties(Component)["Text"];
				if (textProp != null && textProp.PropertyType == typeof(string) && !textProp.IsReadOnly && textProp.IsBrowsable)
					textProp.SetValue(Component, site.Name);
			}

			// if we create element in UIPanelControlDesigner we should create panel and put element together
			if (defaultValues != null)
			{
				// A Parent entry arrives when the element is dropped onto another designer
				// surface; without one the drop branch is skipped entirely.
				IComponent parent = defaultValues.Contains("Parent") ? defaultValues["Parent"] as IComponent : null;
				if (parent != null && this.DesignerHost != null)
				{
					// When dropped onto a panel control, the control's inner Panel is the real
					// container, so the parent is swapped before looking up a panel designer.
					UIElementPanelControlDesigner testDesigner = this.DesignerHost.GetDesigner(parent) as UIElementPanelControlDesigner;
					if (testDesigner != null)
						parent = testDesigner.Panel;

					UIPanelDesigner panelDesigner = this.DesignerHost.GetDesigner(parent) as UIPanelDesigner;
					// Falls back to the current primary selection as the target when the drop
					// parent has no UIPanelDesigner.
					if (panelDesigner == null && this.SelectionService != null)
					{
						parent = this.SelectionService.PrimarySelection as IComponent;
						if (parent != null)
							panelDesigner = this.DesignerHost.GetDesigner(parent) as UIPanelDesigner;
					}
					if (panelDesigner != null)
					{
						panelDesigner.AddElement(Component, defaultValues);
					}
					else
					{
						// create UIPanelControl
						Type uiPanelControlType = Type.GetType("Renvaren.UIElements.Controls.UIElementPanelControl");
						if (uiPanelControlType != null)
						{
							// search in the current host components if there is already some panel control
							IComponent panelControl = null;
							// Reuses the first panel control already on the design surface, so
							// repeated drops do not create one panel control per element.
							foreach (IComponent component in this.DesignerHost.Container.Components)
							{
								testDesigner = this.DesignerHost.GetDesigner(component) as UIElementPanelControlDesigner;
								if (testDesigner != null)
								{
									panelControl = testDesigner.Control;
									break;
								}
							}
							// if no panel control found in host's container we create new one
							if (panelControl == null)
							{
								// Created through the host so it is sited and tracked by the
								// designer like any other component.
								panelControl = this.DesignerHost.CreateComponent(uiPanelControlType);
							}

							if (panelControl != null)
							{
								// The panel control is docked to fill its form, reused or new.
								if (panelControl is Control)
									(panelControl as Control).Dock = DockStyle.Fill;

								UIElementPanelControlDesigner panelControlDesigner = this.DesignerHost.GetDesigner(panelControl) as UIElementPanelControlDesigner;
								if (panelControlDesigner != null)
									panelControlDesigner.InitializeNewComponent(defaultValues);

								// recreate element in UIPanelDesigner
								panelDesigner = this.DesignerHost.GetDesigner(panelControlDesigner.Panel) as UIPanelDesigner;
								if (panelDesigner != null)
								{
									Hashtable newValues = new Hashtable();
									newValues["Parent"] = panelDesigner.Component;
									if (defaultValues.Contains("Location"))
									{
										// Location from the drop is converted into the panel
										// control's client coordinates; for example a drop at
										// screen (300, 200) onto a control whose client origin is
										// at screen (250, 150) becomes (50, 50).
										Point p = (Point) defaultValues["Location"];
										if (panelControl is Control)
										{
											p = (panelControl as Control).PointToClient(p);
											newValues["Location"] = p;
										}
									}
									if (defaultValues.Contains("Size"))
										newValues["Size"] = defaultValues["Size"];
									panelDesigner.AddElement(Component, newValues);
								}
							}
						}
						else
						{
							// Reads a registry flag that defaults to 1; a stored value of 0 or
							// less hides this warning.
							object showFlag = Utils.GetRegistrySetting("UIElements", "ShowDesignWarning", 1);
							if (!(showFlag is int) || (((int)showFlag) > 0))
							{
								DialogResult result = DialogResult.None;
								string title = "Renvaren UIElements";
								string text = "Renvaren UIElement must be placed on UIElementPanelControl to get any visual effect.\r\n\r\nClick OK to continue to show this warning or CANCEL to don't show this warining again.";
								// The designer's UI service is preferred so the message box is
								// parented to the design environment; MessageBox is the fallback.
								IUIService ui = this.DesignerHost.GetService(typeof(IUIService)) as IUIService;
								if (ui != null)
									result = ui.ShowMessage(text, title, MessageBoxButtons.OKCancel);
								else
									result = MessageBox.Show(text, title, MessageBoxButtons.OKCancel);
								// Cancel writes 0 to the registry flag, which suppresses the
								// warning on later drops.
								if (result == DialogResult.Cancel)
									Utils.SetRegistrySetting("UIElements", "ShowDesignWarning", 0, RegistryValueKind.DWord);
							}
						}
					}
				}
			}
			else
			{
				// With no defaultValues, an empty Size is replaced by the element's non-public
				// DefaultSize, but only when both its sides are positive.
				PropertyDescriptor sizeProp = TypeDescriptor.GetProperties(Component)["Size"];
				if (sizeProp != null && sizeProp.PropertyType == typeof(Size) && !sizeProp.IsReadOnly)
				{
					Size size = (Size) sizeProp.GetValue(Component);
					if (size.IsEmpty)
					{
						PropertyInfo defSizeProp = Component.GetType().GetProperty("DefaultSize", BindingFlags.Instance | BindingFlags.NonPublic);
						if (defSizeProp != null)
						{
							size = (Size) defSizeProp.GetValue(Component, null);
							if (size.Width > 0 && size.Height > 0)
								sizeProp.SetValue(Component, size);
						}
					}
				}
			}
			
			// The base call runs last so it sees the Text, parent and size settings made above.
			base.InitializeNewComponent(defaultValues);
		}

		/// <summary>
		/// Called to allow designers the opportunity to add or remove attributes on their objects.
		/// </summary>
		/// <param name="attributes">An IDictionary of the attribute information.</param>
		protected override void PreFilterAttributes(IDictionary attributes)
		{
			// Runs after the base attributes are collected so the visibility attribute below
			// overrides theirs.
			base.PreFilterAttributes(attributes);

			// Elements nested in a parent element are hidden from the component tray and marked
			// not design-time visible.
			if (ParentElement != null)
			{
				// remove from tray
				ComponentTray tray = GetService(typeof(ComponentTray)) as ComponentTray;
				if (tray != null)
					tray.SetTrayLocation(Component, Point.Empty);

				// remove from design time code
				attributes[typeof(DesignTimeVisibleAttribute)] = new DesignTimeVisibleAttribute(false);
			}
		}

		/// <summary>
		/// In derived classes, this method is called after prefiltering attributes.
		/// </summary>
		/// <param name="properties">An IDictionary of the accessible properties.</param>
		protected override void PreFilterProperties(IDictionary properties)
		{
			// Replaces several descriptors so the property grid and serializer see
			// designer-controlled versions.
			base.PreFilterProperties(properties);

			// modify properties
			properties["Visible"] = TypeDescriptor.CreateProperty(typeof(UIElementDesigner), (PropertyDescriptor)properties["Visible"]);

			// hide Locked property
			properties["Locked"] = TypeDescriptor.CreateProperty(typeof(UIElementDesigner), "Locked", typeof(bool),
				new Attribute[] {
					new DefaultValueAttribute(false),
					BrowsableAttribute.Yes,
					CategoryAttribute.Design,
					DesignOnlyAttribute.Yes,
					new DescriptionAttribute("The Locked property determines if we can move or resize the element."),
				}
				);

			// modify Name property (serializable)
			properties["Name"] = TypeDescriptor.CreateProperty(typeof(UIElementDesigner), (PropertyDescriptor)properties["Name"],
				new DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible));

            // Layout keeps its own component type and getter, only gaining Visible serialization;
            // elements without Layout are left alone.
            PropertyDescriptor layoutDesc = properties["Layout"] as PropertyDescriptor;
            if (layoutDesc != null)
			    properties["Layout"] = TypeDescriptor.CreateProperty(layoutDesc.ComponentType, layoutDesc,
				    new DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible));

			UIElementDesigner parentDesigner = null;
			// Template elements let the designer of their tree parent adjust the property set as
			// well.
			if (IsTemplate)
			{
				if ((parentDesigner = ((ITreeDesigner)this).Parent as UIElementDesigner) != null)
					parentDesigner.PreFilterTemplateProperties(properties);
			}
		}
		
		/// <summary>
		/// Allows a designer to change or remove items from the set of properties that it exposes through a TypeDescriptor.
		/// </summary>
		/// <param name="properties">An IDictionary of properties for the class of the component.</param>
		protected override void PostFilterProperties(IDictionary properties)
		{
			// Keys are copied first because entries are replaced inside the loop, which would
			// break enumeration over the live key collection.
			object[] keys = new object[properties.Count];
			properties.Keys.CopyTo(keys, 0);

			// The style object is cached on the first call, so later calls reuse the one built
			// from the first property set.
			Renvaren.UIElements.Design.Theme.DesignStyle style = GetElementStyle(Component, properties);

			foreach (object key in keys)
			{
				PropertyDescriptor prop = properties[key] as PropertyDescriptor;
				if (prop != null)
				{
					string propertyName = Convert.ToString(key);
					// A property the style gives a value for gets that value as its DefaultValue,
					// so the grid shows a styled value as default and not bold.
					object value = style[propertyName];
					if (value != null)
					{
						DefaultValueAttribute dflt = new DefaultValueAttribute(value);
						properties[key] = new Renvaren.UIElements.Design.Theme.StyledPropertyDescriptor(prop, DesignerHost, new Attribute[] { dflt });
					}
				}
			}

			// The base call runs after the descriptors are replaced so it filters the styled
			// versions.
			base.PostFilterProperties(properties);
		}

		/// <summary>
		/// Enables design mode for the given component.
		/// </summary>
		/// <param name="child"></param>
		/// <param name="name"></param>
		/// <returns></returns>
		protected bool EnableDesignMode(IComponent child, String name)
		{
			// Null child or name is rejected before any service lookup.
			if (child == null)
				throw new ArgumentNullException("child");
			if (name == null)
				throw new ArgumentNullException("name");

			// Without a nested container the child cannot be sited, which is reported as false.
			INestedContainer nc = GetService(typeof(INestedContainer)) as INestedContainer;
			if (nc == null)
				return false;
			// A child already in the container is not added twice; true is still returned.
			for (int i = 0; i < nc.Components.Count; i++)
			{
				if (nc.Components[i].Equals(child))
					return true;
			}
			// The add is required to get the child control sited.  If this wasn't required then we
			// should still be able to just create the control.
			nc.Add(child, name);
			return true;
		}

		/// <summary>
		/// Chooses the cursor shown over the element body; the toolbox service gets the first
		/// chance so a pending toolbox drag keeps its own cursor.
		/// </summary>
		protected virtual void OnSetCursor()
		{
			// SizeAll is set first and stays if the toolbox service takes over the cursor.
			Cursor.Current = Cursors.SizeAll;
			if (this.ToolboxService == null || !this.ToolboxService.SetCursor())
			{
				// A locked or non-moveable element shows the default cursor, so the user is not
				// offered a move it cannot do.
				if (this.Locked || (this.SelectionRules & SelectionRules.Moveable) == 0)
				{
					Cursor.Current = Cursors.Default;
				}
				else
				{
					Cursor.Current = Cursors.SizeAll;				
				}
			}
		}
		
		/// <summary>
		/// Gets a selection handle for the component. 
		/// </summary>
		/// <param name="selectionType"></param>
		/// <returns>A Glyph that represents the selection handle for this component.</returns>
		public virtual ElementBodyGlyph GetElementGlyph(GlyphSelectionType selectionType)
		{
			// set cursor
			OnSetCursor();

            // The cursor chosen by OnSetCursor is read back and passed into the glyph as its
            // hit-test cursor.
            Cursor cursor = Cursor.Current;

			// calc bounds
			Rectangle containerBounds = BehaviorService.ControlRectInAdornerWindow(ElementContainer);
			// Bounds start in ElementContainer coordinates and are shifted into adorner-window
			// coordinates below.
			Rectangle bounds = BoundsInContainer;
			// Unselected child elements are clipped to their parent element and to the container's
			// client area, so their hit area never reaches outside what is visible.
			if (selectionType == GlyphSelectionType.NotSelected && ParentElement != null)
			{
                UIElementDesigner parentElementDesigner = this.DesignerHost.GetDesigner(ParentElement) as UIElementDesigner;
                if (parentElementDesigner != null)
                    bounds.Intersect(parentElementDesigner.BoundsInContainer);
                bounds.Intersect(this.ElementContainer.ClientRectangle);
			}
			// For example, element bounds (10, 20, 50, 30) in a container placed at (100, 80) in
			// the adorner window become (110, 100, 50, 30).
			bounds.Offset(containerBounds.Location);

			// create glyph
            ElementBodyGlyph glyph = null;
			// Only a top-level element on a nested site fails this test; it gets a
			// TransparentBehavior glyph, while every other element uses the shared
			// SelectorBehavior.
			if (this.ParentElement != null ||
				this.ParentElement == null && !Utils.IsNestedSite(Component))
			{
				glyph = new ElementBodyGlyph(bounds, cursor, Component, this.SelectorBehavior);
			}
			if (glyph == null)
			{
                TransparentBehavior behavior = new TransparentBehavior(this);
                glyph = new ElementBodyGlyph(bounds, cursor, Component, behavior);
			}
			return glyph;
		}

        /// <summary>
        /// Gets the GlyphCollection for the component. 
        /// </summary>
        /// <param name="selectionType"></param>
        /// <returns>A Glyph that represents the selection handle for this component.</returns>
		public virtual GlyphCollection GetGlyphs(GlyphSelectionType selectionType)
		{
			// Builds selection adornments; an unselected element gets an empty collection.
			GlyphCollection glyphs = new GlyphCollection();

            if (selectionType != GlyphSelectionType.NotSelected)
            {
                // The root component gets no alignment handles.
                bool rootComponent = (DesignerHost.RootComponent == Component);

                // calc stuff
                bool primary = (selectionType == GlyphSelectionType.SelectedPrimary);
                SelectionRules rules = this.SelectionRules;

                // calc bounds
                Rectangle containerBounds = this.ElementContainer.ClientRectangle;
                if (this.ParentElement != null)
                {
                    UIElementDesigner parentElementDesigner = this.DesignerHost.GetDesigner(ParentElement) as UIElementDesigner;
                    if (parentElementDesigner != null)
                        containerBounds = parentElementDesigner.BoundsInContainer;
                }
                Rectangle adornerBounds = BehaviorService.ControlRectInAdornerWindow(ElementContainer);
                Rectangle bounds = BoundsInContainer;
                bounds.Offset(adornerBounds.Location);
                // Both rectangles are moved by the same adorner offset so they stay in one
                // coordinate space.
                containerBounds.Offset(adornerBounds.Location);

                // Locked or inherited read-only elements get only a lock handle and four lock
                // borders, and return early with no resize or alignment handles.
                if (this.Locked || this.InheritanceAttribute == InheritanceAttribute.InheritedReadOnly)
                {
                    glyphs.Add(new LockedHandleGlyph(bounds, primary));
                    glyphs.Add(new LockedBorderGlyph(bounds, SelectionBorderGlyphType.Top));
                    glyphs.Add(new LockedBorderGlyph(bounds, SelectionBorderGlyphType.Bottom));
                    glyphs.Add(new LockedBorderGlyph(bounds, SelectionBorderGlyphType.Left));
                    glyphs.Add(new LockedBorderGlyph(bounds, SelectionBorderGlyphType.Right));
                    return glyphs;
                }

                // calc some properties
                bool topSizeable = ((rules & SelectionRules.TopSizeable) != 0);
                bool bottomSizeable = ((rules & SelectionRules.BottomSizeable) != 0);
                bool leftSizeable = ((rules & SelectionRules.LeftSizeable) != 0);
                bool rightSizeable = ((rules & SelectionRules.RightSizeable) != 0);

                // add size handles
                if (topSizeable || bottomSizeable)
                {
                    if (topSizeable)
                    {
                        if (leftSizeable || rightSizeable)
                        {
                            if (leftSizeable)
                                glyphs.Add(new GrabHandleGlyph(bounds, GrabHandlePosition.TopLeft, ResizeBehavior, primary));
                            if (rightSizeable)
                                glyphs.Add(new GrabHandleGlyph(bounds, GrabHandlePosition.TopRight, ResizeBehavior, primary));
                        }
                        else
                        {
                            glyphs.Add(new GrabHandleGlyph(bounds, GrabHandlePosition.TopCenter, ResizeBehavior, primary));
                        }
                    }
                    if (bottomSizeable)
                    {
                        if (leftSizeable || rightSizeable)
                        {
                            if (leftSizeable)
                                glyphs.Add(new GrabHandleGlyph(bounds, GrabHandlePosition.BottomLeft, ResizeBehavior, primary));
                            if (rightSizeable)
                                glyphs.Add(new GrabHandleGlyph(bounds, GrabHandlePosition.BottomRight, ResizeBehavior, primary));
                        }
                        else
                        {
                            glyphs.Add(new GrabHandleGlyph(bounds, GrabHandlePosition.BottomCenter, ResizeBehavior, primary));
                        }
                    }
                }
                else
                {
                    // With no vertical sizing, only the side middle handles are offered.
                    if (leftSizeable)
                        glyphs.Add(new GrabHandleGlyph(bounds, GrabHandlePosition.MiddleLeft, ResizeBehavior, primary));
                    if (rightSizeable)
                        glyphs.Add(new GrabHandleGlyph(bounds, GrabHandlePosition.MiddleRight, ResizeBehavior, primary));
                }

                // add alignment handles
                if (!rootComponent)
                {
                    // Alignment handles for an axis are added only when its alignment property
                    // exists and carries BrowsableAttribute.Yes.
                    PropertyDescriptor prop = TypeDescriptor.GetProperties(Component)["VerticalAlignment"];
                    if (prop != null && prop.Attributes.Contains(BrowsableAttribute.Yes))
                    {
                        glyphs.Add(new AlignmentHandleGlyph(bounds, containerBounds, this.ComponentLayout, GrabHandlePosition.TopCenter, AlignmentBehavior, primary));
                        glyphs.Add(new AlignmentHandleGlyph(bounds, containerBounds, this.ComponentLayout, GrabHandlePosition.BottomCenter, AlignmentBehavior, primary));
                    }
                    prop = TypeDescriptor.GetProperties(Component)["HorizontalAlignment"];
                    if (prop != null && prop.Attributes.Contains(BrowsableAttribute.Yes))
                    {
                        glyphs.Add(new AlignmentHandleGlyph(bounds, containerBounds, this.ComponentLayout, GrabHandlePosition.MiddleLeft, AlignmentBehavior, primary));
                        glyphs.Add(new AlignmentHandleGlyph(bounds, containerBounds, this.ComponentLayout, GrabHandlePosition.MiddleRight, AlignmentBehavior, primary));
                    }
                }
                
                // add border glyphs
                glyphs.Add(new SelectionBorderGlyph(bounds, rules, SelectionBorderGlyphType.Top, ResizeBehavior));
                glyphs.Add(new SelectionBorderGlyph(bounds, rules, SelectionBorderGlyphType.Bottom, ResizeBehavior));
                glyphs.Add(new SelectionBorderGlyph(bounds, rules, SelectionBorderGlyphType.Left, ResizeBehavior));
                glyphs.Add(new SelectionBorderGlyph(bounds, rules, SelectionBorderGlyphType.Right, ResizeBehavior));

                // designer action
                object desUI = ReflectionHelper.GetProperty(BehaviorService, "DesignerActionUI");
                if (desUI != null)
                {
                    Element actionControl = this.ActionGlyphControl;
                    if (actionControl != null)
                    {
                        // The helper's layout is refreshed before asking for its glyph so the
                        // glyph is placed at the current bounds.
                        actionControl.UpdateLayout();
                        // The action glyph is inserted at index 0 so it comes before every other
                        // glyph in the collection.
                        Glyph actionGlyph = ReflectionHelper.InvokeMethod(desUI, "GetDesignerActionGlyph", new Type[] { typeof(IComponent) }, new object[] { actionControl }) as Glyph;
                        if (actionGlyph != null)
                            glyphs.Insert(0, actionGlyph);
                    }
                }
            }

			return glyphs;
		}

		/// <summary>
		/// Lazily created helper element passed to the designer action UI; it lives until Dispose.
		/// </summary>
		private Renvaren.UIElements.Design.Internals.Element ActionGlyphControl
		{
			get
			{
				if (m_actionGlyphControl == null)
					m_actionGlyphControl = new Renvaren.UIElements.Design.Internals.Element(this);
				return m_actionGlyphControl;
			}
		}
		private Renvaren.UIElements.Design.Internals.Element m_actionGlyphControl;

		/// <summary>
		/// Displays error message
		/// </summary>
		/// <param name="e"></param>
		protected void DisplayError(Exception e)
		{
			// Get error text to display
			IUIService uiService = (IUIService)GetService(typeof(IUIService));
			// The UI service shows the exception itself; without it, the message falls back to the
			// full exception text when Message is empty.
			if (uiService != null)
			{
				uiService.ShowError(e);
			}
			else
			{
				string message = e.Message;
				if (string.IsNullOrEmpty(message))
					message = e.ToString();
				// The message box is owned by ElementContainer and has no caption.
				MessageBox.Show(this.ElementContainer, message, null, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
			}
		}

		/// <summary>
		/// Handles the element's Paint event and calls OnPaintAdornments.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// <param name="rect"></param>
		internal virtual void OnPaintElement(object sender, PaintEventArgs e, Rectangle rect)
		{
			// Called through the delegate built in Initialize; bounds are the element's rectangle
			// in its container's coordinates.
			Rectangle bounds = (Rectangle)ReflectionHelper.InvokeMethod(Component, "ElementToContainer", new Type[] { }, new object[] { });

			Graphics g = e.Graphics;
			// Any transform left by earlier painting is cleared so the translation below starts
			// from container coordinates.
			g.ResetTransform();

			// calc paint region
			using (Region oldRegion = g.Clip)
			{
                // The clip is the element rectangle, narrowed to the parent element's rectangle
                // when there is a parent, so adornments never draw outside the parent.
                using (Region newRegion = new Region(bounds))
				{
					// intersect with parent ElementContainer
					Component parentComponent = ParentElement;
					if (parentComponent != null)
					{
						Rectangle parentBounds = (Rectangle)ReflectionHelper.InvokeMethod(parentComponent, "ElementToContainer", new Type[] { }, new object[] { });
						newRegion.Intersect(parentBounds);
					}

					// After the translation, (0, 0) in OnPaintAdornments is the element's top-left
					// corner.
					g.Clip = newRegion;
					g.TranslateTransform(bounds.X, bounds.Y);
					OnPaintAdornments(e);
					g.ResetTransform();
				}
				// The original clip is restored so later painting on the same Graphics is
				// unaffected.
				g.Clip = oldRegion;
			}
		}

		/// <summary>
		/// Override this method to paint custom adornments.
		/// The graphics is already clipped and translated to the element bounds.
		/// </summary>
		/// <param name="pe">PaintEventArgs</param>
		protected internal virtual void OnPaintAdornments(PaintEventArgs pe)
		{
			// do noting for rendering
		}
        
		/// <summary>
		/// Redraws the element's area on the adorner layer, after moving it into adorner-window
		/// coordinates; it does nothing without a container or behaviour service.
		/// </summary>
		public void Invalidate()
		{
			if (this.ElementContainer != null && this.BehaviorService != null)
			{
				// offset bounds
				Rectangle adornerBounds = this.BehaviorService.ControlRectInAdornerWindow(this.ElementContainer);
				Rectangle bounds = this.BoundsInContainer;
				bounds.Offset(adornerBounds.Location);

				// invalidate
				this.BehaviorService.Invalidate(bounds);
			}
		}

		/// <summary>
		/// Refresh drops the cached descriptors and GetProperties rebuilds them at once, so
		/// PreFilterAttributes and PreFilterProperties rerun for the new parent.
		/// </summary>
		private void OnParentChanged(object sender, EventArgs e)
		{
			// force properties update
			TypeDescriptor.Refresh(Component);
			TypeDescriptor.GetProperties(Component);
		}

		/// <summary>
		/// Only a template's own layout change is forwarded, to its tree parent's
		/// UpdateTemplateLayout.
		/// </summary>
		protected virtual void OnLayoutChanged(object sender, EventArgs e)
		{
			UIElementDesigner parentDesigner = null;
			if (sender == this.Component && IsTemplate)
			{
				if ((parentDesigner = ((ITreeDesigner)this).Parent as UIElementDesigner) != null)
					parentDesigner.UpdateTemplateLayout(this);
			}
		}

		protected virtual void OnAppearanceStyleChanged(object sender, EventArgs e)
		{
		}

		/// <summary>
		/// Looked up through GetService on first use; it stays null if the site provides no host.
		/// </summary>
		protected IDesignerHost DesignerHost
		{
			get
			{
				if (m_designerHost == null)
					m_designerHost = (IDesignerHost)GetService(typeof(IDesignerHost));
				return m_designerHost;
			}
		}

		protected IComponentChangeService ComponentChangeService
		{
			get
			{
				// Fetched from the host rather than the site, so this throws if DesignerHost is
				// null.
				if (m_componentChangeService == null)
					m_componentChangeService = this.DesignerHost.GetService(typeof(IComponentChangeService)) as IComponentChangeService;
				return m_componentChangeService;
			}
		}

		protected ISelectionService SelectionService
		{
			get
			{
				if (m_selectionService == null)
					m_selectionService = GetService(typeof(ISelectionService)) as ISelectionService;
				return m_selectionService;
			}
		}

		protected BehaviorService BehaviorService
		{
			get
			{
				if (m_behaviorService == null)
					m_behaviorService = (BehaviorService)GetService(typeof(BehaviorService));
				return m_behaviorService;
			}
		}

		protected IMenuCommandService MenuService
		{
			get
			{
				if (m_menuService == null)
					m_menuService = GetService(typeof(IMenuCommandService)) as IMenuCommandService;
				return m_menuService;
			}
		}

		protected IToolboxService ToolboxService
		{
			get
			{
				if (m_toolboxService == null)
					m_toolboxService = (IToolboxService)GetService(typeof(IToolboxService));
				return m_toolboxService;
			}
		}

		protected SelectorBehavior SelectorBehavior
		{
			get
			{
				// Created from Component.Site, so these behaviours need a sited component.
				if (m_moveSelectorBehavior == null)
					m_moveSelectorBehavior = new SelectorBehavior(Component, Component.Site);
				return m_moveSelectorBehavior;
			}
		}
		protected ResizeBehavior ResizeBehavior
		{
			get
			{
				if (m_resizeBehavior == null)
					m_resizeBehavior = new ResizeBehavior(this.Component.Site);
				return m_resizeBehavior;
			}
		}
		protected AlignmentBehavior AlignmentBehavior
		{
			get
			{
				if (m_alignmentBehavior == null)
					m_alignmentBehavior = new AlignmentBehavior(this.Component.Site);
				return m_alignmentBehavior;
			}
		}

		protected bool Locked
		{
			get { return m_locked; }
			set
			{
				// The setters only store the value; nothing is raised or invalidated here.
				if (m_locked != value)
				{
					m_locked = value;
				}
			}
		}

		protected bool Visible
		{
			get { return m_visible; }
			set
			{
				if (m_visible != value)
				{
					m_visible = value;
				}
			}
		}

		protected string Name
		{
			// Reads and writes go straight to the site, which must be non-null.
			get { return Component.Site.Name; }
			set
			{
				// Renames are ignored while the host is loading, so reading a stored Name does not
				// rename the site again.
				if (DesignerHost == null || (DesignerHost != null && !DesignerHost.Loading))
					Component.Site.Name = value;
			}
		}

        /// <summary>
        /// Rules are built in this order: Locked returns at once, read-only Layout allows only
        /// Visible, then LayoutBehavior is narrowed, turned into rules, and trimmed by Margin.
        /// </summary>
        public virtual SelectionRules SelectionRules
		{
			get
			{
                PropertyDescriptor prop = null;
                PropertyDescriptorCollection props = TypeDescriptor.GetProperties(Component);

                prop = props["Locked"];
                if (prop != null)
				{
					object val = prop.GetValue(Component);
					if (val is System.Boolean && (bool)val == true)
						return SelectionRules.Visible | SelectionRules.Locked;
				}

                prop = props["Layout"];
                if (prop != null && prop.IsReadOnly)
                    return SelectionRules.Visible;

				// check resetriction for behavior
				LayoutBehaviorRules layoutBehavior = LayoutBehaviorRules.MoveableAndSizeable;
				prop = props["LayoutBehavior"];
                // Without a LayoutBehavior property the element counts as fully moveable and
                // sizeable.
                if (prop != null)
					layoutBehavior = (LayoutBehaviorRules)prop.GetValue(Component);

				// check allowed alignments (ignore rule if we are centered)
				ElementLayout layout = this.ComponentLayout;
				// An element centred on both axes loses both sizeable flags but may still move.
				if (layout.HorizontalAlignment == HAlignment.Center && layout.VerticalAlignment == VAlignment.Center)
					layoutBehavior &= ~(LayoutBehaviorRules.HorizontalSizeable | LayoutBehaviorRules.VerticalSizeable);

				// collect resulting rules
				SelectionRules rules = SelectionRules.Visible;
				// Either moveable axis is enough for the whole Moveable flag.
				if 
					(
					(((layoutBehavior & LayoutBehaviorRules.HorizontalMoveable) == LayoutBehaviorRules.HorizontalMoveable) || 
					 ((layoutBehavior & LayoutBehaviorRules.VerticalMoveable) == LayoutBehaviorRules.VerticalMoveable))
					)
					rules |= SelectionRules.Moveable;

				// For example, LayoutBehavior with only HorizontalSizeable and VerticalMoveable
				// gives Visible, Moveable, LeftSizeable and RightSizeable.
				if ((layoutBehavior & LayoutBehaviorRules.HorizontalSizeable) == LayoutBehaviorRules.HorizontalSizeable)
					rules |= SelectionRules.LeftSizeable | SelectionRules.RightSizeable;
				if ((layoutBehavior & LayoutBehaviorRules.VerticalSizeable) == LayoutBehaviorRules.VerticalSizeable)
					rules |= SelectionRules.TopSizeable | SelectionRules.BottomSizeable;
				
                prop = props["Margin"];
                // Without a browsable Margin the left and top edges are not sizeable, leaving only
                // right and bottom handles.
                if (prop == null || prop.Attributes.Contains(BrowsableAttribute.No))
                    rules &= ~(SelectionRules.LeftSizeable | SelectionRules.TopSizeable);

				return rules;
			}
		}

		/// <summary>
		/// Snap lines for moving behavior.
		/// </summary>
		public virtual SnapLine[] SnapLines
		{
			get
			{
                // Edge lines are relative to the element (0 to width and height), and padding
                // lines use ContentRectangle as returned by the element.
                Rectangle bounds = this.BoundsInContainer;
                Rectangle content = this.ContentRectangle;
                return new SnapLine[8] {
					// component bounds
					new SnapLine(SnapLineType.Left, 0, SnapLinePriority.Low),
					new SnapLine(SnapLineType.Right, bounds.Width, SnapLinePriority.Low),
					new SnapLine(SnapLineType.Top, 0, SnapLinePriority.Low),
					new SnapLine(SnapLineType.Bottom, bounds.Height, SnapLinePriority.Low),
                    // Content rangle
                    new SnapLine(SnapLineType.Vertical, content.Left, "Padding.Left", SnapLinePriority.Always),
                    new SnapLine(SnapLineType.Vertical, content.Right, "Padding.Right", SnapLinePriority.Always),
                    new SnapLine(SnapLineType.Horizontal, content.Top, "Padding.Top", SnapLinePriority.Always),
                    new SnapLine(SnapLineType.Horizontal, content.Bottom, "Padding.Bottom", SnapLinePriority.Always),
				};
			}
		}

		public virtual Size DefaultMinimumSize
		{
			// Fixed 10 by 10 unless a derived designer overrides it.
			get { return new Size(10, 10); }
		}

		protected override IComponent ParentComponent
		{
			get
			{
				// Climbs Parent links until it finds an element that has a designer, then falls
				// back to ElementContainer and finally to the base result.
				IComponent parent = this.ParentElement;
				while (parent != null)
				{
					IDesigner designer = DesignerHost.GetDesigner(parent);
					if (designer != null)
						break;
					parent = ReflectionHelper.GetProperty(parent, "Parent") as Component;
				}
				if (parent == null)
					parent = ElementContainer;
				if (parent != null)
					return parent;
				return base.ParentComponent;
			}
		}

		public Component ParentElement
		{
			get 
			{
				// Null when the component has no Parent property or its value is not a Component.
				Component parent = ReflectionHelper.GetProperty(Component, "Parent") as Component;
				return parent;
			}
		}

		public Control ElementContainer
		{
			get
			{
                // If the element gives no container, the parent element's designer is asked, which
                // can climb several levels.
                Control elementContainer = ReflectionHelper.GetProperty(this.Component, "ElementContainer") as Control;
                // e.g. for Button that is not visible and is the only element inside Form
                if (elementContainer == null && ParentElement != null)
                {
                    UIElementDesigner parentDesigner = this.DesignerHost.GetDesigner(ParentElement) as UIElementDesigner;
                    if (parentDesigner != null)
                        elementContainer = parentDesigner.ElementContainer;
                }
                return elementContainer;
			}
		}

		public bool IsTemplate
		{
			// Convert.ToBoolean turns a missing property (null) into false.
			get { return Convert.ToBoolean(ReflectionHelper.GetProperty(Component, "IsTemplate")); }
		}

		public Color BackColor
		{
			get
			{
				// Reads NormalBackground.BackColor by reflection and returns the system Window
				// colour when either is missing or not a Color.
				object appearance = ReflectionHelper.GetProperty(Component, "NormalBackground");
				if (appearance != null)
				{
					object val = ReflectionHelper.GetProperty(appearance, "BackColor");
					if (val != null && val is Color)
						return (Color)val;
				}
				return SystemColors.Window;
			}
		}

		public Rectangle Bounds
		{
			get
			{
				// The cast assumes the component has a Bounds property of type Rectangle.
				Rectangle bounds = (Rectangle)ReflectionHelper.GetProperty(Component, "Bounds");
				if (IsTemplate)
					bounds = ConvertTemplateBounds(bounds, ConvertTemplateBoundsType.FromTemplateToParent);
				return bounds;
			}
		}

		public Rectangle BoundsInContainer
		{
			get
			{
				// Same template conversion as Bounds, applied to the container-relative rectangle.
				Rectangle bounds = (Rectangle)ReflectionHelper.InvokeMethod(Component, "ElementToContainer", new Type[0], new object[0]);
				if (IsTemplate)
					bounds = ConvertTemplateBounds(bounds, ConvertTemplateBoundsType.FromTemplateToParent);
				return bounds;
			}
		}

		public Size ContentSize
		{
			get
			{
				// Empty results are returned when the element has no ContentSize or
				// ContentRectangle property.
				PropertyDescriptor prop = System.ComponentModel.TypeDescriptor.GetProperties(Component)["ContentSize"];
				if (prop != null)
					return (Size)prop.GetValue(Component);
				return Size.Empty;
			}
		}

		public Rectangle ContentRectangle
		{
			get
			{
				PropertyDescriptor prop = System.ComponentModel.TypeDescriptor.GetProperties(Component)["ContentRectangle"];
				if (prop != null)
					return (Rectangle)prop.GetValue(Component);
				return Rectangle.Empty;
			}
		}

		public ElementLayout ComponentLayout
		{
			// These casts assume the component is a UIElement and throw for any other type.
			get { return ((UIElement)Component).Layout; }
			set { ((UIElement)Component).Layout = value; }
		}

		public Thickness ComponentPadding
		{
			get { return ((UIElement) Component).Padding; }
			set { ((UIElement) Component).Padding = value; }
		}

		public bool ComponentVisible
		{
			get { return ((UIElement) Component).Visible; }
			set { ((UIElement) Component).Visible = value; }
		}

		public Point ContentFromContainer(Point point)
		{
			// Forwards the conversion to the element's own ContentFromContainer overload chosen by
			// argument type.
			Point result = (Point)ReflectionHelper.InvokeMethod(Component, "ContentFromContainer", new Type[] { typeof(Point) }, new object[] { point });
			return result;
		}

		public Rectangle ContentFromContainer(Rectangle rect)
		{
			Rectangle result = (Rectangle)ReflectionHelper.InvokeMethod(Component, "ContentFromContainer", new Type[] { typeof(Rectangle) }, new object[] { rect } );
			return result;
		}

		public void BringToFront()
		{
			ReflectionHelper.InvokeMethod(Component, "BringToFront", new Type[] { }, new object[] { });
		}
		
		public void SendToBack()
		{
			ReflectionHelper.InvokeMethod(Component, "SendToBack", new Type[] { }, new object[] { });
		}

		/// <summary>
		/// Builds the style once from the first component and property set passed in, then returns
		/// that same object.
		/// </summary>
		protected Renvaren.UIElements.Design.Theme.DesignStyle GetElementStyle(object component, IDictionary properties)
		{
			if (m_elementStyle == null)
				m_elementStyle = new Renvaren.UIElements.Design.Theme.DesignStyle(Component.Site, component, properties);
			return m_elementStyle;
		}

		protected virtual void OnMouseDragBegin(int x, int y)
		{
		}
		/// <summary>
		/// The base implementation marks the move, so DoOnMouseDragMove returns true when it runs;
		/// an override that skips it makes the call return false.
		/// </summary>
		protected virtual void OnMouseDragMove(int x, int y)
		{
			m_mouseDragMoveCancel = true;
		}
		protected virtual void OnMouseDragEnd(bool cancel)
		{
		}

		internal void DoOnMouseDragBegin(int x, int y)
		{
			OnMouseDragBegin(x,y);
		}

		/// <summary>
		/// The flag is cleared before each call so the result reflects only this move.
		/// </summary>
		internal bool DoOnMouseDragMove(int x, int y)
		{
			m_mouseDragMoveCancel = false;
			OnMouseDragMove(x, y);
			return m_mouseDragMoveCancel;
		}
		
		internal void DoOnMouseDragEnd(bool cancel)
		{
			OnMouseDragEnd(cancel);
		}

		protected virtual void PreFilterTemplateProperties(IDictionary properties)
		{
		}

		protected virtual void UpdateTemplateLayout(UIElementDesigner templateDesigner)
		{
		}

		/// <summary>
		/// LayoutToDesigner shares FromTemplateToParent's value, so the two are the same case in
		/// any switch.
		/// </summary>
		public enum ConvertTemplateBoundsType
		{
			FromTemplateToParent,
			FromParentToTemplate,
			LayoutToDesigner = FromTemplateToParent
		}

		/// <summary>
		/// A non-template element returns its bounds unchanged; a template asks its tree parent to
		/// convert them.
		/// </summary>
		protected Rectangle ConvertTemplateBounds(Rectangle bounds, ConvertTemplateBoundsType type)
		{
			UIElementDesigner parentDesigner = null;
			if (IsTemplate)
			{
				if ((parentDesigner = ((ITreeDesigner)this).Parent as UIElementDesigner) != null)
					bounds = parentDesigner.ConvertTemplateBounds(this, bounds, type);
			}
			return bounds;
		}

		/// <summary>
		/// Parent-side hook for a template child's bounds; this version ignores the child and just
		/// passes the bounds further up while this designer is itself a template.
		/// </summary>
		protected virtual Rectangle ConvertTemplateBounds(UIElementDesigner templateDesigner, Rectangle bounds, ConvertTemplateBoundsType type)
		{
			UIElementDesigner parentDesigner = null;
			if (IsTemplate)
			{
				if ((parentDesigner = ((ITreeDesigner)this).Parent as UIElementDesigner) != null)
					bounds = parentDesigner.ConvertTemplateBounds(this, bounds, type);
			}
			return bounds;
		}

		protected virtual void OnDataBindingsChanged(object sender, CollectionChangeEventArgs e)
		{
            // Refresh clears the whole map, while Add and Remove change one entry found by the
            // binding's PropertyName.
            if (e.Action == CollectionChangeAction.Refresh)
                DataBindingsDictionary.Clear();
            else
            {
                // A binding element without a PropertyName property is ignored.
                PropertyDescriptor pd = TypeDescriptor.GetProperties(e.Element)["PropertyName"];
                if (pd != null)
                {
                    string propName = pd.GetValue(e.Element) as string;
                    // Adding a second binding for the same property name replaces the first entry.
                    if (e.Action == CollectionChangeAction.Add)
                        DataBindingsDictionary[propName] = e.Element;
                    else
                        DataBindingsDictionary.Remove(propName);
                }
            }
		}

        /// <summary>
        /// Created on first access, so callers never get null before Dispose.
        /// </summary>
        public Dictionary<string, object> DataBindingsDictionary
        {
            get
            {
                if (m_dataBindingsDcitionary == null)
                    m_dataBindingsDcitionary = new Dictionary<string, object>();
                return m_dataBindingsDcitionary;
            }
        }
    }
}
