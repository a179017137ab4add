/*
 * Hosts a lazily created collection of child elements inside a scrollable view, and keeps their
 * layout, document size, state flags and input routing in step with the panel. Layout runs through
 * Rearrange: RearrangeElements guards against re-entry, and SetDocumnetSize calls OnRearrange to
 * place the children and size the document. SetDocumnetSize then picks the touch scroll direction
 * and clears the RearrangePanel flag that marks pending layout work. Size, font, scale, layout and
 * child add or remove events set that flag or call Rearrange directly, while enabled, visible,
 * theme, appearance and template changes are pushed down to the children. Mouse input is
 * hit-tested on MouseDown, and the chosen element keeps receiving move, click and up events until
 * MouseUp clears it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using Renvaren.UIElements.Controls;
using Renvaren.UIElements.Themes;
using Renvaren.UIElements.Design;
using Renvaren.UIElements.Internals;
using static Renvaren.UIElements.Internals.DrawObjects;

namespace Renvaren.UIElements
{
	/// <summary>
    /// Element class with support for containing child elements.
	/// </summary>
	[Designer(typeof(UIPanelDesigner))]
    public class UIPanel : UIScrollView
	{
		/// <summary>
		/// Created on the first read of Children. Null means no collection was ever requested, and
		/// HasChildren and the loops below treat null as empty without creating it.
		/// </summary>
		private UIElementCollection m_children;
		/// <summary>
		/// Element chosen in OnMouseDown that receives the rest of the press (move, click, up).
		/// Null routes those events to the base view. MouseUp and Dispose reset it.
		/// </summary>
		private UIElement m_activeChild;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public UIPanel()
            : base()
		{
            // IsFocusable is named only in the second set, which acts as the mask, so a new panel
            // is not focusable. Clipping, rearrange-on-child-change, layout-updated and a pending
            // rearrange are switched on.
            SetFlags(ElementInternalFlags.ClipContent |
                ElementInternalFlags.RearrangeOnChildLayoutChanged |
                ElementInternalFlags.LayoutUpdated |
                ElementInternalFlags.RearrangePanel,
                ElementInternalFlags.IsFocusable |
                ElementInternalFlags.ClipContent |
                ElementInternalFlags.RearrangeOnChildLayoutChanged |
                ElementInternalFlags.LayoutUpdated |
                ElementInternalFlags.RearrangePanel);
		}
        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="src">Source element.</param>
		public UIPanel (UIScrollView src) : base(src)
		{
            // Same flag setup as the default constructor, applied after the base copy, so the
            // copied element ends up as a non-focusable panel with a rearrange pending.
            SetFlags(ElementInternalFlags.ClipContent |
                ElementInternalFlags.RearrangeOnChildLayoutChanged |
                ElementInternalFlags.LayoutUpdated |
                ElementInternalFlags.RearrangePanel,
                ElementInternalFlags.IsFocusable |
                ElementInternalFlags.ClipContent |
                ElementInternalFlags.RearrangeOnChildLayoutChanged |
                ElementInternalFlags.LayoutUpdated |
                ElementInternalFlags.RearrangePanel);
		}
		/// <summary>
        /// Release resources used by the element.
		/// </summary>
		/// <param name="disposing">True if control is being disposed manually.</param>
		protected override void Dispose(bool disposing)
		{
			// Set first because OnControlRemoved checks it: on a disposed panel it only notifies
			// the host and listeners, instead of resetting the child and rearranging.
			m_isDisposed = true;
			m_activeChild = null;
			// From the finalizer (disposing false) the children, finalized on their own, are not
			// touched: their fonts and brushes may already be gone.
			if (disposing && m_children != null)
			{
				m_children.DisposeAndClear();
				m_children = null;
			}
			base.Dispose (disposing);
		}
        /// <summary>
        /// Rebinds this panel to a host control and parent, then hands the same host to the
        /// children with this panel as their parent, so the whole subtree follows the panel.
        /// </summary>
        internal override void SetContainer(UIElementControl control, UIControl parent)
        {
            base.SetContainer(control, parent);
            if (m_children != null) 
            {
                m_children.SetContainer(control, this);
            }
        }
        /// <summary>
        /// Scale children when the control size changed.
        /// </summary>
        protected virtual bool ScaleChildren { get { return true; } }

        /// <summary>
        /// Children are scaled before the panel itself. ValidAutoSize is cleared so a cached auto
        /// size is not reused at the old scale, and a pending rearrange then runs without
        /// invalidating.
        /// </summary>
        internal override void Scale(SizeF factor, BoundsSpecified specified)
        {
            if (m_children != null && ScaleChildren)
                m_children.Scale(factor, specified);
            SetFlags(ElementInternalFlags.ValidAutoSize, false);
            base.Scale(factor, specified);
            if (HasFlags(ElementInternalFlags.RearrangePanel))
                Rearrange(false);
        }

		protected internal override void OnFontChanged(UIElement fontOwner, Font font)
		{
			// Painting is locked while the panel and every child apply the new font, so no repaint
			// happens against half-updated fonts. The lock is lifted once, and a single rearrange
			// and invalidate follow.
			if (ElementContainer != null)
				ElementContainer.PaintLocked = true;
			base.OnFontChanged (fontOwner, font);
			if (m_children != null)
				m_children.OnFontChanged (fontOwner, font);
			if (ElementContainer != null)
			{
				ElementContainer.PaintLocked = false;
				// With layout suspended the paint lock is still released, but neither the
				// rearrange nor the invalidate runs here.
				if (!IsLayoutSuspended)
				{
					if (HasFlags(ElementInternalFlags.RearrangePanel))
						Rearrange(false);
					Invalidate();
				}
			}
		}
        /// <summary>
        /// Gets the element default (initial) size.
        /// </summary>
		internal protected override Size DefaultSize
        {
            get
            {
                return new Size(200, 200);
            }
        }
		/// <summary>
        /// Gets the desired size of the control.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public override Size DesiredSize
		{
			get
			{
                // Recomputes the document only when a rearrange is pending. SetDocumnetSize clears
                // that flag, so repeated reads reuse the last DocumentSize.
                if (HasFlags(ElementInternalFlags.RearrangePanel))
                    SetDocumnetSize();
                return CorrectMeasure(DocumentSize);
			}
		}
		/// <summary>
		/// Collection of child elements.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Browsable(false)]
        public UIElementCollection Children
		{
			get
			{
                // Reading Children allocates the collection through the overridable factory, so
                // derived panels can supply their own collection type. Use HasChildren to test for
                // children without allocating.
                if (m_children == null)
                    m_children = CreateElementCollection();
                return m_children;
			}
		}
		/// <summary>
		/// checks if panel has any children
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public bool HasChildren
		{
			get
			{
				return m_children != null && m_children.Count > 0;
			}
		}
		/// <summary>
		/// notify children
		/// </summary>
        protected internal override void OnEnabledChanged()
        {
            if (m_children != null)
            {
                // Each child gets ParentDisabled as the inverse of the panel's Enabled before its
                // own handler runs, so the child sees the new parent state when it updates.
                bool enabled = Enabled;
                foreach (UIElement element in m_children)
                {
                    element.SetFlags(ElementInternalFlags.ParentDisabled, !enabled);
                    element.OnEnabledChanged();
                }
            }
        }
        /// <summary>
        /// Notify children.
        /// </summary>
        /// <param name="e"></param>
        protected internal override void OnVisibleChanged(EventArgs e)
		{
			if (m_children != null)
			{
                // Children get ParentHidden and their own notification before the panel's base
                // handler runs.
                bool visible = Visible;
				foreach (UIElement element in m_children)
				{
					element.SetFlags(ElementInternalFlags.ParentHidden, !visible);
					element.OnVisibleChanged(e);
				}
			}
			base.OnVisibleChanged (e);
		}
        /// <summary>
        /// Only sets or clears ParentHidden on each child. Unlike OnVisibleChanged, it raises no
        /// child notification.
        /// </summary>
        internal void ShowChildren(bool bShow)
        {
            if (m_children != null)
            {
                foreach (UIElement element in m_children)
                {
                    element.SetFlags(ElementInternalFlags.ParentHidden, !bShow);
                }
            }
        }
		/// <summary>
		/// moves children from source element
		/// </summary>
		public void MoveElements(UIPanel src)
		{
            if (src.HasChildren)
            {
                // Stack, uniform-grid and grid panels are excluded. For every other panel, each
                // moved child gets an ElementLayout built from the bounds it had in src, so it
                // keeps its position.
                bool bLayout = !(this is UIStackPanel || this is UIUniformGrid || this is UIGridPanel);

                // Container layout is suspended so that each Add does not rearrange. The scroll
                // position is reset to the origin without notification before any child is moved.
                ElementContainer.SuspendElementLayout();
                SilentScrollPositionChange(Point.Empty);
                // The loop ends only as src.Children shrinks, so it relies on adding el to this
                // panel taking it out of src.
                while (src.Children.Count > 0)
                {
                    UIElement el = src.Children[0];
                    Rectangle r = el.Bounds;
                    Children.Add(el);
                    if (bLayout)
                        el.Layout = new ElementLayout(r);
                }
                // Once layout resumes, a single rearrange places all the moved children.
                ElementContainer.ResumeElementLayout(false);
                Rearrange(false);
            }
		}
        /// <summary>
        /// Stops elements scrolling.
        /// </summary>
        public override void StopScroll()
        {
            // Returns at once when nothing is scrolling anywhere. Otherwise it stops this view,
            // then nested scrollable children in order until no active scroller remains.
            if (TouchScrollHelper.NoActiveScrollers)
                return;
            base.StopScroll();
            if (m_children != null)
            {
                for (int i = 0; i < m_children.Count && !TouchScrollHelper.NoActiveScrollers; i++)
                {
                    UIElement el = m_children[i];
                    if (el is UIRollerPanel)
                        ((UIRollerPanel)el).StopScroll();
                    else if (el is UIScrollView)
                        ((UIScrollView)el).StopScroll();
                }
            }
        }
        internal bool RearrangeElements()
        {
            bool bNeedInvalidate = false;

            // IsRearranging blocks re-entry: a rearrange started while this one is running returns
            // false and does nothing, as does any call while layout is suspended.
            if (HasFlags(ElementInternalFlags.IsRearranging) == false && IsLayoutSuspended == false)
            {
                SetFlags(ElementInternalFlags.IsRearranging, true);

                try
                {
                    // A rearrange during the panel's own scroll (a row drawn for the first time
                    // finishes its layout) leaves that scroll running.
                    if (!HasFlags(ElementInternalFlags.IsScrolling))
                        StopScroll();

                    SetDocumnetSize();

                    // An auto-sized panel resizes to its new desired size, and ResizeToDesiredSize
                    // invalidates when the size changes. Any other panel tells its caller to
                    // invalidate through a true result.
                    if (HasFlags(ElementInternalFlags.AutoSizeMode))
                        ResizeToDesiredSize();
                    else
                        bNeedInvalidate = true;

                }
                catch (Exception e)
                {
                    // The exception is caught so that IsRearranging is cleared below in every
                    // case. The result is whatever bNeedInvalidate held when the exception
                    // occurred.
                    e.ToString();
                }

                SetFlags(ElementInternalFlags.IsRearranging, false);
            }
            return bNeedInvalidate;
        }
		/// <summary>
		/// Creates a new UIElementCollection instance.
		/// </summary>
		/// <returns>An instance of UIElementCollection class.</returns>
        protected virtual UIElementCollection CreateElementCollection()
        {
            // Called by the Children getter whenever the field is null, which is at first use and
            // again after Dispose has cleared it.
            return new UIElementCollection(this);
        }

        /// <summary>
        /// Arranges children according to the panel arangement properties.
        /// </summary>
        public void Rearrange()
        {
            // The public form always asks for an invalidate when the rearrange reports that one is
            // needed.
            Rearrange(true);
        }
        /// <summary>
        /// Arranges children according to the panel arangement properties.
        /// </summary>
        internal void Rearrange(bool invalidate)
        {
            // Invalidates only when the rearrange actually ran, the panel is not auto-sized, and
            // the caller asked for it.
            if (RearrangeElements() && invalidate)
                Invalidate();
        }
		/// <summary>
		/// gets rectangle that encompasses child elements
		/// </summary>
        internal Size ChildrenArea
		{
			get
			{
				// Takes the larger of ContentSize and DocumentMinSize in each dimension. Example:
				// content 200x150 with a minimum of 180x300 gives 200x300.
				Size ctrlSize = DocumentMinSize;
				Size contentSize = ContentSize;
				if (contentSize.Width < ctrlSize.Width)
					contentSize.Width = ctrlSize.Width;
				if (contentSize.Height < ctrlSize.Height)
					contentSize.Height = ctrlSize.Height;
				return contentSize;
			}
		}

		private void SetDocumnetSize()
		{
            Size docSize = Size.Empty;
            Size ctrlSize = ContentSize;
            Size contentSize = ChildrenArea;
            ScrollDirection directions = ScrollDirection.None;

            // OnRearrange places the children within ChildrenArea and returns their extent. The
            // document is then grown to at least that area in each dimension.
            docSize = OnRearrange(contentSize);

            if (docSize.Width < contentSize.Width)
                docSize.Width = contentSize.Width;
            if (docSize.Height < contentSize.Height)
                docSize.Height = contentSize.Height;

            // Scroll directions compare the document with the visible ContentSize. Example:
            // content 300x200, ChildrenArea 300x200, and OnRearrange returns 250x400; the document
            // becomes 300x400, only the height exceeds 200, so the result is Vertical. If both
            // dimensions exceed, the result is BothSingle.
            if (docSize.Width > ctrlSize.Width && docSize.Height > ctrlSize.Height)
                directions = ScrollDirection.BothSingle;
            else if (docSize.Width > ctrlSize.Width)
                directions = ScrollDirection.Horizontal;
            else if (docSize.Height > ctrlSize.Height)
                directions = ScrollDirection.Vertical;

            TouchScrollDirection = directions;

            SetDocument(docSize);
            // Clearing RearrangePanel marks the layout as current for DesiredSize and for the flag
            // checks in the other handlers.
            SetFlags(ElementInternalFlags.RearrangePanel, false);
		}

        /// <summary>
        /// notify parent about content change
        /// </summary>
        protected override void OnDocumentMinSizeChanged()
        {
            // Any change of the minimum document size triggers a full rearrange with invalidation.
            Rearrange();
        }
        /// <summary>
        /// Resize the element according to its desired size.
        /// </summary>
        public void ResizeToDesiredSize()
        {
            // Reading DesiredSize may run SetDocumnetSize first if a rearrange is pending.
            Size desiredSize = DesiredSize;
            if (SetSize(desiredSize))
                Invalidate();
        }
        /// <summary>
        /// Ensures that the element have a specified child in view. The panel scrolls its content if necessary. 
        /// </summary>
        /// <param name="children">Child being checked.</param>
        /// <returns>Scrolling has happened.</returns>
        public bool EnsureVisible(UIElement children)
        {
            if (children == null)
                return false;
            // For an indirect descendant, the walk climbs parents until it finds a UIPanel whose
            // touch scroll direction is not None. Children then holds that panel's direct child on
            // the path.
            UIElement parent = children.Parent;
            if (parent != this)
            {
                // An option view parent handles the request itself.
                if (parent is UIOptionView)
                    return ((UIOptionView)parent).EnsureVisible(children);
                while (parent != null)
                {
                    UIPanel panel = parent as UIPanel;
                    if (panel != null && panel.TouchScrollDirection != ScrollDirection.None)
                        break;
                    children = parent;
                    parent = children.Parent;
                }
                // With no scrolling ancestor, nothing can be scrolled and false is returned.
                if (parent == null)
                    return false;
                // When the scrolling ancestor is this panel itself, the direct child holding the
                // descendant is brought into view.
                return parent != this ? ((UIPanel)parent).EnsureVisible(children) : EnsureVisible(children.Bounds);
            }
            // A direct child is brought into view by its Bounds.
            return EnsureVisible(children.Bounds);
        }
		/// <summary>
		/// gets child element at specified point
		/// </summary>
		public UIElement GetChildAtPoint (Point pt)
		{
            // Invisible elements are skipped by default.
            return GetChildAtPoint(pt, GetElementAtPointSkip.Invisible);
		}
        /// <summary>
        /// gets child element at specified point
        /// </summary>
        public UIElement GetChildAtPoint(Point pt, GetElementAtPointSkip skipValue)
        {
            Size sz = DocumentSize;
            // Points outside DocumentSize hit nothing, not even the panel itself.
            if (pt.X < 0 || pt.Y < 0 || pt.X >= sz.Width || pt.Y >= sz.Height)
                return null;

            UIElement retVal = this;

            if (HasChildren)
            {
                UIElement element = m_children.GetChildAtPoint(pt, skipValue);
                if (element is UIPanel)
                {
                    // For a nested panel, the point is shifted by that panel's scroll offset and
                    // moved into its own coordinates, then resolved recursively. A null from that
                    // call falls back to this panel as the hit.
                    Point subPt = ((UIPanel)element).AddScrollOffset(pt);
                    Point elOffset = element.Bounds.Location;
                    subPt.Offset(-elOffset.X, -elOffset.Y);
                    element = ((UIPanel)element).GetChildAtPoint(subPt, skipValue);
                    if (element != null)
                        return element;
                }
                else if (element != null)
                    retVal = element;
            }

            // Elements marked TransparentMouse pass the hit up to the nearest ancestor without
            // that flag. If every ancestor has it, nothing is hit.
            if (retVal.HasFlags(ElementInternalFlags.TransparentMouse))
            {
                retVal = retVal.Parent; //forward mouse message to parent
                while (retVal != null && retVal.HasFlags(ElementInternalFlags.TransparentMouse))
                    retVal = retVal.Parent;
                if (retVal == null)
                    return retVal;
            }

            // The skip mode filters the final candidate: an invisible one, a disabled-or-invisible
            // one, or one with a transparent normal background returns null rather than trying a
            // parent.
            if (skipValue == GetElementAtPointSkip.Invisible && !retVal.ElementIsVisible ||
                skipValue == GetElementAtPointSkip.Disabled && !retVal.IsEnabledVisible ||
                skipValue == GetElementAtPointSkip.Transparent && UIBrush.IsTransparentBrush(retVal.m_baseAppearance.GetBackground(ElementState.Normal)))
            {
                return null;
            }

            return retVal;
        }

		/// <summary>
		/// draw childrens
		/// </summary>
        protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
		{
			// Drawing is delegated to the collection with the given rectangle. A missing or empty
			// collection draws nothing.
			if (m_children != null && m_children.Count > 0)
				m_children.Draw (e, rect);
		}
        /// <summary>
        /// Template registration is passed down with this panel, not the owner, as each child's
        /// owner.
        /// </summary>
        internal override void OnRegisterAsTemplate(UIControl owner,bool bRegister)
        {
            base.OnRegisterAsTemplate(owner, bRegister);
            if (m_children != null)
            {
                foreach (UIElement child in m_children)
                    child.OnRegisterAsTemplate(this,bRegister);
            }
        }
        /// <summary>
        /// A base panel reports no reaction to a change in a child's position.
        /// </summary>
        internal virtual bool ChildPositionChanged(UIElement ctrl)
        {
            return false;
        }
        /// <summary>
        /// Uses the Children property, so it allocates an empty collection when none exists.
        /// </summary>
        internal override void ResetChildrenDrawObject(Flags flags)
        {
            foreach (UIElement child in Children)
                child.ResetActualDrawObjects(flags);
        }
        /// <summary>
        /// Every child gets the same area, ChildrenArea at origin 0,0, whichever element asks.
        /// </summary>
        internal protected override Rectangle GetElementArea(UIElement element)
        {
            Rectangle r = Rectangle.Empty;
            r.Size = ChildrenArea;

            return r;
        }

        /// <summary>
        /// Arranges children.
        /// </summary>
        /// <param name="contentSize">Content size.</param>
        /// <returns>Document size.</returns>
        protected virtual Size OnRearrange(Size contentSize)
        {
            // Uses Children, so an empty collection is created if missing. With no children the
            // extent is empty, and SetDocumnetSize widens it to ChildrenArea.
            if (Children == null || Children.Count == 0)
                return Size.Empty;
            Rectangle parentClientArea = new Rectangle(0, 0, contentSize.Width, contentSize.Height);
            Size resultSize = Size.Empty;

            int iAligned = 0;
            // The first pass places every child within the content area and tracks the furthest
            // right and bottom edges.
            foreach (UIElement element in m_children)
            {
                element.RecalculateBounds(parentClientArea);
                Rectangle r = element.Bounds;
                if (resultSize.Height < r.Bottom)
                    resultSize.Height = r.Bottom;
                if (resultSize.Width < r.Right)
                    resultSize.Width = r.Right;
                if (element.HorizontalAlignment != HAlignment.Stretch || element.VerticalAlignment != VAlignment.Stretch)
                    iAligned++;
            }
            // Only children that are not stretched in both directions are laid out again. If the
            // extent exceeds the content in either dimension, the other dimension is padded to the
            // content size and those children are recalculated against the larger area. Example:
            // content 200x200, lowest bottom 350, widest right 150 gives a result of 200x350, and
            // the aligned children are placed in 200x350.
            if (iAligned > 0) //recalculate following elemnts
            {
                bool bDocChanged = false;

                if (resultSize.Height > contentSize.Height)
                    bDocChanged = true;
                else
                    resultSize.Height = contentSize.Height;

                if (resultSize.Width > contentSize.Width)
                    bDocChanged = true;
                else
                    resultSize.Width = contentSize.Width;

                if (bDocChanged)
                {
                    parentClientArea = new Rectangle(0, 0, resultSize.Width, resultSize.Height);
                    foreach (UIElement element in m_children)
                    {
                        if (element.HorizontalAlignment != HAlignment.Stretch || element.VerticalAlignment != VAlignment.Stretch)
                            element.RecalculateBounds(parentClientArea);
                    }
                }
            }

            return resultSize;
        }

        internal protected override Size Measure(Graphics gx, Size availableSize)
        {
            // A panel that is aligned (not stretched) in both directions reports its current size
            // without measuring its children.
            if (HorizontalAlignment != HAlignment.Stretch && VerticalAlignment != VAlignment.Stretch)
                return this.Size;
            // Otherwise the result is the union, from the origin, of each child's layout bounds at
            // its measured size. No children gives an empty size.
            Size result = Size.Empty;
            if (m_children != null)
            foreach (UIElement element in m_children)
            {
                Size sbuild = element.Measure(gx, availableSize);
                Rectangle r = element.Layout.GetBounds(Point.Empty, sbuild);
                if (result.Height < r.Bottom)
                    result.Height = r.Bottom;
                if (result.Width < r.Right)
                    result.Width = r.Right;
            }
            return result;
        }
        /// <summary>
        /// Skipped while layout is suspended. Otherwise it marks a rearrange as pending, so
        /// OnLayoutUpdated performs it after the children update.
        /// </summary>
        internal override void DoLayoutUpdate()
        {
            if (!IsLayoutSuspended)
            {
                SetFlags(ElementInternalFlags.RearrangePanel, true);
                OnLayoutUpdated();
            }
        }
        internal protected override void OnLayoutUpdated()
        {
            if (m_children != null)
                m_children.OnLayoutUpdated();
            if (HasFlags(ElementInternalFlags.RearrangePanel))
                Rearrange(false);
        }
        /// <summary>
        /// recalculate bounds and notify parent
        /// </summary>
        /// <param name="newCtrlSize"></param>
        protected override void OnResize(Size newCtrlSize)
        {
            base.OnResize(newCtrlSize);
            // A zero or negative width or height skips the rearrange, so a collapsed panel does
            // not arrange children into an empty area.
            if (newCtrlSize.Width > 0 && newCtrlSize.Height > 0)
                Rearrange();
        }
        internal UIElement MouseTargetedElement
        {
            get
            {
                return m_activeChild;
            }
        }
        /// <summary>
        /// processes a MouseDown event.
        /// </summary>
        /// <param name="e">MouseEventArgs that contains the event data</param>
        protected internal override void OnMouseDown(UIMouseEventArgs e)
        {
            // The touch scroll direction is recomputed from the current document and content sizes
            // on each press, but only when scrolling is enabled.
            if (EnableScroll)
            {
                ScrollDirection directions = ScrollDirection.None;

                Size dsz = DocumentSize;
                Size csz = ContentSize;
                if (dsz.Width > csz.Width)
                    directions |= ScrollDirection.Horizontal;
                if (dsz.Height > csz.Height)
                    directions |= ScrollDirection.Vertical;
                TouchScrollDirection = directions;
            }

            // With a touch-move gesture, the nearest scrollable parent for that direction takes
            // the press. Otherwise the child under the content location does.
            GestureDirection gd = e.HasTouchMove;
            UIElement scrollableParent = null;

            if(gd != GestureDirection.None)
            {
                scrollableParent = Controls.UIElementControl.GetScrollableParent(this, gd);

                if(scrollableParent != null)
                {
                    m_activeChild = scrollableParent;
                }
                else
                {
                    m_activeChild = GetChildAtPoint(e.ContentLocation);
                }
            }
            else
            {
                m_activeChild = GetChildAtPoint(e.ContentLocation);
            }
            
            // A disabled target passes the press up to its first enabled ancestor.
            while (m_activeChild != null && !m_activeChild.Enabled)
            {
                m_activeChild = m_activeChild.Parent;
            }
            
            if (m_activeChild != null)
            {
                // The panel itself, or a target that is not enabled and visible, is dropped, so
                // the base view handles the press.
                if (m_activeChild == this || !m_activeChild.IsEnabledVisible)
                    m_activeChild = null;
            }

            if (m_activeChild != null)
            {
                e.Set(m_activeChild, true);
                if (m_activeChild != null)
                    m_activeChild.OnMouseDown(e);
            }
            else
                base.OnMouseDown (e);
        }
        /// <summary>
        /// processes a MouseMove event.
        /// </summary>
        /// <param name="e">MouseEventArgs that contains the event data</param>
        protected internal override void OnMouseMove(UIMouseEventArgs e)
        {
            // Move, click and up go to the element chosen at MouseDown, even if the pointer has
            // left it.
            if (m_activeChild != null)
                m_activeChild.OnMouseMove(e);
            else base.OnMouseMove (e);
        }
        /// <summary>
        /// processes a MouseClick event.
        /// </summary>
        /// <param name="e">MouseEventArgs that contains the event data</param>
        protected internal override void OnClick(UIMouseEventArgs e)
        {
            if (m_activeChild != null)
                m_activeChild.OnClick(e);
            else base.OnClick (e);
        }
        /// <summary>
        /// processes a MouseUp event.
        /// </summary>
        /// <param name="e">MouseEventArgs that contains the event data</param>
        protected internal override void OnMouseUp(UIMouseEventArgs e)
        {
            if (m_activeChild != null)
                m_activeChild.OnMouseUp(e);
            else base.OnMouseUp (e);
            // Cleared after every MouseUp, so the next press picks a fresh target.
            m_activeChild = null;
        }

        internal override void OnSetTheme(UITheme theme)
        {
            // The theme is applied to the panel first, then to each child.
            base.OnSetTheme(theme);
            if (m_children != null)
            {
                foreach (UIElement child in m_children)
                    child.OnSetTheme(theme);
            }           
        }

        /// <summary>
        /// Sets appearance style.
        /// </summary>
        /// <param name="style">Appearance style.</param>
        /// <param name="baseColor">Base color.</param>
        public override void SetAppearanceStyle(AppearanceStyle style, Color baseColor)
        {
            // Children receive the style before the panel's base applies it to itself.
            if (m_children != null)
                m_children.SetAppearanceStyle(style, baseColor);
            base.SetAppearanceStyle(style, baseColor);
        }

        /// <summary>
        /// Empty override: the panel sets no default appearance of its own.
        /// </summary>
        internal override void SetDefaultAppearance(UIElementAppearance p, Renvaren.UIElements.Themes.UIStyle style) {}

        /// <summary>
        /// Sets default child behavior.
        /// </summary>
        /// <param name="element">Element.</param>
        internal virtual void SetDefaultChildBehavior(UIElement element)
        {
            // Auto-sized children keep their position with proportional size. Other children also
            // get SizeFixed.
            element.SetLayoutBehavior(element.AutoSize ? (LayoutBehaviorRules.KeepPosition | LayoutBehaviorRules.SizeIsProportional) : (LayoutBehaviorRules.KeepPosition | LayoutBehaviorRules.SizeFixed | LayoutBehaviorRules.SizeIsProportional));
        }
        internal virtual void InitChildLayout(UIElement element) {}

        /// <summary>
        /// Occurs when child control is added to the Controls of the panel.
        /// </summary>
        public event UIElementEventHandler ControlAdded;

        /// <summary>
        /// Raises the ControlAdded event. Override for the specialized processing.
        /// </summary>
        /// <param name="e">Event arguments.</param>
        protected internal virtual void OnControlAdded(UIElementEventArgs e)
        {
            UIElementControl ec = ElementContainer;
            UIElement child = e.Element;
            // Reads the panel's own visibility and enabled state. The child inherits ParentHidden
            // when the panel's visibility bits are not exactly Visible, and ParentDisabled when
            // any DisabledDraw bit is set.
            ElementInternalFlags flags = GetFlags(ElementInternalFlags.Visible | ElementInternalFlags.Disabled | ElementInternalFlags.HideInPanel | ElementInternalFlags.ParentDisabled | ElementInternalFlags.ParentHidden);
            ElementInternalFlags hostFlags = 0;

            // stop any pending scroll interia event on parent legacy
            StopScroll();
            
            // The child's layout behavior is set before registration, so the rearrange below uses
            // it.
            SetDefaultChildBehavior(child);

            if ((flags & ElementInternalFlags.VisibilityMask) != ElementInternalFlags.Visible)
                hostFlags |= ElementInternalFlags.ParentHidden;
            if ((flags & ElementInternalFlags.DisabledDraw) != 0)
                hostFlags |= ElementInternalFlags.ParentDisabled;

            // The mask clears ValidAutoSize on the child and sets each parent-state flag from
            // hostFlags.
            child.SetFlags(hostFlags, 
                ElementInternalFlags.ValidAutoSize | ElementInternalFlags.ParentDisabled | ElementInternalFlags.ParentHidden);

            // A template child, or any child of a template panel, is registered as a template
            // instead of being announced to the host control. Such a child does not trigger a
            // rearrange here.
            if (child.IsTemplate || IsTemplate)
                child.RegisterAsTemplate(this);
            else if (ec != null)
            {
                ec.ElementAdded(child);

                // A rearrange is marked pending, and it runs at once only when the host's layout
                // is not suspended.
                SetFlags(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds, true);
                if (!ec.IsLayoutSuspended)
                    Rearrange();
            }

            // ControlAdded fires last, after registration and any rearrange.
            if (ControlAdded != null)
                ControlAdded(this, e);
        }
        /// <summary>
        /// Occurs when child control is removed from the Controls of the panel.
        /// </summary>
        public event UIElementEventHandler ControlRemoved;
        /// <summary>
        /// Raises the ControlRemoved event. Override for the specialized processing.
        /// </summary>
        /// <param name="e">Event arguments.</param>
        protected internal virtual void OnControlRemoved(UIElementEventArgs e)
        {
            UIElementControl ec = ElementContainer;
            // A disposed panel only informs the host and listeners. The child is not reset and no
            // layout runs.
            if (m_isDisposed)
            {
                if (ec != null)
                    ec.ElementRemoved(this, e.Element);
                if (ControlRemoved != null)
                    ControlRemoved(this, e);
            }
            else
            {
                UIElement child = e.Element;

                // stop any pending scroll interia event on parent legacy
                StopScroll();

                // A live child is reset to the MoveableAndSizeable layout behavior and loses its
                // template and parent-state flags.
                if (child != null && !child.IsDisposed)
                {
                    child.SetLayoutBehavior(LayoutBehaviorRules.MoveableAndSizeable); //default
                    child.SetFlags(ElementInternalFlags.Template |
                        ElementInternalFlags.ParentDisabled | ElementInternalFlags.ParentHidden, false);
                }

                if (ec != null)
                    ec.ElementRemoved(this, e.Element);

                // Both flags are set, since the value equals the mask. ControlRemoved listeners
                // fire before the rearrange, which again waits if the host's layout is suspended.
                SetFlags(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds, 
                    ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);

                if (ControlRemoved != null)
                    ControlRemoved(this, e);

                if (ec != null && !ec.IsLayoutSuspended)
                    Rearrange();
            }
        }

        /// <summary>
        /// Text is hidden from the property grid and not serialized. The value itself is the base
        /// one.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override string Text
        {
            get { return base.Text; }
            set { base.Text = value; }
        }
        /// <summary>
        /// DataContext is shown in the property grid and serialized. Otherwise it behaves as the
        /// base property.
        /// </summary>
        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override object DataContext
        {
            get { return base.DataContext; }
            set { base.DataContext = value; }
        }
	}
}
