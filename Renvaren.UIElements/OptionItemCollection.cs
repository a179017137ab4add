using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;

namespace Renvaren.UIElements
{
    /// <summary>
    /// Class representing Options view items collection
    /// </summary>
    [Editor(typeof(global::Renvaren.UIElements.Design.OptionItemCollectionEditor), typeof(UITypeEditor))]
    public class OptionItemCollection : System.Collections.CollectionBase
    {
        internal OptionSection m_section;

        /// <summary>
        /// Crates a new OptionItemCollection instance.
        /// </summary>
        public OptionItemCollection(OptionSection owner) : base()
        {
            m_section = owner;
        }

        /// <summary>
        /// Gets the parept colleciton of the item.
        /// </summary>
        public OptionSectionCollection Sections
        {
            get
            {
                if (m_section == null)
                    return null;
                return m_section.Owner;
            }
        }

        /// <summary>
        /// Gets the parept control of the collection.
        /// </summary>
        public UIOptionView Owner
        {
            get
            {
                if (m_section == null || m_section.Owner == null)
                    return null;
                return m_section.Owner.m_owner;
            }
        }

        /// <summary>
        /// Adds an instance of type Item to the end of this BaseCollection.
        /// </summary>
        /// <param name="value">The Item to be added
        /// to the end of this BaseCollection. </param>
        /// <returns>
        /// The index where the Item has been added.
        /// </returns>        
        public int Add(OptionLabel value)
        {
            // delegate to base
            return List.Add(value);
        }

        /// <summary>
        /// Determines if this BaseCollection
        /// contains the specified value.
        /// </summary>
        /// <param name="value">The OptionLabel to locate in this BaseCollection.</param>
        /// <returns>True if the Item is
        /// contained in this BaseCollection, otherwise false.</returns>
        public bool Contains(OptionLabel value)
        {
            // If value is not of type OptionLabel, this will return false.
            return List.Contains(value);
        }

        /// <summary>
        /// Inserts the specified Item into this BaseCollection
        /// at the specified index.
        /// </summary>
        /// <param name="index">The index at which to insert
        /// the Item.</param>
        /// <param name="value">The Item to insert.</param>        
        public void Insert(int index, OptionLabel value)
        {
            // delegate to base
            List.Insert(index, value);
        }

        /// <summary>
        /// Determines the index of a specific Item
        /// in this BaseCollection.
        /// </summary>
        /// <param name="value">The Item to locate in this BaseCollection.</param>
        /// <returns>The index of the Item if 
        /// found in the list; otherwise, -1.</returns>
        public int IndexOf(OptionLabel value)
        {
            // If value is not of type OptionLabel, this will return -1.
            return List.IndexOf(value);
        }

        /// <summary>
        /// Removes the first occurrence of a specific Item
        /// from in this BaseCollection.
        /// </summary>
        /// <param name="value">The Item to remove
        /// from this BaseCollection.</param>
        public void Remove(OptionLabel value)
        {
            // delegate to base
            List.Remove(value);
        }

        /// <summary>
        /// Gets or sets the Item at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index of the element to get or set.</param>
        /// <returns>The Item element at the specified index.</returns>
        public OptionLabel this[int index]
        {
            get
            {
                // Out-of-range reads return OptionLabel.Empty instead of throwing, and
                // out-of-range writes are ignored.
                if (index >= 0 && index < List.Count)
                    return (OptionLabel)InnerList[index];
                else
                    return OptionLabel.Empty;
            }
            set
            {
                if (index >= 0 && index < List.Count)
                    List[index] = value;
            }
        }

        #region overrides

        /// <summary>
        /// Performs additional custom processes after inserting a new element in this OptionItemCollection.
        /// </summary>
        /// <param name="index">The zero-based index at which to insert value.</param>
        /// <param name="value">The new value of the element at index.</param>
        protected override void OnInsertComplete(int index, object value)
        {
            OptionLabel item = (OptionLabel)value;
            if (item != null)
            {
                item.SetParentCollection(this);
                if (Owner != null)
                    Owner.OnItemAdded(new UIOptionItemEventArgs(item, Sections));
            }
            
            base.OnInsertComplete(index, value);
        }

        /// <summary>
        /// Performs additional custom processes when removing an element from the OptionItemCollection.
        /// </summary>
        /// <param name="index">The zero-based index at which oldValue can be found.</param>
        /// <param name="value">The value of the element to remove from index.</param>
        protected override void OnRemoveComplete(int index, object value)
        {
            OptionLabel item = (OptionLabel)value;
            if (item != null)
            {
                // The view is notified before the parent link is cleared, so handlers still see
                // the item attached.
                if (Owner != null)
                    Owner.OnItemRemoved(new UIOptionItemEventArgs(item, Sections));
                item.SetParentCollection(null);
            }

            base.OnRemoveComplete(index, value);
        }

        /// <summary>
        /// Performs additional custom processes when clearing the OptionItemCollection.
        /// </summary>
        protected override void OnClear()
        {
            // Clear does not raise per-item removal callbacks, so each item is detached here
            // before the list empties.
            for (int i = 0; i < Count; ++i)
                OnRemoveComplete(i, this[i]);
            base.OnClear();
        }

        #endregion overrides
    }
}
