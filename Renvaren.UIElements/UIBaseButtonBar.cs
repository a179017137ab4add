/*
 * Implements a bar of clickable items laid out side by side along one axis, either horizontally or
 * vertically, with exactly one selected index. Items live in a nested collection whose insert and
 * remove hooks call back into the bar, which adopts or detaches each item and rearranges the
 * layout. Layout gives every item a position and size along the axis, and painting and hit testing
 * both read those values. Every item is drawn by one shared template button that is loaded with
 * the item's state before each draw. Mouse down presses an item, and mouse up either restores its
 * earlier check state or commits a new selection through a cancelable changing event followed by a
 * changed event.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections;
using Renvaren.UIElements.Internals;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.Controls;
using System.Runtime.CompilerServices;

namespace Renvaren.UIElements {
	#region DesignerAttribute
	[DesignerAttribute(typeof(Renvaren.UIElements.Design.UIBaseButtonBarDesigner), typeof(IDesigner))]
    #endregion
	public class UIBaseButtonBar: UIControl {

		internal Orientation m_orientation = Orientation.Horizontal;
		internal TextImageRelation m_textImageRelation = TextImageRelation.ImageBeforeText;

		/// <summary>
		/// Minus one means no item is selected, and it only changes when a mouse release on an item
		/// is not canceled.
		/// </summary>
		internal int m_selectedIndex = -1;
		private UIButton m_itemTemplate = null;
		private ImageListEx m_imageList = null;
		internal int m_buttonSpacing = 0;
		/// <summary>
		/// Zero or less splits the bar length evenly among the items, and a positive value gives
		/// every item this fixed length instead.
		/// </summary>
		internal int m_buttonSize = 0;
		/// <summary>
		/// A negative value makes painting use BorderOffset as the separator thickness.
		/// </summary>
		internal int m_separatorThickness = -1;
		/// <summary>
		/// Index of the first item painted, which OnPaint clamps into the item range before use.
		/// </summary>
		internal int m_firstVisible = 0;
		internal int m_scrollPos = 0;
		internal UIBarItem m_activeItem = null;
		/// <summary>
		/// Static, so one value is shared by every bar; it holds the pressed item's Check from
		/// mouse down so a canceled release can restore it.
		/// </summary>
		internal static bool bOldCheck;

        private Renvaren.UIElements.SelectedIndexChangingEventHandler m_selectedIndexChanging;
        private System.EventHandler m_selectedIndexChanged;

		/// <summary>
		/// Recomputed on each paint as the shift from layout positions to drawn positions along the
		/// bar axis.
		/// </summary>
		internal System.Drawing.Point m_originOffset = System.Drawing.Point.Empty;

		#region Constructor
        public UIBaseButtonBar(): base() {
			SetFlags(ElementInternalFlags.ClipContent | ElementInternalFlags.ClipRoundedBounds | ElementInternalFlags.DoNotOptimizePadding
				, ElementInternalFlags.IsFocusable | ElementInternalFlags.ClipContent | ElementInternalFlags.ClipRoundedBounds | ElementInternalFlags.DoNotOptimizePadding);
		}
		#endregion
        
        #region public properties
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Category("Items")]
		[TypeConverter(typeof(Design.UIButtonConverter))]
		public UIButton ItemTemplate {
			// Created on first access, made non-focusable and registered as a template; any
			// invalidation of it repaints the whole bar, because every item is drawn through it.
			get {
				if (m_itemTemplate == null) {
					m_itemTemplate = OnCreateItemTemplate();
					m_itemTemplate.IsFocusable = false;
					m_itemTemplate.RegisterAsTemplate(this);
					m_itemTemplate.Invalidated += new UIInvalidateEventHandler(ItemInvalidated);
				}
				return m_itemTemplate;
			}
		}

		protected override void Dispose(bool disposing) {
			// Items and template are disposed only on the managed path, but both fields are set to
			// null on either path.
			if(disposing) {
				if(m_items != null) {
					m_items.DisposeAndClear();
				}
				if(m_itemTemplate != null) {
					m_itemTemplate.Dispose();
				}
			}
			m_items = null;
			m_itemTemplate = null;
			base.Dispose(disposing);
		}

		protected internal override Size DefaultSize {
			get {
				return new Size(200, 30);
			}
		}

		public override Size DesiredSize {
			get {
				// With a parent, the bar fills the parent's content along its axis and is 30
				// pixels thick across it.
				if(Parent != null) {
					Size parentSize = Parent.ContentSize;
					if(m_orientation == Orientation.Horizontal) {
						return new Size(parentSize.Width, 30);
					} else {
						return new Size(30, parentSize.Height);
					}
				} else {
					return base.DesiredSize;
				}
			}
		}

		public Orientation Orientation {
			get {
				return m_orientation;
			}
			set {
				if(m_orientation != value) {
					m_orientation = value;
					OnOrientationChanged();
					// The axis used for positions changes, so the layout is recomputed.
					Rearrange();
				}
			}
		}

		[Category("Appearance"), Description("Gets or sets the position of text and image relative to each other.")]
		public TextImageRelation TextImageRelation {
			get {
				return m_textImageRelation;
			}
			set {
				if(m_textImageRelation != value) {
					m_textImageRelation = value;
					ResetAutoSizeValue();
					Invalidate();
				}
			}
		}

		[Description("Gets or sets the ImageList that contains the Images displayed on the bar item."), Category("Appearance")]
		public ImageListEx ImageList {
			get {
				return m_imageList;
			}
			set {
				if(m_imageList != value) {
					// Items with no list, or still using the bar's previous list, follow the new
					// one, while items given their own list keep it; this loop must run before
					// m_imageList is replaced because it compares against the old value.
					foreach(UIBarItem item in Items) {
						ImageListEx imgList = item.ImageList;
						if(imgList == null || imgList == m_imageList) {
							item.ImageList = value;
						}
					}
					m_imageList = value;
					ResetAutoSizeValue();
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Follows the designer ShouldSerialize pattern, so an empty or missing list is left out of
		/// the generated code.
		/// </summary>
		protected virtual bool ShouldSerializeImageList() {
			return m_imageList != null && m_imageList.Images.Count > 0;
		}

		public virtual void ResetImageList() {
			if(m_imageList != null) {
				m_imageList = null;
			}
		}

		public int SeparatorThickness {
			get {
				return m_separatorThickness;
			}
			set {
				if(m_separatorThickness != value) {
					m_separatorThickness = value;
					// Only repaints, because the layout pass does not read the separator
					// thickness.
					InvalidateContent();
				}
			}
		}
		#endregion
		protected virtual UIButton OnCreateItemTemplate() {
			UIButton b = new UIButton();
			b.SetTransparentBackground();
			return b;
		}
		#region internal methods
        protected virtual void OnOrientationChanged() {
		}
		#endregion

		/// <summary>
		/// Scans items in order and returns the first one whose far edge lies past the coordinate,
		/// so a point inside a spacing gap maps to the next item; points outside the content or
		/// past the last item give -1. With items at 0 and 66, each 66 long, x = 70 returns index
		/// 1.
		/// </summary>
		public virtual int GetItemAtPoint(Point pt) {
            Size sz = ContentSize;
			if(m_orientation == Orientation.Horizontal) {
				if(pt.X >= 0 && pt.X < sz.Width) {
					for(int i = 0; i < Items.Count; i++) {
						UIBarItem e = Items[i];
						if(e.m_position + e.m_size > pt.X) {
							return i;
						}
					}
				}
			} else {
				if(pt.Y >= 0 && pt.Y < sz.Height) {
					for(int i = 0; i < Items.Count; i ++) {
						UIBarItem e = Items[i];
						if(e.m_position + e.m_size > pt.Y) {
							return i;
						}
					}
				}
			}
			return -1;
		}

		public void Invalidate(UIBarItem item) {
			InvalidateContent(GetBounds(item));
		}

		private void ItemInvalidated(object sender, UIInvalidateEventArgs e) {
			Invalidate();
		}

		protected virtual Rectangle GetBounds(UIBarItem item) {
            Size sz = ContentSize;
			if(m_orientation == Orientation.Horizontal) {
				// The rectangle spans the full content height or width across the axis, which
				// keeps it consistent with how OnPaint draws items.
				return new Rectangle(item.m_position, 0, item.m_size, sz.Height);
			} else {
				return new Rectangle(0, item.m_position, sz.Width, item.m_size);
			}
		}

		protected override void OnForegroundChanged(object sender, UITextEventArgs e) {
			if(m_itemTemplate != null) {
				m_itemTemplate.ResetActualDrawObjects(Internals.DrawObjects.Flags.FontChanged);
			}
			base.OnForegroundChanged(sender, e);
		}

		protected internal override void OnFontChanged(UIElement fontOwner, Font font) {
			if(m_itemTemplate != null) {
				m_itemTemplate.ResetActualDrawObjects(Internals.DrawObjects.Flags.FontChanged);
			}
			base.OnFontChanged(fontOwner, font);
			Rearrange();
		}

		protected virtual void DrawItem(UIPaintEventArgs e, int index, UIBarItem item, Rectangle rect, bool bChecked) {
			// The shared template acts as a stamp: the item's state images, text, check and
			// enabled state are put into it, it is drawn, and then its own state images are
			// restored so the template keeps them.
			UIButton button = ItemTemplate;
			if(item.m_stateImages != null) {
				// Keeps the item's images arranged with the bar's text/image relation.
				item.m_stateImages.TextImageRelation = m_textImageRelation;
			}
			UIStateIcons item_stateImages = button.m_stateImages;
			button.m_stateImages = item.m_stateImages;
			button.Text = item.Text;
			button.Check = bChecked;
			button.Enabled = item.Enabled;
			button.DrawElement(e, rect.Location, rect.Size);
			button.m_stateImages = item_stateImages;
		}

		#region SetBoundsCore implementation
		internal override void Scale(SizeF factor, BoundsSpecified specified) {
			// The negative sentinel is left unscaled so it keeps meaning "use BorderOffset"; the
			// values are truncated, so 5 scaled by 1.5 becomes 7.
			if(m_separatorThickness > 0) {
				m_separatorThickness = (int)(m_separatorThickness * (double)factor.Width);
			}
			// Both values are scaled by the width factor whatever the orientation.
			m_buttonSpacing = (int)(m_buttonSpacing * (double)factor.Width);
			m_buttonSize = (int)(m_buttonSize * (double)factor.Width);
			base.Scale(factor, specified);
		}
		#endregion

		protected override void OnResize(Size newCtrlSize) {
			base.OnResize(newCtrlSize);
			Rearrange();
		}

		#region arrange
		internal virtual void Rearrange() {
            // OnLayoutUpdated only recomputes positions while this flag is set.
            SetFlags(ElementInternalFlags.LayoutUpdated, true);
            DoLayoutUpdate();
			InvalidateContent();
		}

		protected internal override void OnLayoutUpdated() {
			// While layout is suspended the flag stays set, so a later pass still performs the
			// rearrangement.
			if(HasFlags(ElementInternalFlags.LayoutUpdated) && !IsLayoutSuspended) {
				int count = Items.Count;
				if(count > 0) {
                    Size barSize = ContentSize;
					int separatorThickness = m_separatorThickness < 0 ? BorderOffset : m_separatorThickness;
					int width = m_orientation == Orientation.Horizontal ? barSize.Width : barSize.Height;
					// Example with length 200, three items and no spacing: the even share is 66,
					// positions are 0, 66 and 132, and the last item takes the remainder of 68.
					// With spacing 4, positions are 0, 70 and 140, and the last item is 60 long.
					int stdItemSize = width / count;
					int pos = 0;
					separatorThickness += m_buttonSpacing;
					for(int i = 0; i < count; i++) {
						UIBarItem e = Items[i];
						e.m_position = pos;
						if(m_buttonSize > 0) {
							e.m_size = m_buttonSize;
						} else if(i == count - 1) {
							// The last item absorbs the rounding remainder and any spacing, so the
							// items end exactly at the bar's edge.
							e.m_size = width - pos;
						} else {
							e.m_size = stdItemSize;
						}
						pos += e.m_size + m_buttonSpacing;
					}
                    base.OnLayoutUpdated();
				}
				// Cleared even when there are no items, and in that case base.OnLayoutUpdated is
				// skipped.
				SetFlags(ElementInternalFlags.LayoutUpdated, false);
			}
		}
		#endregion

		#region events override methods

		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect) {
			int n = m_items != null ? m_items.Count : 0;
			m_originOffset = System.Drawing.Point.Empty;
			if(m_items != null && n > 0) {
				Rectangle clip = e.Clip.Rectangle;
				int separatorThickness = m_separatorThickness < 0 ? BorderOffset : m_separatorThickness;
				// The first visible index is clamped into range here because it can be out of
				// range when items are removed.
				if(m_firstVisible < 0) {
					m_firstVisible = 0;
				} else if(m_firstVisible >= n) {
					m_firstVisible = n - 1;
				}
				UIBarItem e0 = Items[m_firstVisible];
				clip.Intersect(rect);
				if(Orientation == Orientation.Horizontal) {
					// The offset places the first visible item at the scroll position. For
					// example, a scroll position of 0 with the first visible item at 66 gives -66,
					// so that item is drawn at rect.X.
					m_originOffset.X = m_scrollPos - e0.m_position;
					for(int i = m_firstVisible; i < n; i++) {
						e0 = Items[i];
						Rectangle itemRect = new Rectangle(rect.X + m_originOffset.X + e0.m_position, rect.Y, e0.m_size, rect.Height);
						// Items outside the clip are skipped; items before m_firstVisible are
						// never drawn.
						if(clip.IntersectsWith(itemRect)) {
							DrawItem(e, i, e0, itemRect, e0.Check);
							if(separatorThickness > 0 && i < n - 1) {
								// The separator is painted inside the item's trailing edge, and
								// never after the last item.
								ActualDrawObjects.Fill(e, new Rectangle(itemRect.Right - separatorThickness, rect.Top, separatorThickness, rect.Height));
							}
						}
					}
				} else {
					m_originOffset.Y = m_scrollPos - e0.m_position;
					for(int i = m_firstVisible; i < n; i++) {
						e0 = Items[i];
						Rectangle itemRect = new Rectangle(rect.X, rect.Y + m_originOffset.Y + e0.m_position, rect.Width, e0.m_size);
						if(clip.IntersectsWith(itemRect)) {
							DrawItem(e, i, e0, itemRect, e0.Check);
							if(separatorThickness > 0 && i < n - 1) {
								ActualDrawObjects.Fill(e, new Rectangle(itemRect.Left, 
									itemRect.Bottom - separatorThickness, rect.Width, separatorThickness));
							}
						}
					}
				}
			}
		}
		#endregion

		#region UIPaintEventArgs implementation

		protected internal override void OnMouseDown(UIMouseEventArgs e) {
			int index = GetItemAtPoint(e.ContentLocation);
			// A press on a disabled item, or away from any item, sets no active item, so the
			// matching mouse up does nothing.
			m_activeItem = index >= 0 && Items[index].Enabled ? Items[index] : null;
			if(m_activeItem != null) {
				OnItemChecked(e, m_activeItem, true);
				Invalidate(m_activeItem);
				// Update forces the pressed appearance to paint immediately instead of waiting for
				// the next paint cycle.
				Update();
			}
			base.OnMouseDown(e);
		}

		protected internal override void OnMouseUp(UIMouseEventArgs e) {
			if(m_activeItem != null) {
				int index = GetItemAtPoint(e.ContentLocation);
				// A release outside the pressed item marks the up event as canceled, which makes
				// OnItemChecked restore the earlier check state and leave the selection unchanged.
				if(index < 0 || m_activeItem != Items[index]) {
					e.UpEventCanceled = true;
				}
				OnItemChecked(e, m_activeItem, false);
				Invalidate(m_activeItem);
				Update();
			}
			base.OnMouseUp(e);
		}

		internal virtual void OnItemChecked(UIMouseEventArgs e, UIBarItem button, bool bMouseDown) {
			// Three cases: a canceled release restores the saved Check, mouse down saves Check and
			// shows the item checked, and a normal release unchecks the item and may change the
			// selection.
			if(e.UpEventCanceled) {
				button.Check = bOldCheck;
			} else if(bMouseDown) {
				bOldCheck = m_activeItem.Check;
				button.Check = true;
			} else {
				int idx = Items.IndexOf(button);
				button.Check = false;
				if(idx != m_selectedIndex) {
					// Handlers see the proposed and the current index before the field changes; if
					// any handler cancels, the item is already unchecked and the selection stays
					// as it was.
					SelectedIndexChangingEventArgs ev = new SelectedIndexChangingEventArgs(idx, m_selectedIndex, ChangeAction.None);
					OnSelectedIndexChanging(ev);
					if(ev.Cancel) {
						return;
					}
					m_selectedIndex = idx;
					// Raised only after m_selectedIndex holds the new value.
					OnSelectedIndexChanged(System.EventArgs.Empty);
				}
			}
		}
		#endregion
		#region events
		public event Renvaren.UIElements.SelectedIndexChangingEventHandler SelectedIndexChanging {
			// Synchronized instance accessors lock on the bar itself while the handler list
			// changes.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { m_selectedIndexChanging += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { m_selectedIndexChanging -= value; }
		}
		public event System.EventHandler SelectedIndexChanged {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { m_selectedIndexChanged += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { m_selectedIndexChanged -= value; }
		}
		#endregion
		#region event methods
        protected virtual void OnSelectedIndexChanging(SelectedIndexChangingEventArgs e) {
			if(m_selectedIndexChanging != null) {
				m_selectedIndexChanging(this, e);
			}
			return;
		}
		#endregion
		#region event methods
        protected virtual void OnSelectedIndexChanged(System.EventArgs e) {
			if(m_selectedIndexChanged != null) {
				m_selectedIndexChanged(this, e);
			}
			return;
		}

		internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors) {
		}
		#endregion


		#region child items
		/// <summary>
		/// An item without its own list inherits the bar's list, and it is parented to the bar
		/// before the layout includes it.
		/// </summary>
		protected internal virtual void OnButtonAdded(UIBarItemEventArgs e) {
			UIBarItem i = e.Item;
			if(i.ImageList == null) {
				i.ImageList = m_imageList;
			}
			i.SetParent(this);
			Rearrange();
		}

		protected internal virtual void OnButtonRemoved(UIBarItemEventArgs e) {
			UIBarItem i = e.Item;
			// The list is cleared only if it is the bar's list, which mirrors the inheritance in
			// OnButtonAdded.
			if(i.ImageList == m_imageList) {
				i.ImageList = null;
			}
			i.SetParent(null);
			Rearrange();
		}
		#region item collection

		#region designer support
        public class UIBarItemEventArgs {
			private UIBarItem m_item;
			
			public UIBarItemEventArgs(UIBarItem element) {
				m_item = element;
			}

			public UIBarItem Item {
				get {
					return m_item;
				}
			}
		}
        public delegate void UIBarItemEventHandler(object sender, UIBarItemEventArgs e);

		#endregion
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[System.ComponentModel.Editor(typeof(Design.UIBarItemCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[Category("Items")]
		public UIBarItemCollection Items {
			get {
				// Created lazily with this bar as owner, so insert and remove hooks reach
				// OnButtonAdded and OnButtonRemoved.
				if(m_items == null) {
					m_items = new UIBarItemCollection(this);
				}
				return m_items;
			}
		}
        [System.ComponentModel.Editor(typeof(Design.UIBarItemCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public class UIBarItemCollection: CollectionBase {
			/// <summary>
			/// The hooks cast this owner to UIBaseButtonBar, so any other owner type throws as soon
			/// as an item is inserted or removed.
			/// </summary>
			internal UIControl m_owner;
			public UIBarItemCollection(UIControl owner) {
				m_owner = owner;
			}

			public int GetChildIndex(UIBarItem child) {
				return List.IndexOf(child);
			}

			public int IndexOf(UIBarItem value) {
				return List.IndexOf(value);
			}

			public bool Contains(UIBarItem value) {
				return List.Contains(value);
			}

			public int Add(UIBarItem value) {
				return List.Add(value);
			}

			public void Insert(int index, UIBarItem value) {
				List.Insert(index, value);
			}

			public void Remove(UIBarItem value) {
				List.Remove(value);
			}

			public UIBarItem this[int index] {
				get {
					// An out-of-range index returns null instead of throwing, and an out-of-range
					// set is ignored.
					if(index >= 0 && index < this.List.Count) {
						return (UIBarItem)InnerList[index];
					} else {
						return null;
					}
				}
				set {
					if(index >= 0 && index < this.List.Count) {
						List[index] = value;
					}
				}
			}
			/// <summary>
			/// CollectionBase calls this after Add and Insert, so the bar adopts the item after it
			/// is in the list.
			/// </summary>
			protected override void OnInsertComplete(int index, object value) {
				UIBarItem e = (value as UIBarItem);
				if(e != null && m_owner != null) {
					((UIBaseButtonBar)m_owner).OnButtonAdded(new UIBaseButtonBar.UIBarItemEventArgs(e));
				}
				base.OnInsertComplete(index, value);
			}

			protected override void OnRemoveComplete(int index, object value) {
				UIBarItem e = (value as UIBarItem);
				if(e != null && m_owner != null) {
					((UIBaseButtonBar)m_owner).OnButtonRemoved(new UIBaseButtonBar.UIBarItemEventArgs(e));
				}
				base.OnRemoveComplete(index, value);
			}

			protected override void OnClear() {
				// Each item is detached through the remove hook while it is still in the list,
				// before CollectionBase clears it.
				for(int i = 0; i < Count; i++) {
					if(InnerList[i] != null) {
						OnRemoveComplete(i, InnerList[i]);
					}
				}
				base.OnClear();
			}

			internal void DisposeAndClear() {
				// Used by Dispose: each item is detached from the bar and then disposed.
				for(int i = 0; i < Count; i++) {
					if(InnerList[i] != null) {
						OnRemoveComplete(i, InnerList[i]);
						UIBarItem o = InnerList[i] as UIBarItem;
						if(o != null) {
							o.Dispose();
						}
					}
				}
				base.OnClear();
			}
		}
		internal UIBarItemCollection m_items;
		#endregion
		#endregion
	}
}
