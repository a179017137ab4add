/*
 * Moves and resizes the selected designer elements when a selection glyph is dragged, working as a
 * capture behavior pushed onto the designer's BehaviorService. A left press on a SelectionGlyph
 * takes that glyph's selection rules and cursor, and gathers the selected components that have a
 * UIElementDesigner and are not locked. The first mouse move past the minimum drag size calls
 * BeginResize, which records each element's starting layout, size and rules, disables the adorners
 * and opens a designer transaction. Each later move applies the mouse offset, possibly snapped, to
 * each element's margins and sizes according to its alignment. It then draws 2-pixel frames on the
 * adorner window. Mouse up pushes the final values through property descriptors and commits the
 * transaction, and then always runs OnLoseCapture, which pops the behavior, releases the drawing
 * resources and cancels any transaction still open.
 */
namespace Renvaren.UIElements.Design.Behavior
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Drawing;
	using System.Runtime.CompilerServices;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;
	using System.Windows.Forms.Design.Behavior;

	/// <summary>
	/// Per-element state for one drag: the component, plus the layout, bounds size and selection
	/// rules captured by BeginResize. A resizeRules of None makes every rule test in OnMouseMove
	/// fail, so that element is left unchanged.
	/// </summary>
	internal struct ResizeComponent
	{
		/// <summary>
		/// The selected component, stored when the left button is pressed.
		/// </summary>
		public object resizeElement;
		public ElementLayout resizeLayout;
		public Size resizeSize;
		public SelectionRules resizeRules;
	}

	/// <summary>
	/// One feedback frame to paint on the adorner window: its rectangle in adorner window
	/// coordinates, and the background color that decides the frame's brush.
	/// </summary>
	internal struct ResizeBorder
	{
		public Rectangle region;
		/// <summary>
		/// Color of the parent element, or of the element itself when it has no parent designer; a
		/// dark color switches the frame to a light brush.
		/// </summary>
		public Color backColor;
	}

	/// <summary>
	/// Designer behavior that resizes and moves the selected UI elements.
	/// </summary>
	public class ResizeBehavior : System.Windows.Forms.Design.Behavior.Behavior
	{
		IServiceProvider		m_serviceProvider = null;
		BehaviorService			m_behaviorService = null;
		IMenuCommandService		m_menuService = null;
		
		/// <summary>
		/// True while this behavior is on the capture stack; every handler checks it, and
		/// OnLoseCapture clears it before popping the behavior.
		/// </summary>
		bool					m_pushedBehavior = false;
		/// <summary>
		/// Edges or move flag taken from the pressed glyph; each rule is applied only when both
		/// this and the element's own rules contain it.
		/// </summary>
		SelectionRules			m_targetResizeRules = SelectionRules.None;
		DesignerTransaction		m_resizeTransaction = null;			// undo transaction
		bool					m_initialResize = false;			// first resize operation?
		Point					m_initialPoint;						// initial mouse position
		Point					m_lastMouseLocation;				// previous mouse position. used to determine resize movement
		Cursor					m_cursor = Cursors.Default;			// behavior cursor
		bool					m_dragging = false;					// whether we started dragging or not.
		bool					m_mouseDrag = false;				// mouse drag operation
		Component				m_primaryElement = null;			// primary selection

		/// <summary>
		/// Elements taken part in the current gesture, filled in OnMouseDown and completed by
		/// BeginResize.
		/// </summary>
		ResizeComponent[]		m_resizeComponents = null;
		/// <summary>
		/// Adorner window graphics used to draw frames during the drag; it is disposed in
		/// OnLoseCapture.
		/// </summary>
		Graphics				m_graphics = null;
		/// <summary>
		/// Union of the frames painted on the previous move, kept so the next move can invalidate
		/// the parts no longer covered.
		/// </summary>
		Region					m_lastResizeRegion = null;
		/// <summary>
		/// Created only when snap lines are enabled; it adjusts the drag delta and draws the lines.
		/// </summary>
		SnapLineManager			m_snapLineManager = null; 

		public ResizeBehavior(IServiceProvider serviceProvider)
		{
			m_serviceProvider = serviceProvider;
		}

		#region System.Windows.Forms.Design.Behavior overrides
		/// <summary>
		/// Starts a gesture on a left press. The components are prepared only when the glyph
		/// carries resize or move rules. The behavior is pushed as capture on the first press only,
		/// and false is returned so other handling still sees the press.
		/// </summary>
		public override bool OnMouseDown(Glyph g, MouseButtons button, Point mouseLoc)
		{
			if (button != MouseButtons.Left) {
				// While this behavior is already capturing, presses of other buttons are reported
				// as handled; otherwise they pass through.
				return m_pushedBehavior;
			}
			
			m_targetResizeRules = SelectionRules.None;
			SelectionGlyph selectionGlyph = g as SelectionGlyph;
			if (selectionGlyph != null) {
				m_targetResizeRules = selectionGlyph.SelectionRules;
				m_cursor = selectionGlyph.HitTestCursor;
			}

			if (m_targetResizeRules != SelectionRules.None)
			{
				// Without a selection service there is nothing to resize, so the press is not
				// captured at all.
				ISelectionService ssvc = (ISelectionService) m_serviceProvider.GetService(typeof(ISelectionService));
				if (ssvc == null) {
					return false;
				}

				// initialize resize process
				m_initialPoint = mouseLoc;
				// Both points start at the press position: the initial point is the origin of
				// every delta, and the last location lets OnMouseMove skip moves that report the
				// same point.
				m_lastMouseLocation = mouseLoc;

				// Remembered for the status rectangle and as the reference element of the snap
				// line manager.
				m_primaryElement = ssvc.PrimarySelection as Component;
				
				// get components
				IDesignerHost designerHost = m_serviceProvider.GetService(typeof(IDesignerHost)) as IDesignerHost;
				ArrayList resizeElements = new ArrayList();

				// test if they are valid
				foreach (object component in ssvc.GetSelectedComponents()) {
					// Only Component instances whose designer is a UIElementDesigner take part;
					// any other selected object is ignored.
					if (component is Component) {
						// this component has to have UIElementDesigner
						UIElementDesigner elementDesigner = designerHost.GetDesigner((IComponent) component) as UIElementDesigner;
						if (elementDesigner != null) {
							// Locked == true -> do not add it for resizing
							PropertyDescriptor lockedProperty = TypeDescriptor.GetProperties(component)["Locked"];
							// A component with no Locked property counts as unlocked; a Locked
							// value of true keeps it out of the drag.
							if (lockedProperty == null || !(bool) lockedProperty.GetValue(component)) {
								resizeElements.Add(component);
							}
						}
					}
				}

				// Selections with no eligible element end the press here, before the behavior is
				// pushed.
				if (resizeElements.Count == 0) {
					return false;
				}

				// ok, got something to resize
				m_resizeComponents = new ResizeComponent[resizeElements.Count];
				// Only the element is set now; the layout, size and rules are filled by
				// BeginResize once the drag really starts.
				for (int i = 0; i < resizeElements.Count; i++) {
					m_resizeComponents[i].resizeElement = resizeElements[i];
				}
			}

			if (!m_pushedBehavior) {
				m_pushedBehavior = true;
				// Uses the lazily fetched BehaviorService property, so the service provider must
				// supply a BehaviorService.
				BehaviorService.PushCaptureBehavior(this);
			}

			m_mouseDrag = true;
			// Hook for derived classes, called on every press that gets this far.
			OnMouseDragBegin(mouseLoc.X, mouseLoc.Y);
			
			return false;
		}

		/// <summary>
		/// Applies one drag step. It returns false before the drag threshold is crossed or when
		/// there are no elements, and true otherwise, including when the mouse has not moved.
		/// </summary>
		public override bool OnMouseMove(Glyph g, MouseButtons button, Point mouseLoc)
		{
			if (!m_pushedBehavior) {
				return false;
			}

			// A derived class can veto a step by returning false from OnMouseDragMove; nothing is
			// then changed for that move.
			if (m_mouseDrag && !OnMouseDragMove(mouseLoc.X, mouseLoc.Y)) {
				return false;
			}

			IDesignerHost designerHost = m_serviceProvider.GetService(typeof(IDesignerHost)) as IDesignerHost;
			
			if (mouseLoc != m_lastMouseLocation) {
				// Only start dragging if thhe user has moved the mouse a minimum amount. This prevents
				// random resize operations
				if (!m_dragging) {
					// The drag starts only when the mouse leaves a box of MinDragSize around the
					// press point on either axis. For example, with a 4 by 4 minimum, moving 3
					// right and 2 down is ignored, while moving 5 right starts the drag.
					if (Math.Abs(m_initialPoint.X - mouseLoc.X) <= Utils.MinDragSize.Width &&
						Math.Abs(m_initialPoint.Y - mouseLoc.Y) <= Utils.MinDragSize.Height) {
						return false;
					}

					// start resizing and open a transaction around the operation.
					BeginResize();

					// Set after BeginResize, so the m_dragging test further down is true on this
					// first step and the start values are already stored.
					m_dragging = true;

					// Indicate that we are currently resizing an object.
					OnBeginMoveResize(EventArgs.Empty);
				}
				
				// Reached also when the press was on a glyph without rules; the drag flag stays
				// set, but nothing is resized.
				if (m_resizeComponents == null || m_resizeComponents.Length == 0) {
					return false;
				}

				// The designer of the first stored element supplies the container that is
				// invalidated and updated for all elements.
				UIElementDesigner elementDesignerOfPrimary = designerHost.GetDesigner((IComponent) m_resizeComponents[0].resizeElement) as UIElementDesigner;

				// mouse coordinates are relative to the window; the offset is always computed
				// from the point where the mouse was pressed.
				
				// store current point
				m_lastMouseLocation = mouseLoc;

				// For each component that we are to resize, we initialize a coresponding
				// set of new properties representing the target size.

				ResizeBorder[] newRegions = new ResizeBorder[m_resizeComponents.Length];

				// The delta is the total offset from the press point, not the step since the last
				// move. It is added to the size stored at drag start, so with a starting width of
				// 100 and the mouse 12 px right of the press point, the new width is 112.
				Point resizeDelta = new Point(mouseLoc.X - m_initialPoint.X, mouseLoc.Y - m_initialPoint.Y);
				if (m_snapLineManager != null) {
					// The snap line manager may replace the delta so that edges line up with snap
					// lines; the result is used for every element.
					resizeDelta = m_snapLineManager.ComputeSnapLines(m_targetResizeRules, resizeDelta);
				}

			                for (int i = 0; i < m_resizeComponents.Length; i++) 
			                {
			                    IComponent component = m_resizeComponents[i].resizeElement as IComponent;
			                    // we have to have the design host and component
			                    if (designerHost != null && component != null) 
			                    {
				                    // get control designer
				                    UIElementDesigner elementDesigner = designerHost.GetDesigner(component) as UIElementDesigner;
			                        // Elements whose designer is missing or of another type are
			                        // skipped, and their frame slot stays empty.
			                        if (elementDesigner != null && elementDesigner is UIElementDesigner)
			                        {
				                        SelectionRules resizeRules = m_resizeComponents[i].resizeRules;
                                        ElementLayout resizeLayout = m_resizeComponents[i].resizeLayout;
                                        Size   resizeSize = m_resizeComponents[i].resizeSize;

				                        // Bottom edge: margins change only where the bottom is
				                        // anchored. For example, dragging 5 px down with Center
				                        // alignment adds 10 to Height, because the element grows
				                        // on both sides around its centre. With Stretch, only
				                        // BottomMargin drops by 5.
				                        if ((m_targetResizeRules & SelectionRules.BottomSizeable) != 0 && (resizeRules & SelectionRules.BottomSizeable) != 0) {
					                        // we can resize at the bottom
					                        resizeSize.Height += resizeDelta.Y;

					                        switch (resizeLayout.VerticalAlignment) 
					                        {
						                        case VAlignment.Top:
							                        resizeLayout.Height += resizeDelta.Y;
							                        break;
						                        case VAlignment.Center:
							                        resizeLayout.Height += 2 * resizeDelta.Y;
							                        break;
						                        case VAlignment.Bottom:
							                        resizeLayout.BottomMargin -= resizeDelta.Y;
							                        resizeLayout.Height += resizeDelta.Y;
							                        break;
						                        case VAlignment.Stretch:
							                        resizeLayout.BottomMargin -= resizeDelta.Y;
							                        break;
					                        }						
				                        }
				                        
				                        // Top edge: Top-aligned elements move their top margin and
				                        // shrink by the same amount. For example, dragging 5 px
				                        // down gives TopMargin +5 and Height -5. Center alignment
				                        // changes Height by twice the delta.
				                        if ((m_targetResizeRules & SelectionRules.TopSizeable) != 0 && (resizeRules & SelectionRules.TopSizeable) != 0) {
					                        // we can resize at the top
					                        switch (resizeLayout.VerticalAlignment) 
					                        {
						                        case VAlignment.Top:
							                        resizeLayout.TopMargin += resizeDelta.Y;
							                        resizeLayout.Height -= resizeDelta.Y;
							                        break;
						                        case VAlignment.Center:
							                        resizeLayout.Height -= 2 * resizeDelta.Y;
							                        break;
						                        case VAlignment.Bottom:
							                        resizeLayout.Height -= resizeDelta.Y;
							                        break;
						                        case VAlignment.Stretch:
							                        resizeLayout.TopMargin += resizeDelta.Y;
							                        break;
					                        }						
				                        }

				                        // Right edge, mirroring the bottom edge on the horizontal
				                        // axis. For example, with Right alignment, a 6 px drag
				                        // right gives RightMargin -6 and Width +6.
				                        if ((m_targetResizeRules & SelectionRules.RightSizeable) != 0 && (resizeRules & SelectionRules.RightSizeable) != 0) {
					                        // we can resize at the right
					                        resizeSize.Width += resizeDelta.X;

					                        switch (resizeLayout.HorizontalAlignment) 
					                        {
						                        case HAlignment.Left:
							                        resizeLayout.Width += resizeDelta.X;
							                        break;
						                        case HAlignment.Center:
							                        resizeLayout.Width += 2 * resizeDelta.X;
							                        break;
						                        case HAlignment.Right:
							                        resizeLayout.RightMargin -= resizeDelta.X;
							                        resizeLayout.Width += resizeDelta.X;
							                        break;
						                        case HAlignment.Stretch:
							                        resizeLayout.RightMargin -= resizeDelta.X;
							                        break;
					                        }						
				                        }
				                        
				                        // Left edge, mirroring the top edge. With Stretch, only
				                        // LeftMargin changes, and the width follows from the
				                        // margins.
				                        if ((m_targetResizeRules & SelectionRules.LeftSizeable) != 0 && (resizeRules & SelectionRules.LeftSizeable) != 0) {
					                        // we can resize at the left
					                        switch (resizeLayout.HorizontalAlignment) 
					                        {
						                        case HAlignment.Left:
							                        resizeLayout.LeftMargin += resizeDelta.X;
							                        resizeLayout.Width -= resizeDelta.X;
							                        break;
						                        case HAlignment.Center:
							                        resizeLayout.Width -= 2 * resizeDelta.X;
							                        break;
						                        case HAlignment.Right:
							                        resizeLayout.Width -= resizeDelta.X;
							                        break;
						                        case HAlignment.Stretch:
							                        resizeLayout.LeftMargin += resizeDelta.X;
							                        break;
					                        }						
				                        }

				                        // Moving only shifts margins. The margin opposite the
				                        // anchored side is set to 0, and Center alignment has no
				                        // case here, so a centred element is not shifted on that
				                        // axis.
				                        if ((m_targetResizeRules & SelectionRules.Moveable) != 0 && (resizeRules & SelectionRules.Moveable) != 0) {
					                        // move the element by shifting its margins
					                        switch (resizeLayout.HorizontalAlignment) 
					                        {
						                        case HAlignment.Left:
							                        resizeLayout.LeftMargin += resizeDelta.X;
							                        resizeLayout.RightMargin = 0;
							                        break;
						                        case HAlignment.Right:
							                        resizeLayout.LeftMargin = 0;
							                        resizeLayout.RightMargin -= resizeDelta.X;
							                        break;
						                        case HAlignment.Stretch:
							                        resizeLayout.LeftMargin += resizeDelta.X;
							                        resizeLayout.RightMargin -= resizeDelta.X;
							                        break;
					                        }
				
					                        switch (resizeLayout.VerticalAlignment) 
					                        {
						                        case VAlignment.Top:
							                        resizeLayout.TopMargin += resizeDelta.Y;
							                        resizeLayout.BottomMargin = 0;
							                        break;
						                        case VAlignment.Bottom:
							                        resizeLayout.TopMargin = 0;
							                        resizeLayout.BottomMargin -= resizeDelta.Y;
							                        break;
						                        case VAlignment.Stretch:
							                        resizeLayout.TopMargin += resizeDelta.Y;
							                        resizeLayout.BottomMargin -= resizeDelta.Y;
							                        break;
					                        }						
				                        }

				                        // The new values are applied only once the drag has
				                        // started; this test comes after the threshold check
				                        // above.
				                        if (m_dragging) 
				                        {
					                        // store current size (relative to container)
					                        Rectangle r = elementDesigner.BoundsInContainer;

					                        PropertyDescriptorCollection props = TypeDescriptor.GetProperties(component);
					                        
					                        // The root component, or any component without a
					                        // Layout property, is resized through its Size
					                        // property, which uses the size computed above.
					                        if (props["Layout"] == null || designerHost.RootComponent == component) {
						                        // Root component usually has no Layout property, so we use Location and Size, but  we have to force it
						                        // through properties, because we don't know the real type of the root component.
						                        if (m_initialResize) {
							                        PropertyDescriptor sizeProperty = props["Size"];
							                        if (sizeProperty != null) {
								                        sizeProperty.SetValue(component, resizeSize);
							                        }
						                        } else {
							                        // Later steps set Size through ReflectionHelper by
							                        // name instead of through the descriptor.
							                        ReflectionHelper.SetProperty(component, "Size", resizeSize);
						                        }
					                        } else {
						                        // modify control's layout
						                        // the first change goes through the property descriptor, later
						                        // changes are set directly on the designer.
						                        if (m_initialResize) {
							                        PropertyDescriptor layoutProperty = props["Layout"];
							                        if (layoutProperty != null) {
								                        layoutProperty.SetValue(component, resizeLayout);
							                        }
						                        } else {
							                        // Later steps assign the layout straight to the
							                        // designer; OnMouseUp then compares it against the
							                        // starting layout.
							                        elementDesigner.ComponentLayout = resizeLayout;
						                        }
					                        }

					                        // invalidate old and new area
					                        elementDesignerOfPrimary.ElementContainer.Invalidate(Rectangle.Union(r, elementDesigner.BoundsInContainer));
				                        }
				                        


				                        // Frames are collected only when adorner window graphics
				                        // were obtained in BeginResize.
				                        if (m_graphics != null) {
					                        // get the parent's control-to-glyph offset and normalize it to point at
					                        // the upper left hand corner of the component we are resizing
					                        Point canvasOffset = BehaviorService.ControlRectInAdornerWindow(elementDesigner.ElementContainer).Location;

					                        Rectangle newClipRect = elementDesigner.BoundsInContainer;
					                        newClipRect.Offset(canvasOffset.X, canvasOffset.Y);

					                        // Find out parent element and its background color
					                        UIElementDesigner parentElementDesigner = null;
					                        if (elementDesigner.ParentElement != null)
						                        if (elementDesigner.ParentElement != null)
							                        parentElementDesigner = designerHost.GetDesigner((IComponent) elementDesigner.ParentElement) as UIElementDesigner;

					                        // Starts from the element's own color, and is replaced
					                        // by the parent's color when the parent has a
					                        // UIElementDesigner.
					                        Color parentColor = elementDesigner.BackColor;
					                        if (parentElementDesigner != null) {
						                        parentColor = parentElementDesigner.BackColor;
					                        }

					                        // now save new border
					                        newRegions[i] = new ResizeBorder();
					                        newRegions[i].region = newClipRect;
					                        newRegions[i].backColor = parentColor;
				                        }

				                        // update the status rectangle
				                        if (component == m_primaryElement && MenuService != null) {
					                        MenuCommand statusCommand = MenuService.FindCommand(MenuCommands.SetStatusRectangle);
					                        if (statusCommand != null) {
						                        statusCommand.Invoke(elementDesigner.Bounds);
					                        }
				                        }
			                        }
			                    }
			                }
			                
			                // refresh element
			                elementDesignerOfPrimary.ElementContainer.Update();


			                // draw regions and subtract new borders
			                if (m_graphics != null)
			                {
				                // subtract the new borders from old ones that we alread have set
				                Region rgn = null;
				                // The previous frames are cloned before the original is disposed;
				                // the parts that the new frames do not cover are invalidated
				                // below.
				                if(m_lastResizeRegion!=null)
				                {
					                rgn = (Region)m_lastResizeRegion.Clone();
					                m_lastResizeRegion.Dispose();
				                }

				                // Rebuilt from scratch below, holding only the frames painted on
				                // this step.
				                m_lastResizeRegion = null;

				                // paint new one
				                for (int i = 0; i < newRegions.Length; i++) 
				                {
					                // Slots left at their default, for skipped elements, have an
					                // empty rectangle and are not painted.
					                if (newRegions[i].region != Rectangle.Empty) 
					                {
						                Color parentColor = newRegions[i].backColor;
						                Region newResizeRegion = new Region(newRegions[i].region);
						                try
						                {
							                // Removing the rectangle shrunk by 2 on every side
							                // leaves a 2-pixel frame. For a 100 by 40 rectangle,
							                // the inner 96 by 36 part is cut out.
							                newResizeRegion.Exclude(Rectangle.Inflate(newRegions[i].region, -2, -2));
							    
							                Brush regionBrush = SystemBrushes.ControlDarkDark;
							                // Brightness below 0.5 marks a dark background, so the
							                // light brush keeps the frame visible; an empty color
							                // keeps the dark brush.
							                if (parentColor != Color.Empty && parentColor.GetBrightness() < 0.5f) 
							                {
								                regionBrush = SystemBrushes.ControlLight;
							                }


							                m_graphics.FillRegion(regionBrush, newResizeRegion);

							                if (rgn!=null)
							                {
								                // Parts of old frames now covered by a new frame are
								                // not invalidated, because they were just repainted.
								                rgn.Exclude(newResizeRegion);
							                }

							                if (m_lastResizeRegion == null) 
							                {
								                // A clone is stored, because newResizeRegion is
								                // disposed in the finally block.
								                m_lastResizeRegion = (Region)newResizeRegion.Clone();
							                } 
							                else 
							                {
								                m_lastResizeRegion.Union(newResizeRegion);
							                }
						                }
						                finally
						                {
							                if (newResizeRegion!=null)
								                ((IDisposable)newResizeRegion).Dispose();
						                }
					                }
				                }

				                if (rgn!=null)
				                {
					                // Invalidating what remains of the old frames lets the
					                // behavior service repaint those areas and erase stale
					                // outlines.
					                BehaviorService.Invalidate(rgn);
					                rgn.Dispose();
				                }
				                rgn = null;

				                if (m_snapLineManager != null) {
					                // Snap lines are drawn after the frames, so they appear on
					                // top.
					                m_snapLineManager.DrawSnapLines(m_graphics);
				                }
			                }

			                newRegions = null;
			                // Every step after the first writes values directly instead of through
			                // descriptors.
			                m_initialResize = false;
		                }
		            
		                return true;   
	                }

	                /// <summary>
	                /// Ends the gesture: final values are pushed through descriptors, the
	                /// transaction is committed, and the finally block runs OnLoseCapture even when
	                /// a step throws.
	                /// </summary>
	                public override bool OnMouseUp(Glyph g, MouseButtons button) 
	                {
		                try 
		                {
			                // Runs only when a drag passed the threshold; a plain click changes
			                // nothing.
			                if (m_dragging && m_resizeComponents != null && m_resizeComponents.Length > 0) 
			                {
				                // if we resized the control, finish the transaction
				                IDesignerHost designerHost = m_serviceProvider.GetService(typeof(IDesignerHost)) as IDesignerHost;
                        
				                for (int i = 0; i < m_resizeComponents.Length; i++) 
				                {
					                IComponent component = m_resizeComponents[i].resizeElement as IComponent;
					                // we have to have the design host and component
					                if (designerHost != null && component != null) 
					                {
						                // get control designer
						                UIElementDesigner elementDesigner = designerHost.GetDesigner(component) as UIElementDesigner;
						                if (elementDesigner != null && elementDesigner is UIElementDesigner)
						                {
							                PropertyDescriptorCollection props = TypeDescriptor.GetProperties(component);
							                if (props["Layout"] == null || designerHost.RootComponent == component) 
							                {
								                // Root component usually has no Layout property, so we use Location and Size, but  we have to force it
								                // through properties, because we don't know the real type of the root component.
								                PropertyDescriptor sizeProperty = props["Size"];
								                if (sizeProperty != null) 
								                {
									                // The size is read back from the component and set
									                // again through the descriptor when it differs from
									                // the starting size. This applies the final value
									                // through the descriptor, which notifies the
									                // designer's change service for sited components.
									                Size newSize = (Size)sizeProperty.GetValue(component);
									                if (newSize != m_resizeComponents[i].resizeSize) 
									                {
										                sizeProperty.SetValue(component, newSize);
									                }
								                }
							                } 
							                else 
							                {
								                PropertyDescriptor layoutProperty = props["Layout"];
								                if (elementDesigner != null && layoutProperty != null) 
								                {
									                // The designer's current layout is applied through
									                // the Layout descriptor only when it differs from
									                // the layout captured in BeginResize.
									                if (elementDesigner.ComponentLayout != m_resizeComponents[i].resizeLayout) 
									                {
										                layoutProperty.SetValue(component, elementDesigner.ComponentLayout);
									                }
								                }
							                }
						                }
					                }
				                }
			                }

			                if (m_mouseDrag) {
				                // False marks a normal end; OnLoseCapture passes true only if the
				                // drag flag is still set, which does not happen after this point.
				                OnMouseDragEnd(false);
			                }

			                m_mouseDrag = false;

			                if (m_resizeTransaction != null) 
			                {
				                // The field is cleared before committing, so the cancel step in
				                // OnLoseCapture does not touch a transaction that was already
				                // committed.
				                DesignerTransaction newTransaction = m_resizeTransaction;
				                m_resizeTransaction =null;
				                using (newTransaction)
					                newTransaction.Commit();
			                }
		                }
		                finally
		                {
			                // Runs on success and failure alike, so the behavior is always popped
			                // and its resources released.
			                OnLoseCapture(g, EventArgs.Empty);
		                }

		                return false;
	                }

	                /// <summary>
	                /// Tears down the gesture; it is called from OnMouseUp and when capture is lost
	                /// another way. A transaction still open here was not committed, so it is
	                /// cancelled.
	                /// </summary>
	                public override void OnLoseCapture(Glyph g, EventArgs e) 
	                {
		                if (m_pushedBehavior)
		                {
			                // Cleared first, so a repeated call skips the popping and event steps.
			                m_pushedBehavior = false;
			                if (BehaviorService != null) 
			                {
				                // we've got active drag, lets tell the
				                // UIElementDesigner that the resize is over
				                if (m_dragging) 
				                {
					                m_dragging = false;	
					                // EndMoveResize is raised only when BeginMoveResize was raised
					                // for this drag.
					                OnEndMoveResize(EventArgs.Empty);
					                // refresh glyphs
					                BehaviorService.Invalidate();
				                }

				                // re-enable all adorners
				                foreach (Adorner adorner in BehaviorService.Adorners) 
				                {
					                // Undoes the disabling done in BeginResize.
					                adorner.Enabled = true;
				                }

				                // pop resize behavior
				                BehaviorService.PopBehavior(this);
				
				                if (m_lastResizeRegion != null) 
				                {
					                m_lastResizeRegion.Dispose();
				                }
				                m_lastResizeRegion = null;
			                }

   			                if (m_mouseDrag) {
				                // True tells the hook the drag ended without going through mouse
				                // up.
				                OnMouseDragEnd(true);
			                }

			                m_mouseDrag = false;
		                }

		                if (m_graphics != null) {
			                // The graphics and snap line manager are released even when the
			                // behavior was not pushed, and the fields are cleared for the next
			                // drag.
			                m_graphics.Dispose();
		                }
		                m_graphics = null;

		                if (m_snapLineManager != null) {
			                m_snapLineManager.Dispose();
		                }
		                m_snapLineManager = null;

		                // abort resize operation
		                
		                if (m_resizeTransaction != null) 
		                {
			                // Cancelling the transaction rolls back the changes made through it
			                // during an aborted drag.
			                DesignerTransaction newTransaction = m_resizeTransaction;
			                m_resizeTransaction = null;
			                using (newTransaction)
				                newTransaction.Cancel();
		                }
	                }

	                /// <summary>
	                /// Hooks for derived classes; the base versions do nothing, and the move hook
	                /// allows every step.
	                /// </summary>
	                protected virtual void OnMouseDragBegin(int x, int y) {}
	                
	                protected virtual bool OnMouseDragMove(int x, int y) {
		                return true;
	                }
	                
	                protected virtual void OnMouseDragEnd(bool cancel) {}

	                /// <summary>
	                /// the cursor associated with this behavior
	                /// </summary>
	                public override Cursor Cursor
	                {
		                // Set from the pressed glyph's HitTestCursor and kept until the next press
		                // on a selection glyph.
		                get {return m_cursor;}
	                }
	        #endregion

	        #region Service properties

	                public BehaviorService BehaviorService
	                {
		                get 
		                {
			                // get behavior service
			                if (m_behaviorService == null) {
				                // Cached after the first successful lookup; while the provider
				                // returns none, each access asks again.
				                m_behaviorService = m_serviceProvider.GetService(typeof(BehaviorService)) as BehaviorService;
			                }
			                return m_behaviorService;
		                }
	                }

		        #endregion	

				#region Events
				/// <summary>
				/// Backing delegate; the public accessors lock on this instance through
				/// MethodImplOptions.Synchronized.
				/// </summary>
				event EventHandler BeginMoveResizeEvent;
				/// <summary>
				/// An event fired when MouseMove event occurs after the resizing is initialized.
				/// </summary>
				public event EventHandler BeginMoveResize
				{
					[MethodImpl(MethodImplOptions.Synchronized)]
					add 
					{
						BeginMoveResizeEvent += value;
					}
					[MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
					remove 
					{
						BeginMoveResizeEvent -= value;
					}
				}
				/// <summary>
				/// Fires BeginMoveResize event
				/// </summary>
				/// <param name="e"><see cref="EventArgs">EventArgs</see></param>
				protected virtual void OnBeginMoveResize(EventArgs e)
				{
					// Raised once per drag, on the first move past the threshold.
					if (BeginMoveResizeEvent != null) BeginMoveResizeEvent(this, e);
				}

				event EventHandler EndMoveResizeEvent;
				/// <summary>
				/// An event fired when MouseUp event occurs after the resizing is initialized.
				/// </summary>
				public event EventHandler EndMoveResize
				{
					[MethodImpl(MethodImplOptions.Synchronized)]
					add 
					{
						EndMoveResizeEvent += value;
					}
					[MethodImpl(MethodImplOptions.Synchronized)]
					remove 
					{
						EndMoveResizeEvent -= value;
					}
				}
				/// <summary>
				/// Fires EndMoveResize event
				/// </summary>
				/// <param name="e"><see cref="EventArgs">EventArgs</see></param>
				protected virtual void OnEndMoveResize(EventArgs e)
				{
					// Raised from OnLoseCapture when a started drag ends, whether it was committed
					// or cancelled.
					if (EndMoveResizeEvent != null) EndMoveResizeEvent(this, e);
				}
		        #endregion
				
	        #region Services

	                /// <summary>
	                /// Returns null instead of throwing when no service provider was given.
	                /// </summary>
	                public object GetService(Type serviceType)
	                {
		                if (m_serviceProvider != null) {
			                return m_serviceProvider.GetService(serviceType);
		                }
		                return null;
	                }

		        #endregion

		        #region Properties
		        protected IMenuCommandService MenuService {
			        get {
				        if (m_menuService == null) {
					        // Fetched once and cached; OnMouseMove checks it for null before using
					        // it.
					        m_menuService = (IMenuCommandService)m_serviceProvider.GetService(typeof(IMenuCommandService));
				        }
				        return m_menuService;
			        }
		        }
		        #endregion

	        #region private methods

	                /// <summary>
	                /// Prepares a drag on its first move past the threshold. It records each
	                /// element's layout, bounds size and rules, and disables the adorners. It then
	                /// opens the transaction, takes the adorner window graphics and, when enabled,
	                /// creates the snap line manager.
	                /// </summary>
	                private void BeginResize() {
		                IDesignerHost designerHost = m_serviceProvider.GetService(typeof(IDesignerHost)) as IDesignerHost;

		                // A press without rules leaves no element list, so nothing is prepared.
		                if (m_resizeComponents == null) {
			                return;
		                }

		                ArrayList resizeElements = new ArrayList(m_resizeComponents.Length);

		                // keep store of initial component layouts in case we cancel resizing operations
		                for (int i = 0; i < m_resizeComponents.Length; i++) {
			                // do not forget to test resizeability
			                UIElementDesigner elementDesigner = designerHost.GetDesigner(m_resizeComponents[i].resizeElement as IComponent) as UIElementDesigner;
			                if (elementDesigner != null) {
				                // These start values feed every later step, because each step adds
				                // the total delta from the press point to them.
				                m_resizeComponents[i].resizeLayout = elementDesigner.ComponentLayout;
				                m_resizeComponents[i].resizeSize = elementDesigner.Bounds.Size;
				                m_resizeComponents[i].resizeRules = elementDesigner.SelectionRules;
				                resizeElements.Add(m_resizeComponents[i].resizeElement);
			                } else {
				                // An element whose designer is gone is excluded through empty
				                // rules and is also left out of the snap line list.
				                m_resizeComponents[i].resizeRules = SelectionRules.None;
			                }
		                }

		                // disable all adorners
		                foreach (Adorner adorner in BehaviorService.Adorners) 
		                {
			                // Adorners stay disabled for the whole drag, until OnLoseCapture
			                // enables them again.
			                adorner.Enabled = false;
		                }

		                // open a transaction around the resize operation

		                if (designerHost != null) m_resizeTransaction = designerHost.CreateTransaction("UIElementResizeBehavior");

		                // Obtained once per drag and disposed in OnLoseCapture.
		                m_graphics = BehaviorService.AdornerWindowGraphics;

		                if (Utils.UseSnapLines(designerHost)) 
		                {
			                UIElementDesigner elementDesigner = designerHost.GetDesigner(m_primaryElement) as UIElementDesigner;
			                if (elementDesigner != null) 
			                {
				                // Built around the primary selection's designer and only the
				                // elements being resized; if the primary element has no
				                // UIElementDesigner, no snap lines are used.
				                m_snapLineManager = new SnapLineManager(designerHost, elementDesigner, resizeElements);
			                }
		                }

		                // The first step after this writes values through the property
		                // descriptors.
		                m_initialResize = true;
	                }
		        #endregion
	}
}
