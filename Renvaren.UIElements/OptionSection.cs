using System;
using System.ComponentModel;
using System.ComponentModel.Design;

using Renvaren.Drawing;

namespace Renvaren.UIElements
{
	#region OptionSection
	/// <summary>
	/// Represents one section of <see cref="OptionView"/> element. It is also used as a node of Treeview control.
	/// </summary>
    [DesignerAttribute(typeof(Renvaren.UIElements.Design.OptionItemDesigner), typeof(System.ComponentModel.Design.IDesigner))]
	public class OptionSection : OptionItem
	{
        /// <summary>
        /// Owning section collection. It is set only by the owner constructor or SetOwner, and
        /// Dispose clears it.
        /// </summary>
        private OptionSectionCollection m_section;

		/// <summary>
		/// OptionItem collection that contains all the items.
		/// </summary>
		private OptionItemCollection m_items;

		/// <summary>
		/// Default width of the label cell in pixels. LabelCellWidth changes it and redraws only
		/// when the value differs.
		/// </summary>
		internal int					m_LabelWidth = 60;
		/// <summary>
		/// Creates new instance of the OptionSection class.
		/// </summary>
		public OptionSection() : base((string)null)
		{
			m_optionRowType = Renvaren.UIElements.OptionLabelType.Default;
		}
		/// <summary>
		/// Creates new instance of the OptionSection class.
		/// </summary>
		/// <param name="type">Default <see cref="OptionLabelType"/> for the new option section.</param>
		public OptionSection(OptionLabelType type) : base((string)null)
		{
			m_optionRowType = type;
		}
		/// <summary>
		/// Items are disposed from the last to the first before the collection is cleared. Both
		/// references are dropped even when not disposing, so this section keeps no children after
		/// Dispose.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && m_items != null)
			{
				for(int i =  m_items.Count-1; i >= 0; i--)
					m_items[i].Dispose();
				m_items.Clear();
			}
			m_items = null;
			m_section = null;
			
			base.Dispose(disposing);
		}
		/// <summary>
		/// Creates a new instance of the OptionSection class and initializes it.
		/// </summary>
		/// <param name="owner">OptionSectionCollection collection this instance belongs to.</param>
		public OptionSection(OptionSectionCollection owner)  : base((string)null)
		{
			SetOwner(owner);
		}

		internal void SetOwner(OptionSectionCollection section)
		{
            m_section = section;
		}

		/// <summary>
		/// Invalidates the owner <see cref="OptionView"/> element's graphics. This causes element to redraw.
		/// </summary>
		public override void Invalidate()
		{
			// Redraw goes through the item collection's owner. A section whose Items was never
			// read, or whose collection has no owner, never triggers a redraw.
			if (m_items != null && m_items.Owner != null)
				m_items.Owner.Invalidate(this);
		}

		/// <summary>
		/// Gets the OptionSectionCollection collection this instance belongs to.
		/// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public OptionSectionCollection Owner { get { return m_section; } }
		/// <summary>
		/// Gets the OptionItemCollection of the current OptionSection.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Category("Appearance")]
		public OptionItemCollection Items
		{
			get
			{
				// Items are created lazily on first access, so this getter never returns null.
				// Reading it after Dispose creates a fresh empty collection.
				if(m_items == null)
					m_items = new OptionItemCollection(this);

				return m_items;
			}
		}

		OptionLabelType m_optionRowType;
		/// <summary>
		/// Gets or sets default <see cref="OptionLabelType"/> for this instance of the class.
		/// </summary>
		[Category("Appearance")]
		public OptionLabelType OptionLabelType
		{
			get { return m_optionRowType; }
			set 
			{ 
				// Setting the current value again does nothing and causes no redraw.
				if(m_optionRowType != value)
				{
					m_optionRowType = value; 
					Invalidate();
				}
			}
		}
		/// <summary>
		/// Determines whether the <see cref="OptionLabelType"/> property should be serialized.
		/// </summary>
		protected virtual bool ShouldSerializeOptionLabelType()
		{
			// Only a non-default label type is written by the designer. Reset restores Default
			// through the property, so it also redraws.
			return (m_optionRowType != OptionLabelType.Default);
		}
		/// <summary>
		/// Resets the value of the <see cref="OptionLabelType"/> property to its default state.
		/// </summary>
		public virtual void ResetOptionLabelType()
		{
			OptionLabelType = OptionLabelType.Default;
		}

		/// <summary>
		/// Gets or set the default with of the Label part.
		/// </summary>
		[Category("Appearance")]
		public int LabelCellWidth
		{
			get { return m_LabelWidth; }
			set 
			{ 
				// Same rule as OptionLabelType: redraw happens only on a real change.
				if(m_LabelWidth != value)
				{
					m_LabelWidth = value; 
					Invalidate(); 
				}
			}
		}


        private UIOptionActionEventArgsHandler m_itemClicked;

        /// <summary>
        /// Occurs when an item is clicked.
        /// </summary>
        public event UIOptionActionEventArgsHandler ItemClicked
        {
            // Synchronized accessors lock on this instance while the handler list is combined or
            // removed.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.m_itemClicked = (UIOptionActionEventArgsHandler)System.Delegate.Combine(this.m_itemClicked, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.m_itemClicked = (UIOptionActionEventArgsHandler)System.Delegate.Remove(this.m_itemClicked, value);
            }
        }

        /// <summary>
        /// The sender passed to handlers is the owner of the section collection, not this section.
        /// This needs m_section to be set whenever handlers are attached.
        /// </summary>
        internal void OnItemClick(OptionLabel item)
        {
            if (this.m_itemClicked != null)
            {
                this.m_itemClicked(this.m_section.Owner, new UIOptionActionEventArgs(item));
            }
        }
    }
	#endregion
}
