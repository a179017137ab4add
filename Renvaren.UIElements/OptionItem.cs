/*
 * Models one row of an options view: it holds a title, state flags, a vertical position and height
 * inside the view, and an optional element drawn at the right of the row. The item reaches its
 * owning UIOptionView only through the parent collection set by SetParentCollection, so redraws,
 * auto-height recalculation and template registration do nothing until it is attached.
 * RightControl builds the element on first read through OnCreateElement and registers it as a
 * template with the view. OnSelectionChanged switches that element between a hidden template state
 * and a live, focused state, copying text between the title and the element in each direction.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Security.Permissions;


namespace Renvaren.UIElements
{
	/// <summary>
    /// Represents an item of the options view.
    /// </summary>
    [DesignTimeVisible(false)]
    [Designer(typeof(UIElements.Design.OptionItemDesigner), typeof(IDesigner))]
    [ToolboxItem(false)]
    public class OptionItem:Component
	{
		#region constructor
		/// <summary>
		/// Create new instance of OptionItem class.
		/// </summary>
		public OptionItem()
		{
		}
		/// <summary>
		/// Create new instance of OptionItem class.
		/// </summary>
		/// <param name="title">Option title.</param>
		public OptionItem(string title)
		{
			// Assigns the field directly, so no redraw or auto-height recalculation runs while the
			// item is constructed.
			this.m_title = title;
		}
		#endregion
		
		#region destructors
		/// <summary>
		/// Null until SetParentCollection is called; Invalidate, RefreshAutoHeight and RightControl
		/// need it to reach the owning view.
		/// </summary>
		OptionItemCollection m_parentCollection;
		/// <summary>
		/// Bit flags read in this class: Disabled, AutoHeight, IsSelected and
		/// AvailableControlToRecalculate.
		/// </summary>
		internal InternalOptionItemFlags m_flags;
		internal string m_title;
        /// <summary>
        /// -1 means the view has not yet placed the item, and Invalidate skips the redraw while the
        /// value is negative.
        /// </summary>
        internal int m_position = -1;
        /// <summary>
        /// RightControl sizes a newly created element from the view only when this height is above
        /// zero.
        /// </summary>
        internal int m_height = 0;
        /// <summary>
        /// Created lazily by RightControl and owned by this item, which disposes it in Dispose.
        /// </summary>
        UIElement m_element = null;

		/// <summary>
		/// Destroy the OptionItem made here.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Dispose detaches from the collection and disposes the element whatever the disposing
			// argument is.
			m_parentCollection = null;
			if(m_element != null)
			{
				m_element.Dispose();
				m_element = null;
			}
			
			base.Dispose(disposing);
		}
		#endregion

		#region public methods and properties
        /// <summary>
        /// Returns or sets a value indicating whether the option is enabled.
        /// </summary>
		[Description("Indicates whether the option is enabled.")]
        [Category("Behavior")]
        [DefaultValue(true)]
        public virtual bool Enabled
        {
            get
            {
                // Enabled is stored inverted as the Disabled bit, so zero flags read as enabled,
                // which matches DefaultValue(true).
                return (m_flags & InternalOptionItemFlags.Disabled) != InternalOptionItemFlags.Disabled;
            }

            set
            {
                // When the value does not change, nothing is updated and no redraw is requested.
                if (this.Enabled != value)
                {
                    if (value)
                        m_flags &= ~InternalOptionItemFlags.Disabled;
                    else
                        m_flags |= InternalOptionItemFlags.Disabled;

                    // Reading RightControl here creates the element if it does not exist yet, so
                    // enabling or disabling an unattached item can build it.
                    if (this.RightControl != null)
                        this.RightControl.Enabled = value;
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Returns the raw title, which can be null, whereas Text turns null into an empty string.
        /// </summary>
        internal virtual string DisplayText
        {
            get
            {
                return m_title;
            }
        }

		/// <summary>
        /// Returns or sets the text associated with this option.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue("")]
		public virtual string Text
		{
            get { return m_title ?? string.Empty; }
			set
			{
				// With the AutoHeight flag set, a new text goes through RefreshAutoHeight instead
				// of a plain redraw, because the row height may change.
				if(m_title != value)
				{
					m_title = value;
                    if ((m_flags & InternalOptionItemFlags.AutoHeight) != 0)
						RefreshAutoHeight();
					else
						Invalidate();
				}
			}
		}

        /// <summary>
		/// Returns or sets the text associated with this option.
		/// </summary>
		[Obsolete("Use property \"Text\" instead of \"Title\" ")]
        public string Title
		{
			get {return Text;}
            set {Text=value;}
		}		
		#endregion
							
       internal int Bottom
        {
            get
            {
                // Example: position 40 and height 20 give 60; an item that has not been placed
                // gives -1 + 0 = -1.
                return m_position + m_height;
            }
        }

        /// <summary>
        /// Force options control to redraw this item.
        /// </summary>
        public virtual void Invalidate()
        {
            UIOptionView optionsControl = null;
            // A redraw is requested only when the item has a position and its collection has an
            // owner.
            if (m_position >= 0 && this.m_parentCollection != null)
            {
                if ((optionsControl = this.m_parentCollection.Owner) != null)
                {
                    optionsControl.Invalidate(this);
                }
            }
        }
        /// <summary>
        /// Recalculates only for OptionLabel items whose owning view exists and does not have
        /// layout suspended; otherwise the call does nothing.
        /// </summary>
        internal void RefreshAutoHeight()
        {
            UIOptionView optionsControl = null;
            if (this.m_parentCollection != null)
            {
                optionsControl = this.m_parentCollection.Owner;
                if (optionsControl != null)
                    if(!optionsControl.IsLayoutSuspended)
                        if(this is OptionLabel)
                            optionsControl.RecalculateAutoSizes((OptionLabel)this);
            }
        }
        /// <summary>
        /// Returns the parental collection of given option.
        /// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
		public OptionItemCollection ParentCollection
		{
			get	{	return this.m_parentCollection;	}
		}

		/// <summary>
		/// Method which is called when the option is assigned to collection.
		/// </summary>
		/// <param name="e">An EventArgs that contains the event data.</param>
		protected virtual void OnParentCollectionChanged(EventArgs e)
		{
		}

		/// <summary>
		/// When the element was created before the item was attached, it is registered as a
		/// template with the new owner here. Registration happens before the
		/// OnParentCollectionChanged hook runs.
		/// </summary>
		internal virtual void SetParentCollection(OptionItemCollection parentCollection)
		{
			this.m_parentCollection = parentCollection;
            if (m_element != null && !m_element.IsTemplate && parentCollection != null && parentCollection.Owner != null)
                m_element.RegisterAsTemplate(parentCollection.Owner);
			OnParentCollectionChanged(EventArgs.Empty);
		}
        public UIElement RightControl
        {
            get
            {
                if (m_element == null)
                {
                    UIOptionView view;
                    // OnCreateElement returns null by default, so the element stays null and every
                    // later read calls OnCreateElement again. The AvailableControlToRecalculate
                    // flag is still set at the end.
                    if ((m_element = this.OnCreateElement()) != null && this.ParentCollection != null)
                    {
                        m_element.SetFlags(ElementInternalFlags.CanInvalidateTemplate, true);
                        if((view = this.ParentCollection.Owner) != null)
                        {
                            m_element.RegisterAsTemplate(view);
                            // Bounds come from the view only after a height has been assigned;
                            // otherwise the element keeps its own bounds.
                            if(m_height > 0)
                                m_element.SetBounds(view.ItemBounds(this));
                        }
                        // Losing focus is routed to OnSelectionChanged(false), which writes the
                        // edited text back and hides the element.
                        if(m_element.IsFocusable)
                            m_element.LostFocus += new EventHandler(OnLostFocus);
                    }
                    m_flags |= InternalOptionItemFlags.AvailableControlToRecalculate;
                }
                return m_element;
            }
        }

        /// <summary>
        /// Reads the field directly, so unlike RightControl this check never creates the element.
        /// </summary>
        internal bool HasVisibleFocusableControl
        {
            get
            {
                return m_element != null && m_element.IsEnabledVisible && m_element.IsFocusable && this.Enabled;
            }
        }

        private void OnLostFocus(object sender, EventArgs e)
        {
            OnSelectionChanged(false);
        }

        /// <summary>
        /// Override this to supply the right-side element; the base returns null, so the item has
        /// none.
        /// </summary>
        protected virtual UIElement OnCreateElement()
        {
            return null;
        }
        protected internal virtual void OnSelectionChanged(bool bSelected)
        {
            // Only an existing, focusable element takes part in selection; for any other item the
            // method does nothing, including the final Invalidate.
            if (m_element != null && m_element.IsFocusable)
            {
                if (bSelected)
                {
                    if (this.Enabled)
                    {
                        m_flags |= InternalOptionItemFlags.IsSelected;
                        // Clearing the Template flag turns the shared template into a live element
                        // before its text is filled, it is shown and it takes focus. A disabled
                        // item is never activated.
                        m_element.SetFlags(ElementInternalFlags.Template, false);
                        if (m_element is UIControl)
                            ((UIControl)m_element).Text = this.m_title;
                        m_element.Visible = true;
                        m_element.Focus();
                    }
                }
                else
                {
                    m_flags &= ~InternalOptionItemFlags.IsSelected;
                    if (m_element.ElementIsVisible)
                    {
                        if (m_element is UIControl)
                            this.Text = ((UIControl)m_element).Text;
                        m_element.SetFlags(ElementInternalFlags.Template, true);
                        m_element.Visible = false;
                        // Focus is handed back to the parent view after the element is hidden.
                        m_element.Parent.Focus();
                        if ((m_flags & InternalOptionItemFlags.AutoHeight) != 0)
                        {
                            // The auto-height path casts the parent to UIOptionView and this item
                            // to OptionLabel. It returns early and skips the Invalidate below,
                            // because the recalculation handles layout.
                            UIOptionView optionView= (UIOptionView)m_element.Parent;
                            if(optionView != null)
                            {
                                if(optionView.RecalculateAutoSizes((OptionLabel)this))
                                    m_flags |= InternalOptionItemFlags.AvailableControlToRecalculate;
                                return;
                            }
                        }
                    }
                }
                Invalidate();
            }
        }

        internal UIElement ControlToRecalculate
        {
            get
            {
                // Reading RightControl can create the element. A pending LayoutUpdated flag is
                // cleared before DoLayoutUpdate runs, and the item is then marked as available for
                // recalculation.
                UIElement control = RightControl;
                if (control == null )
                    return null;
                if (control.HasFlags(ElementInternalFlags.LayoutUpdated))
                {
                    control.SetFlags(ElementInternalFlags.LayoutUpdated, false);
                    control.DoLayoutUpdate();
                    m_flags |= InternalOptionItemFlags.AvailableControlToRecalculate;
                }
                // Returns the element only while AvailableControlToRecalculate is set; otherwise
                // it returns null.
                if ((m_flags & InternalOptionItemFlags.AvailableControlToRecalculate) == 0)
                    return null;
                return control;
            }
        }

        protected internal virtual void DrawRightControl(UIPaintEventArgs e, Rectangle rect, Point pos)
        {
            UIElement rightControl = this.RightControl;
            if (rightControl != null && rightControl.ElementIsVisible)
            {
                // The element's stored location is relative to the item. Example: bounds at (120,
                // 4) with pos (0, 300) draw at (120, 304).
                Point point = rightControl.Bounds.Location;
                point.Offset(pos.X, pos.Y);
                rightControl.DrawElement(e, point);
            }
        }
    }
}
