using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using Renvaren.UIElements;
using Renvaren.Drawing;
using Renvaren.UIElements.Themes;
using static Renvaren.UIElements.Internals.DrawObjects;
using Renvaren.UIElements.Binding;
using Renvaren.UIElements.Design;
using Renvaren.UIElements.Controls;
using Keys = System.Windows.Forms.Keys;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Base class for list views.
	/// </summary>
	public class UIBaseListView : UIScrollView
	{
		/// <summary>
		/// Creates a new list view.
		/// </summary>
		public UIBaseListView()
		{
			SetFlags(ElementInternalFlags.IsFocusable, true);
			this.BounceMode = BounceMode.HorizontalAndAlwaysVertical;
			m_scrollViewFlags = (ScrollViewFlags)0xB0F;
		}

		/// <summary>
		/// Initializes the style of the element.
		/// </summary>
		protected override void OnInitializeStyle(UIStyle style, string styleName)
		{
			base.OnInitializeStyle(style, styleName);
			ClipContentArea = true;
			SnapMode = ScrollSnapMode.SnapToGrid;
			TouchScrollDirection = ScrollDirection.Vertical;
		}

		/// <summary>
		/// Scales the element and its templates.
		/// </summary>
		protected override void ScaleElement(System.Drawing.SizeF factor, BoundsSpecified specified)
		{
			if (specified != BoundsSpecified.None)
			{
				// The minimum cell size scales with the element, and the auto size is measured
				// again at the new scale.
				CellMinimumSize = new System.Drawing.Size((int)(m_cellMinimumSize.Width * factor.Width), (int)(m_cellMinimumSize.Height * factor.Height));
				ResetAutoCellSize(false);
			}
			if (m_dataTemplate != null)
				m_dataTemplate.Scale(factor, specified);
			if (m_selectedDataTemplate != null)
				m_selectedDataTemplate.Scale(factor, specified);
			base.ScaleElement(factor, specified);
		}

		#region Data Source
 		private object m_dataSource;
		private string m_dataSourceMember;
		private CurrencyManager m_bindingManager;
		private BindingManagerBase m_dataContextBindingManager;
		private bool m_bNotResetPosition;

 		/// <summary>
 		/// Get or set the property to retrieve the data source from when defined through a data binding context.
 		/// </summary>
 		[Category("Data")]
 		[RefreshProperties(RefreshProperties.Repaint)]
        [TypeConverter(typeof(Renvaren.UIElements.Design.DataSourceMemberConverter))]
 		[Description("Indicates the source of data for the DataSource property.")]
         public string DataSourceMember
 		{
 			get { return m_dataSourceMember; }
 			set
 			{
				if (m_dataSourceMember != value)
				{
					if (String.IsNullOrEmpty(value))
					{
						value = null;
					}
					m_dataSourceMember = value;
					NotifyDataSourceChanged(false);
				}
 			}
 		}
	
		/// <summary>
		/// Determines if the DataSourceMember property needs to be persisted.
		/// </summary>
		protected virtual bool ShouldSerializeDataSourceMember()
		{
			return !String.IsNullOrEmpty(m_dataSourceMember);
		}

		/// <summary>
		/// Resets the DataSourceMember property to its default value.
		/// </summary>
		public void ResetDataSourceMember()
		{
			this.DataSourceMember = null;
		}
 
		/// <summary>
		/// Gets the value to be used for the data context.
		/// </summary>
		/// <returns>The value to be used for the data context.</returns>
		protected override object GetDataContext()
		{
			return this.DataSource;
		}

 		/// <summary>
 		/// Get or set the data source of this object. Note that if you are using the MultiBit datasets you need to explicitly assign binding after the target dataset is opened: <c>control.DataSource=dataset.TableName</c>.
 		/// </summary>
 		[Category("Data")]
 		[RefreshProperties(RefreshProperties.Repaint)]
 		[Editor("System.Windows.Forms.Design.DataSourceListEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(System.Drawing.Design.UITypeEditor))]
 		[Description("Indicates the source of data for the element.")]
 		public virtual object DataSource
 		{
 			get
			{
                if (m_dataSource != null)
                {
                    return m_dataSource;
                }
                else if (!string.IsNullOrEmpty(m_dataSourceMember))
                {
       				// A DataSourceMember equal to DataContextSource makes the data context itself
       				// the list. Otherwise the member is read from the context's current item.
       				if (m_dataSourceMember.Equals(DataContextSource))
					{
                        return this.DataContext;
					}

					BindingContext b = BindingContext;
                    if (b != null)
                    {
                        object dc = this.DataContext;
                        if (dc != null)
                        {
                            BindingManagerBase bmb = b[dc];
                            if (bmb != null)
                            {
                            	return BindingHelper.GetPropertyValue(bmb, m_dataSourceMember, bmb.Current);
                            }
                        }
                    }						
				}
				return null;
 			}
 			set
 			{
				SetDataSource(value, false);
			}
 		}
	
		private void SetDataSource(object value, bool force)
		{
			if (m_dataSource != value || force)
            {
                m_dataSource = value;
                NotifyDataSourceChanged(true);
			}
		}

		void NotifyDataSourceChanged(bool force)
		{
			// Without force, a change is applied only when no explicit DataSource is set, because
			// the getter ignores DataSourceMember while m_dataSource is non-null.
			if (force || m_dataSource == null)
            {
			    ResetAutoSizeValue();
			    SetFlags(ElementInternalFlags.LayoutUpdated, true);
			    if (this.BindingContext != null)
			    {
				    this.OnDataSourceChanged(EventArgs.Empty);
				    Invalidate();
			    }
            }
		}
	
		/// <summary>
		/// Determines if the DataSource property needs to be persisted.
		/// </summary>
		protected virtual bool ShouldSerializeDataSource()
		{
			return m_dataSource != null;
		}

 		/// <summary>
 		/// Resets the DataSource property to its default value.
 		/// </summary>
 		public virtual void ResetDataSource()
 		{
 			this.DataSource = null;
 		}

		/// <summary>
 		/// Event raised when data source changed.
 		/// </summary>
 		/// <param name="e">EventArgs</param>
 		protected virtual void OnDataSourceChanged(EventArgs e)
 		{
 			// Clear the template data contexts first so templates do not keep items from the
 			// previous source.
 			if (m_dataTemplate != null)
			{
				m_dataTemplate.DataContext = null;
			}
            if (m_selectedDataTemplate != null)
            {
                m_selectedDataTemplate.DataContext = null;
            }
 			object curDataSource = this.DataSource;

 			// Unhook the old manager before replacing it so that a changed source no longer fires
 			// this list's handlers.
 			if(m_bindingManager !=null)
				HookBindingManager(m_bindingManager ,false );
 
 			m_bindingManager = null;
 			if(curDataSource != null)
 			{
				if(curDataSource is IList || curDataSource is IListSource ||
                    curDataSource is IEnumerable)
 				{
                    m_bindingManager = this.BindingContext[curDataSource] as CurrencyManager;
 				
 				if(m_bindingManager !=null)
					HookBindingManager(m_bindingManager ,true );
 				}
				//if it is not IList, raise exception
				if(m_bindingManager == null)
					throw new System.ArgumentException("Not an IList, IListSource or IEnumerable");
			}
 			
 			// The container's layout counter is raised so that the nested resets cause one
 			// UpdateLayout at the end instead of several. Only the call that brings the counter
 			// back to 0 lays out.
 			UIElementControl elementContainer = IsLayoutSuspended? null : ElementContainer;
 			if (elementContainer != null)
 				elementContainer.m_bSuspendLayout++;

			if (HasFlags(ScrollViewFlags.AutoResizeCell))
                ResetAutoCellSize(false);
            else
                SetFlags(ElementInternalFlags.LayoutUpdated, true);
			
			if (!m_bNotResetPosition)
                ResetScrollPosition();

 			if (elementContainer != null)
 			{
 				elementContainer.m_bSuspendLayout--;

 				if (elementContainer.m_bSuspendLayout == 0)
 					this.UpdateLayout();
 			}
 		}
 
 		private void HookBindingManager(CurrencyManager cm, bool bHook)
 		{
 			if(bHook)
 			{
 				cm.PositionChanged += new System.EventHandler(OnBindingManagerPositionChanged);
 				cm.ListChanged += new ListChangedEventHandler(OnBindingManagerListChanged);
 			}
 			else
 			{
 				cm.PositionChanged -= new System.EventHandler(OnBindingManagerPositionChanged);
 				cm.ListChanged -= new ListChangedEventHandler(OnBindingManagerListChanged);
 			}
 		}
 
 		private void OnBindingManagerListChanged(object sender, ListChangedEventArgs e)
 		{
            // The per-row height cache must see the change before layout or repaint uses it.
            if (m_dynamicRowsList != null)
                m_dynamicRowsList.OnDataChanged(e.ListChangedType, e.NewIndex, e.OldIndex);
            switch (e.ListChangedType)
 			{
 				case ListChangedType.ItemAdded:
 				case ListChangedType.ItemDeleted:
 				case ListChangedType.ItemMoved:
 					UpdateLayout();
 					break;
 				case ListChangedType.Reset:
 					ResetAutoCellSize(false);
					UpdateLayout();
 					break;
 				case ListChangedType.ItemChanged:
                    // Only the changed row's cached height is dropped, and only that cell is
                    // repainted.
                    ResetRowInfoCache(e.NewIndex);
 					Invalidate(e.NewIndex);
 					break;
 			}
 		}
 
 		private void OnBindingManagerPositionChanged(object sender, EventArgs e)
 		{
			// Keeps the selection in step with a position change made by other bound controls. The
			// check stops a change from bouncing back from ChangeSelection.
			if((BindingManager != null) && (this.SelectedIndex != this.BindingManager.Position))
				Select(this.BindingManager.Position, true, 0);
 		}

		/// <summary>
		/// Gets binding manager form data source and secondary data member.
		/// </summary>
		protected CurrencyManager BindingManager
		{
			get
			{
				return m_bindingManager;
			}
		}

		internal virtual int DataObjectCount
		{
			get
			{
				if (m_bindingManager == null)
					return 0;
				return m_bindingManager.Count;
			}
		}

		private void HookDataContextBindingManager(BindingManagerBase bmb, bool bHook)
		{
			if (bmb == null)
			{
				return;
			}
			if (bHook)
			{
				bmb.CurrentItemChanged += new EventHandler(this.OnDataContextCurrentItemChanged);
			}
			else
			{
				bmb.CurrentItemChanged -= new EventHandler(this.OnDataContextCurrentItemChanged);
			}
		}

		private void OnDataContextCurrentItemChanged(object sender, EventArgs e)
		{
			// Set only for this call so that a change of the current item in the data context
			// rebinds the list without ResetScrollPosition clearing the selection and scrolling
			// back to the top.
			this.m_bNotResetPosition = true;
			this.NotifyDataSourceChanged(false);
			this.m_bNotResetPosition = false;
		}

		/// <summary>
		/// Called when the value of the DataContext property changes.
		/// </summary>
		/// <param name="e">The event data</param>
		protected override void OnDataContextChanged(EventArgs e)
		{
			this.HookDataContextBindingManager(this.m_dataContextBindingManager, false);
			this.m_dataContextBindingManager = null;
			object obj = this.DataContext;
			if (obj != null)
			{
				// The data context's binding manager is hooked so that moving its current item
				// rebinds a source taken from DataSourceMember.
				this.m_dataContextBindingManager = this.BindingContext[obj];
				if (this.m_dataContextBindingManager != null)
				{
					this.HookDataContextBindingManager(this.m_dataContextBindingManager, true);
				}
			}
			base.OnDataContextChanged(e);
			this.NotifyDataSourceChanged(false);
		}

		///<summary>
		///Occurs when the binding context has been changed.
		///</summary>
		///<param name="e">A <see cref="T:System.EventArgs"></see> that contains the event data.</param>
		protected override internal void OnBindingContextChanged(EventArgs e)
		{
			if (this.m_dataSource != null)
			{
				// A new binding context needs a new currency manager for the same source, so the
				// rebind is forced even though the value has not changed.
				this.SetDataSource(this.m_dataSource, true);
			}
			base.OnBindingContextChanged(e);
		}
 		#endregion

		#region Templates
		internal UIControl m_dataTemplate;
		internal UIControl m_selectedDataTemplate;
		private DataTemplateSelector m_dataTemplateSelector;

        /// <summary>
        /// Provides behavior for the DataTemplate, SelectedDataTemplate and DataTemplateSelector properties of a <see cref="UIGridLayout"/> control.  
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Category("Templates")]
        public DataTemplateSelector DataTemplateSelector
        {
            get { return m_dataTemplateSelector; }
            set
            {
                if (m_dataTemplateSelector != value)
                {
                    m_dynamicRowsList = null;
                    m_dataTemplateSelector = value;
                    Invalidate();
                }
            }
        }

		/// <summary>
		/// Determines if the DataTemplateSelector property needs to be persisted.
		/// </summary>
		protected virtual bool ShouldSerializeDataTemplateSelector()
		{
			return this.DataTemplateSelector!=null;
		}

		/// <summary>
		/// Resets the DataTemplateSelector property to its default value.
		/// </summary>
		public virtual void ResetDataTemplateSelector()
		{
            this.DataTemplateSelector = null;
		}

        internal protected UIControl SelectTemplate(int itemIndex)
        {
            object item = null;
            if (this.BindingManager != null)
            {
                // An index outside the list is normalised to -1, so templates get no data object
                // and are treated as unselected.
                if (itemIndex >= 0 && itemIndex < this.DataObjectCount)
                    item = this.BindingManager.List[itemIndex];
                else
                    itemIndex = -1;
            }

            UIControl selectedTemplate = SelectTemplate(item, itemIndex);
            SelectTemplateData(selectedTemplate, itemIndex);
            return selectedTemplate;
        }

        /// <summary>
        /// Selects the correct data template for a given item.
        /// </summary>
        /// <param name="item">Data object to select template for.</param>
        /// <param name="itemIndex">Index of the data object.</param>
        /// <returns>The template for the given data object</returns>
        protected virtual UIControl SelectTemplate(object item, int itemIndex)
        {
            UIControl res = null;
            if (this.DataTemplateSelector != null)
            {
                res = this.DataTemplateSelector.SelectTemplate(this, item, itemIndex);
                // Templates returned by the selector are registered with this list on first use.
                if (res != null && !res.IsTemplate)
                    res.RegisterAsTemplate(this);
            }
            else if (itemIndex >= 0 && itemIndex == this.SelectedIndex)
                res = SelectedDataTemplate;
            else
                res = DataTemplate;
            return res;
        }

        /// <summary>
        /// Selects the correct data for a template.
        /// </summary>
        /// <param name="template">Template.</param>
        /// <param name="itemIndex">Index of the data object.</param>
        protected void SelectTemplateData(UIControl template, int itemIndex)
        {
            if (template != null)
            {
                object dataSource = this.DataSource;
                // Currency manager providers hand each template its own item. Otherwise the
                // template binds to the whole source and its binding manager position selects the
                // row.
                if (dataSource is ICurrencyManagerProvider)
                {
                    if (itemIndex >= 0 && itemIndex < this.DataObjectCount)
                        template.DataContext = BindingManager.List[itemIndex];
                    else
                        template.DataContext = null;
                }
                else
                {
                    template.DataContext = dataSource;
                    if (itemIndex >= 0 && template.DataContext != null)
                    {
                        BindingManagerBase b = template.BindingContext[template.DataContext];
                        if (b != null && b is CurrencyManager)
                            b.Position = itemIndex;
                    }
                }
            }
        }

 		/// <summary>
 		/// Gets or sets item template.
 		/// </summary>
 		[Browsable(false)]
 		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
 		[Category("Templates")]
		public virtual UIControl DataTemplate
		{
			get{ return m_dataTemplate; }
			set
			{
				if(m_dataTemplate!=value)
				{
					// reregister as template
					this.ResetAutoSizeValue();
					if (m_dataTemplate != null)
					{
						m_dataTemplate.SetContainer(null, null);
						m_dataTemplate.SetFlags(ElementInternalFlags.Template, false);
					}
                    m_dynamicRowsList = null;
					m_dataTemplate = value;

                    if (m_dataTemplate != null)
                        m_dataTemplate.RegisterAsTemplate(this);

					Invalidate();
				}
			}
		}
		
		/// <summary>
		/// Gets or sets selected row item template.
		/// </summary>
		[Browsable(false)]
 		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Category("Templates")]
        public virtual UIControl SelectedDataTemplate
        {
            get { return m_selectedDataTemplate; }
            set
            {
                if (m_selectedDataTemplate != value)
                {
                    // reregister as template
                    if (m_selectedDataTemplate != null)
                    {
                        m_selectedDataTemplate.SetContainer(null, null);
                        m_selectedDataTemplate.SetFlags(ElementInternalFlags.Template, false);
                    }
                    m_dynamicRowsList = null;
                    m_selectedDataTemplate = value;

                    if (m_selectedDataTemplate != null)
                        m_selectedDataTemplate.RegisterAsTemplate(this);

                    Invalidate();
                }
            }
        }
		#endregion

 		#region Layout
 		private Thickness m_cellPadding = Thickness.Empty;
 		/// <summary>
 		/// Gets or sets the padding inside the cells.
 		/// </summary>
 		[Category("Layout")]
		public Thickness CellPadding
		{
			get{ return m_cellPadding; } 
			set{ m_cellPadding = value; }
		}

		internal System.Drawing.Size m_cellSize = new System.Drawing.Size(1, 1);

		private System.Drawing.Size m_cellMinimumSize = DefaultMinCellSize;

        internal System.Drawing.Size m_AutoCellSize = System.Drawing.Size.Empty;
        internal int m_oldFontHeight;

		internal int m_columns;
		internal int m_rows;
		private ListViewInfo m_viewX = ListViewInfo.Empty;
		internal ListViewInfo m_viewY = ListViewInfo.Empty;

        /// <summary>
        /// Gets the default size of the control.
        /// </summary>
        protected override internal System.Drawing.Size DefaultSize
        {
            get { return new System.Drawing.Size(80, 100); }
        }

 		/// <summary>
 		/// Get or set list view orientation.
 		/// </summary>
 		[Category("Behavior"), Description("Get or set list view orientation.")]
 		public Orientation Orientation
 		{
 			get
 			{	
 				if(TouchScrollDirection == ScrollDirection.Horizontal)
                    return Orientation.Horizontal;
                return Orientation.Vertical;
 			}
 			set
 			{
				if (this.Orientation != value)
				{
					TouchScrollDirection = value == Orientation.Vertical ? ScrollDirection.Vertical : ScrollDirection.Horizontal;
					SetFlags(ElementInternalFlags.LayoutUpdated, true);
					Invalidate();
				}
 			}
 		}

		/// <summary>
		/// Gets or sets cell size.
		/// </summary>
		/// <exception cref="ArgumentException">Size must be a positive number.</exception>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public System.Drawing.Size CellSize
		{
			get
			{
				return m_cellSize;
			}
			set
			{
				// Values are raised to the minimum cell size first. The positive check then
				// rejects sizes that are still zero or negative, which is only possible with a
				// non-positive minimum.
				if (value.Width < m_cellMinimumSize.Width) 
                    value.Width = m_cellMinimumSize.Width;
                if (value.Height < m_cellMinimumSize.Height) 
                    value.Height = m_cellMinimumSize.Height;
                if (m_cellSize != value)
				{
					if (value.Width <= 0 || value.Height <= 0)
					{
						throw new System.ArgumentException("Value must be a positive number.");
					}
					m_cellSize = value;
					SetFlags(ElementInternalFlags.LayoutUpdated, true);
					// An explicit cell size turns off automatic cell sizing.
					SetFlags(ScrollViewFlags.AutoResizeCell, false);
				}
			}
		}

		/// <summary>
		/// Gets or sets minimum cell size.
		/// </summary>
		[Category("Layout")]
		public System.Drawing.Size CellMinimumSize
		{
			get { return m_cellMinimumSize; }
			set
			{
				if (m_cellMinimumSize != value)
				{
                    System.Drawing.Size oldCellSize = m_cellSize;
					m_cellMinimumSize = value;
					// The minimum is checked against the measured auto size, not the current cell
					// size, and it only raises the cell size.
					if (m_AutoCellSize.Width < m_cellMinimumSize.Width)
					{
						m_cellSize.Width = m_cellMinimumSize.Width;
						SetFlags(ElementInternalFlags.LayoutUpdated, true);
					}
					if (m_AutoCellSize.Height < m_cellMinimumSize.Height)
					{
						m_cellSize.Height = m_cellMinimumSize.Height;
                        SetFlags(ElementInternalFlags.LayoutUpdated, true);
					}
                    if (oldCellSize != m_cellSize)
					{
                        if (Parent != null && HasFlags(ScrollViewFlags.AutoResizeCell) && HasFlags(ElementInternalFlags.LayoutUpdated))
                            Parent.SetFlags(ElementInternalFlags.RearrangePanel, false);
						Invalidate();
					}
				}
			}
		}

		internal int TopVisibleRow
		{
			get
			{
				return m_viewY.StartIndex;
			}
		}

		internal int BottomVisibleRow
		{
			get
			{
				return m_viewY.EndIndex;
			}
		}

		private int m_animationDelay = 300;

		/// <summary>
		/// Gets or sets the animation delay.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int AnimationDelay
		{
			get
			{
				return m_animationDelay;
			}
			set
			{
				m_animationDelay = value;
			}
		}

		/// <summary>
		/// Gets bounds of cell with given index.
		/// </summary>
		/// <param name="iIndex">Tested cell's index.</param>
		/// <returns>Bounds of cell with given index.</returns>
		public System.Drawing.Rectangle GetCellBounds(int iIndex)
		{
			if(iIndex >= 0 && iIndex < DataObjectCount && !DocumentSize.IsEmpty)
			{
				if (m_dynamicRowsList != null)
					return m_dynamicRowsList.GetCellBounds(iIndex, ref m_viewY);

                UIControl template = SelectTemplate(iIndex);
                if (template != null)
                {
                    int row, column;
                    if (TouchScrollDirection == ScrollDirection.Horizontal)
                    {
                        // In horizontal mode the items fill each column top to bottom, so the
                        // column is index / rows. In vertical mode they fill each row, so the row
                        // is index / columns.
                        column = iIndex / this.m_rows;
                        row = iIndex % this.m_rows;
                    }
                    else
                    {
                        row = iIndex / this.m_columns;
                        column = iIndex % this.m_columns;
                    }
                    // The cell bounds leave out the padding. Each cell keeps the full m_cellSize
                    // pitch, and the padding is taken from the leading edge.
                    System.Drawing.Size cellSize = new System.Drawing.Size(m_cellSize.Width - m_cellPadding.Horizontal, m_cellSize.Height - m_cellPadding.Vertical);
                    System.Drawing.Point pos = new System.Drawing.Point(m_cellPadding.Left + column * m_cellSize.Width, m_cellPadding.Top + row * m_cellSize.Height);
                    template.SetPosition(pos, cellSize);
                    return template.Bounds;
                }
            }
			return System.Drawing.Rectangle.Empty;
		}

        /// <summary>
        /// Copies the bounds of the cell to the passed rectangle and returns true if the cell intersects the bounds of this element, false otherwise.
        /// </summary>
        /// <param name="iIndex">Index of cell whose visibility is to be tested.</param>
        /// <param name="cell">Cell's bounds will be copied to this parameter.</param>
        /// <returns>true if cell intersects the bounds of this element, false otherwise.</returns>
        public bool IsVisible(int iIndex, ref System.Drawing.Rectangle cell)
        {
            if (iIndex >= 0 && iIndex < DataObjectCount)
            {
                cell = GetCellBounds(iIndex);
                return cell.IntersectsWith(this.Bounds);
            }
            return false;
        }

 		/// <summary>
 		/// Invalidates cell with given index.
 		/// </summary>
 		/// <param name="iIndex">Index of invalidated cell.</param>
 		public void Invalidate(int iIndex)
 		{
            if (m_dynamicRowsList == null)
            {
                System.Drawing.Rectangle rect = GetCellBounds(iIndex);
                InvalidateContent(rect);
            }
            else if (m_viewY.StartIndex <= iIndex && iIndex <= m_viewY.EndIndex)
            {
                System.Drawing.Rectangle rect = this.ContentRectangle;
                int pos = m_viewY.StartViewPos;
                int margin = m_cellPadding.Vertical;
                int height;
                // Rows with variable heights are summed from the first visible row to find the
                // row's top. A row height of 0 is not measured yet, so everything from that point
                // down is invalidated.
                for (int i = m_viewY.StartIndex; i < iIndex; i++)
                {
                    height = m_dynamicRowsList.GetRowHeight(i);
                    if (height == 0)
                    {
                        rect.Y += pos;
                        Invalidate(rect);
                        return;
                    }
                    pos += height + margin;
                }
                rect.Y += pos;
                height = m_dynamicRowsList.GetRowHeight(iIndex);
                if (height > 0) rect.Height = height + margin;
                Invalidate(rect);
            }
            else if (m_viewY.StartIndex > iIndex && iIndex == m_selectedIndex)
            {
                InvalidateContent();
            }
 		}

		/// <summary>
		/// Converts the index of a list item to a position on the scroll surface. The position is the position of this item when the scrollOrigin is set to TopLeft.
		/// </summary>
		/// <param name="iIndex">The index of the list item.</param>
		/// <returns>A position on the scroll surface.</returns>
		internal System.Drawing.Point IndexToScrollPos(int iIndex)
		{
			if (iIndex < 0)
				iIndex = 0;

			// The upper bound is DataObjectCount, not Count-1, so the end-of-list position is
			// valid.
			if (iIndex > DataObjectCount)
				iIndex = DataObjectCount;

			int row, col;
			if (TouchScrollDirection == ScrollDirection.Horizontal)
			{
				col = iIndex / this.m_rows;
				row = iIndex % this.m_rows;
			}
			else
			{
				row = iIndex / this.m_columns;
				col = iIndex % this.m_columns;
			}
			return new System.Drawing.Point(col * m_cellSize.Width, row * m_cellSize.Height);
		}

		/// <summary>
		/// Adjusts the scrolling position to ensure that the cell with the given index is completely visible.
		/// </summary>
		/// <param name="iIndex">The index of the list item.</param>
		/// <param name="animationTimeout">The time in miliseconds that the scrolling animation will take. If the animation period is negative the default animation period is used. If the animation period is 0 the item is immediately displayed.</param>
		/// <returns>True if position has been changed, false otherwise.</returns>
		public bool EnsureVisible(int iIndex, int animationTimeout)
		{
			System.Drawing.Size size = this.ContentSize;
			System.Drawing.Point contentLoc = this.ScrollPosition;
			if (animationTimeout < 0)
				animationTimeout = m_animationDelay;

			int row, col;
			if (TouchScrollDirection == ScrollDirection.Horizontal)
			{
				col = iIndex / this.m_rows;
				row = iIndex % this.m_rows;
			}
			else
			{
				row = iIndex / this.m_columns;
				col = iIndex % this.m_columns;
			}

            // Horizontal adjustment is only done when there is more than one column.
            if (m_columns > 1)
    			contentLoc.X = CalculateVisibility(contentLoc.X, contentLoc.X - ViewOrigin.X, col, this.m_columns, CellSize.Width, size.Width);
			contentLoc.Y = CalculateVisibility(contentLoc.Y, contentLoc.Y - ViewOrigin.Y, row, this.m_rows, CellSize.Height, size.Height);
			if (contentLoc != this.ScrollPosition)
			{
				if(animationTimeout > 0)
				{
					// Repaint now so the animation starts from the current frame.
					Refresh();
					SetScrollPosition( contentLoc, animationTimeout );
				}
				else
				{
					this.ScrollPosition = contentLoc;
					Invalidate();
				}
				return true;
			}
			return false;
		}

		private int CalculateVisibility(int pos, int y, int index, int count, int cellSize, int contentSize)
		{
			if (0 <= index && index < count)
			{
				// y is the scroll offset without the view origin, so first and last are the
				// indices of the cells that are at least partly visible.
				int first = y / cellSize; //first visible cell
				int last = (y + contentSize - 1) / cellSize;//last visible cell

				if( index < first)
					return (index) * cellSize;

				// Scroll so the target becomes the last visible cell when it lies past the last
				// visible cell or is cut off at the far edge. The start moves back by the number
				// of visible cells minus one, and does not go below 0.
				if( index > last || (index + 1) * cellSize - y - 1 > contentSize)
				{
					int diff = (last - first);
					index -= (diff - 1);
					if (index < 0)
						index = 0;
					return (index) * cellSize;
				}
			}
			return pos;
		}

		/// <summary>
		/// Enables or disables automatic cell size resizing.
		/// </summary>
		[Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool EnableAutoResizeCell
		{
			get
			{
				return HasFlags(ScrollViewFlags.AutoResizeCell);
			}
			set
			{
				if (SetFlags(ScrollViewFlags.AutoResizeCell, value))
					ResetAutoCellSize(true);
			}
		}

		/// <summary>
		/// Resizes cell to desired size.
		/// </summary>
		public void ResetAutoCellSize(bool bRecalculateDocument)
        {
            if (HasFlags(ScrollViewFlags.AutoResizeCell))
            {
                // A height of 0 tells GetOptimalCellSize to measure again on next use.
                m_AutoCellSize.Height = 0;
                if (bRecalculateDocument)
                {
                    UpdateLayout();
                }
                else
                {
                    SetFlags(ElementInternalFlags.LayoutUpdated, true);
                }
            }
        }
        #endregion

        #region SelectionList
        internal int m_selectedIndex = -1;
        internal ChangeAction m_selectionAction;

        public override void ResetScrollPosition()
        {
            // A new scroll start clears the selection, and that raises the selection events.
            if (this.SelectedIndex != -1)
            {
                this.SelectedIndex = -1;
            }
            base.ResetScrollPosition();
        }

        /// <summary>
        /// Gets a value between -1 and DataObjectCount inclusive that specifies the current selection.
        /// -1 if no item is currently selected.
        /// </summary>
        [Bindable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public int SelectedIndex
        {
            get { return m_selectedIndex; }
            set
            {
                Select(value, false, -1);
            }
        }

        /// <summary>
        /// Gets or sets the item from the index provided by the <see cref="SelectedIndex"/> property. 
        /// Primarily used when the list control's data is bound to a collection. 
        /// Data in this collection can accessed through this property, not the collection itself.
        /// </summary>
        [Bindable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public object SelectedItem
        {
            get 
            { 
                int index = this.SelectedIndex;
                if (index < 0)
                    return null;
                if (this.BindingManager == null || index >= this.BindingManager.Count)
                    return null;
                
                return this.BindingManager.List[index];
            }
            set
            {
                if (this.BindingManager != null && value != null)
                {
                    object curr = this.SelectedItem;
                    if (curr == null || !value.Equals(curr))
                    {
                        // Linear search with Equals. The first match wins, and a value that is not
                        // found leaves the selection unchanged.
                        for (int i = 0; i < this.DataObjectCount; i++)
                        {
                            object o = this.BindingManager.List[i];
                            if (o != null && value.Equals(o))
                            {
                                this.SelectedIndex = i;
                                break;
                            }
                        }
                    }
                }
                else
                    this.SelectedIndex = -1;
            }
        }

		/// <summary>
		/// Selects item with given index.
		/// </summary>
		/// <param name="iIndex">Index of item to be selected.</param>
		/// <param name="ensureVisible">Set true if you want to make sure that item at iIndex is visible.</param>
		public void Select(int iIndex, bool ensureVisible)
        {
            Select(iIndex, ensureVisible, -1);
        }

        internal bool ChangeSelection(int iIndex)
        {
            int o = this.SelectedIndex;
            // The requested index is clamped. With no items it becomes -1, and an index past the
            // end becomes the last item. Negative indexes below -1 are not clamped.
            if (this.DataObjectCount == 0)
                iIndex = -1;
            else if (this.DataObjectCount <= iIndex)
                iIndex = this.DataObjectCount - 1;
            if (iIndex != o)
            {
                SelectedIndexChangingEventArgs e = new SelectedIndexChangingEventArgs(iIndex, o, m_selectionAction);
                // A handler can cancel the change. When it does, nothing is changed and Select
                // raises no events.
                OnSelectedIndexChanging(e);
                if (e.Cancel)
                    return false;

                this.m_selectedIndex = iIndex;
                // The currency manager's position follows the selection. Its PositionChanged then
                // finds the indexes equal and does not select again.
                if (m_selectedIndex >= 0 && BindingManager != null)
                    this.BindingManager.Position = m_selectedIndex;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Selects item with given index,  <see cref="SelectedIndex"/>.
        /// </summary>
        /// <param name="iIndex">Index of item to be selected.</param>
        /// <param name="ensureVisible">Set true if you want to make sure that item at iIndex is visible.</param>
        /// <param name="animationDelay">Delay of smooth scrolling gesture.</param>
        public virtual bool Select(int iIndex, bool ensureVisible, int animationDelay)
		{
            int oldIndex = SelectedIndex;
            if (ChangeSelection(iIndex))
            {
                // Cell invalidation runs only when the list is live on screen. Selection events
                // are still raised when the list is hidden or used as a template.
                if (!IsLayoutSuspended && ElementContainer.Visible && !IsTemplate && CanInvalidate)
                {
                    bool refresh = false;
                    if (oldIndex >= 0)
                    {
                        int newIndex = m_selectedIndex;
                        // Invalidate(int) reads m_selectedIndex to decide whether a row above the
                        // view needs a full repaint, so the old index is put back for this one
                        // call and then the new one is restored.
                        m_selectedIndex = oldIndex;
                        Invalidate(m_selectedIndex);
                        m_selectedIndex = newIndex;
                        ResetRowInfoCache(oldIndex);
                        refresh = true;
                    }
                    if (m_selectedIndex >= 0)
                    {
                        refresh = true;
                        ResetRowInfoCache(m_selectedIndex);
                        // A scroll triggered by EnsureVisible already repaints, so the cell is
                        // invalidated only when no scroll happened. In that case the extra
                        // container update is skipped.
                        if (!ensureVisible || !EnsureVisible(m_selectedIndex, animationDelay))
                            Invalidate(m_selectedIndex);
                        else
                            refresh = false;
                    }

                    if (refresh)
                    {
                      ElementContainer.Update();
                    }
                }
                
                OnSelectedItemChanged(EventArgs.Empty);
                OnSelectedIndexChanged(new SelectedIndexChangedEventArgs(m_selectedIndex, oldIndex, m_selectionAction));
                
                return true;
            }

            return false;
		}


        private SelectedIndexChangingEventHandler m_selectedIndexChangingHandler;
        private SelectedIndexChangedEventHandler m_selectedIndexChangedHandler;
        private EventHandler m_selectedItemChangedHandler;

        /// <summary>
        /// Event raised before selected index changed.
        /// </summary>
        public event SelectedIndexChangingEventHandler SelectedIndexChanging
        {
            add
            {
                // Handler lists are changed under a lock on this instance. Raising them does not
                // take the lock.
                lock (this)
                    m_selectedIndexChangingHandler += value;
            }
            remove
            {
                lock (this)
                    m_selectedIndexChangingHandler -= value;
            }
        }
        
        /// <summary>
        /// Raises the SelectedIndexChanging event.
        /// </summary>
        protected virtual void OnSelectedIndexChanging(SelectedIndexChangingEventArgs e)
        {
            // While SelectionNtfLocked is set, the changing and changed events are not raised.
            // SelectedItemChanged is still raised.
            if (m_selectedIndexChangingHandler != null && !HasFlags(ScrollViewFlags.SelectionNtfLocked))
                m_selectedIndexChangingHandler(this, e);
        }

        public event SelectedIndexChangedEventHandler SelectedIndexChanged
        {
            add
            {
                lock (this)
                    m_selectedIndexChangedHandler += value;
            }
            remove
            {
                lock (this)
                    m_selectedIndexChangedHandler -= value;
            }
        }
        
        /// <summary>
        /// Event raised when selected index changed.
        /// </summary>
        protected virtual void OnSelectedIndexChanged(SelectedIndexChangedEventArgs e)
        {
            if (m_selectedIndexChangedHandler != null && !HasFlags(ScrollViewFlags.SelectionNtfLocked))
                m_selectedIndexChangedHandler(this, e);
        }

        public event EventHandler SelectedItemChanged
        {
            add
            {
                lock (this)
                    m_selectedItemChangedHandler += value;
            }
            remove
            {
                lock (this)
                    m_selectedItemChangedHandler -= value;
            }
        }
        
        /// <summary>
        /// Raises the SelectedItemChanged event.
        /// </summary>
        protected virtual void OnSelectedItemChanged(EventArgs args)
        {
            if (m_selectedItemChangedHandler != null)
                m_selectedItemChangedHandler(this, args);
        }

        #endregion

        #region Draw & Layout
        private DynamicRowsList m_dynamicRowsList;

        internal override void DrawElement(UIPaintEventArgs e, System.Drawing.Point pos)
        {
            if (HasFlags(ElementInternalFlags.LayoutUpdated))
                DoLayoutUpdate();
            // Layout is updated before loop scrolling is checked and drawn, so row and cell counts
            // are current.
            ValidateLoopScroll();
            base.DrawElement(e, pos);
        }
        
        /// <summary>
        /// Draws an element
        /// </summary>
        /// <param name="e">Information about the paint event</param>
        /// <param name="rect">Rectangle that bounds the element</param>
        protected override void OnPaint(UIPaintEventArgs e, System.Drawing.Rectangle rect)
        {
            if (this.DataObjectCount == 0)
                return;

            Size cSize= CellSize;
            if (cSize.Width <= 0 || cSize.Height <= 0)
                return;

            if (m_dataTemplate != null)
                this.m_dataTemplate.Enabled = this.Enabled;

            System.Drawing.Rectangle cr = this.ActualDrawObjects.ClipRectangle;
            ListViewDrawInfo drawX = new ListViewDrawInfo(cr.Left, cr.Right);
            ListViewDrawInfo drawY = new ListViewDrawInfo(cr.Top, cr.Bottom);

            bool bSelected = false;
            if (drawY.StartClipPos < rect.Top)
                drawY.StartClipPos = rect.Top;
            if (drawY.EndClipPos > rect.Bottom)
                drawY.EndClipPos = rect.Bottom;
            if (drawX.StartClipPos < rect.Left)
                drawX.StartClipPos = rect.Left;
            if (drawX.EndClipPos > rect.Right)
                drawX.EndClipPos = rect.Right;
            
            // calulate drawing
            drawX.CanScrollInLoop = drawY.CanScrollInLoop = CanScrollInLoop();
            CalculateDraw(ref m_viewX, ref drawX, ScrollPosition.X, this.ViewOrigin.X, cSize.Width, m_columns, rect.Left, rect.Right);
            if (m_dynamicRowsList != null)
                m_dynamicRowsList.CalculateDraw(e.Graphics, ref m_viewY, ref drawY, ScrollPosition.Y, this.ViewOrigin.Y, m_rows, rect.Top, rect.Bottom);
            else
                CalculateDraw(ref m_viewY, ref drawY, ScrollPosition.Y, this.ViewOrigin.Y, cSize.Height, m_rows, rect.Top, rect.Bottom);

            drawX.StartDrawPos += m_cellPadding.Left;
            drawY.StartDrawPos += m_cellPadding.Top;
            
            // First pass draws every visible cell except the selected one. If that pass met the
            // selected index, a second pass draws only that cell, so it is painted last with the
            // selected template state.
            DrawItems(e, ref drawX, ref drawY, ref bSelected);
            if (bSelected)
            {
                if (this.SelectedIndex >= 0)
                    DrawItems(e, ref drawX, ref drawY, ref bSelected);
            }
            // The cached view ranges are kept relative to the element, so the paint rectangle
            // offset is removed after drawing.
            m_viewX.OffsetView(-rect.Left);
            m_viewY.OffsetView(-rect.Top);
        }
        
 		/// <summary>
 		/// Called when element lost focus.
 		/// </summary>
        protected override internal void OnLostFocus()
		{
			base.OnLostFocus();
			this.Invalidate();
		}

		/// <summary>
		/// Called when element gotten focus.
 		/// </summary>
		protected override internal void OnGotFocus()
		{
			base.OnGotFocus();
			this.Invalidate();
		}

        internal override void ResetChildrenDrawObject(Renvaren.UIElements.Internals.DrawObjects.Flags flags)
        {
            if (this.m_dataTemplate != null)
            {
                m_dataTemplate.ResetActualDrawObjects(flags);
            }
            if (m_selectedDataTemplate != null)
            {
                m_selectedDataTemplate.ResetActualDrawObjects(flags);
            }
            base.ResetChildrenDrawObject(flags);
        }

        internal override bool CanScrollInLoop()
        {
            if (!base.CanScrollInLoop())
                return false;

            switch (this.TouchScrollDirection)
            {
                case ScrollDirection.Horizontal:
                    // Loop scrolling needs content at least as long as the view. A shorter list
                    // cannot wrap.
                    if (this.m_columns * this.m_cellSize.Width < this.Bounds.Width - this.m_cellPadding.Horizontal)
                        return false;
                    break;
                case ScrollDirection.Vertical:
                    if (this.m_rows * this.m_cellSize.Height < this.Bounds.Height - this.m_cellPadding.Vertical)
                        return false;
                    break;
            }
            return true;
        }

		
 		private void DrawItems(UIPaintEventArgs e, ref ListViewDrawInfo drawX, ref ListViewDrawInfo drawY, ref bool bSelected)
        {
            Rectangle rect= e.Clip.Rectangle;
            Point pos= new Point(drawX.StartDrawPos, drawY.StartDrawPos);
            int objectIndex;
            Size cSize = CellSize;
            Size cSizeMargin= this.m_cellPadding;
            Size cellSize = new Size(cSize.Width - cSizeMargin.Width, cSize.Height - cSizeMargin.Height);
            int row, col;

            bool bSelectedFound = false;

			col = drawX.StartDrawIndex;
            row = drawY.StartDrawIndex;

            if (bSelected && this.m_selectedDataTemplate != null)
            {
                if (this.Focused)
                    this.m_selectedDataTemplate.CreateActualDrawObjects(ElementState.Focused);
                else 
                    this.m_selectedDataTemplate.CreateActualDrawObjects((this.Enabled ? ElementState.Normal : ElementState.Disabled));
            }


			if (TouchScrollDirection == ScrollDirection.Horizontal)
			{
				int savePosY = pos.Y;

				while(pos.X < drawX.EndClipPos)
				{
					int saveX = pos.X + cSize.Width;
					// Columns outside the list are skipped without looping. Past the end, drawing
					// stops. Before the start, the position advances to the first real column.
					if (!drawX.CanScrollInLoop && (col < 0 || col >= this.m_columns))
					{
						if (col >= this.m_columns)
							break;
						col++;
						pos.X = saveX;
						continue;
					}
					else if (col >= this.m_columns)
						col = 0;

					pos.Y = savePosY;

					for(int rowCnt = row; pos.Y < drawY.EndClipPos && rowCnt < m_rows; rowCnt++)
					{
						objectIndex = ToIndex(rowCnt, col);
						if (objectIndex >= this.DataObjectCount)
							break;

						bool bSel= m_selectedIndex == objectIndex;
						if (bSel)
							bSelectedFound = true;
						// This draws either the unselected cells or only the selected one,
						// depending on the pass.
						if (!bSelected && !bSel || bSelected && bSel)
						{
							UIControl template = SelectTemplate(objectIndex);
							if (template != null)
							{
								template.SetPosition(pos, cellSize);

								if(drawX.InClipHArea(template))
									OnPaintCell(e, rowCnt, col, template);
							}
						}
						pos.Y = pos.Y + cSize.Height;
					}
					col++;
					pos.X = saveX;
				}
			}
			else
			{
				int posX = pos.X;

				while(pos.Y < drawY.EndClipPos)
				{
					int saveY = pos.Y + cSize.Height;
					if (!drawX.CanScrollInLoop && (row < 0 || row >= this.m_rows))
					{
						if (row >= this.m_rows)
							break;
						row++;
						pos.Y = saveY;
						continue;
					}
					else if (row >= this.m_rows)
						row = 0;
					
					pos.X = posX;

					if (m_dynamicRowsList != null)
					{
						UIControl template = SelectTemplate(row);
						Size size = cellSize;
						size.Height = m_dynamicRowsList.CalculateRowHeight(e.Graphics, template, row);
						if (template != null)
						{
							template.SetPosition(pos, size);

							if (drawX.InClipHArea(template))
								OnPaintCell(e, row, 0, template);
						}
						// Variable rows advance by their own measured height plus the vertical
						// padding, not by the fixed cell height.
						saveY = pos.Y + size.Height + cSizeMargin.Height;
					}
					else
					{
						for(int colCnt = col; pos.X < drawX.EndClipPos && colCnt < this.m_columns; colCnt++)
						{
							objectIndex = ToIndex(row, colCnt);

							bool bSel= m_selectedIndex == objectIndex;
							if (bSel)
								bSelectedFound = true;
							if (!bSelected && !bSel || bSelected && bSel)
							{
								UIControl template = SelectTemplate(objectIndex);
								if (template != null)
								{
									template.SetPosition(pos, cellSize);

									if(drawX.InClipHArea(template))
										OnPaintCell(e, row, colCnt, template);
								}
							}
							pos.X = pos.X + cSize.Width;
						}
					}
					row++;
					pos.Y = saveY;
				}
			}
			bSelected = bSelectedFound;
 		}

        /// <summary>
        /// Method can be overriden in derived classes to paint an individual cell of this list. 
        /// </summary>
        /// <param name="e">Paint event argumentes.</param>
        /// <param name="row">The absolute row index of the painted cell.</param>
        /// <param name="col">The absolute column index of the painted cell.</param>
        /// <param name="template">The cell template which is to be drawn.</param>
        protected virtual void OnPaintCell(UIPaintEventArgs e, int row, int col, UIControl template)
        { 
            template.DrawElement(e, template.Bounds.Location);
        }


		private void CalculateDraw(ref ListViewInfo rowInfo, ref ListViewDrawInfo draw, int scrollPos, int viewOffset, int itemSize, int count, int minViewPos, int maxViewPos)
		{
			int logPos, viewPos;

			logPos = scrollPos / itemSize;
			// Start drawing
			// calulate position from scroll pos
			viewPos = -(scrollPos % itemSize);
			viewPos += minViewPos + viewOffset;
			// calulate row/column
			int startIndex = (viewPos - minViewPos + itemSize - 1) / itemSize; //first visible item
			logPos -= startIndex;
			viewPos -= startIndex * itemSize;

			if( logPos < 0)
			{
				if (draw.CanScrollInLoop)
				{
					if (count > 0)
					{
						// In loop mode a negative start row wraps to the end of the list. Example:
						// count 10 and logPos -3 give index 3 and logPos 7.
						int index = -logPos % count;
						logPos = count - index;
					}
				}
				else
				{
					// start of document
					viewPos += -logPos * itemSize;
					logPos = 0;
				}
			}

			rowInfo.StartIndex = logPos;
			rowInfo.StartLogPos = logPos * itemSize;
			rowInfo.StartViewPos = viewPos;

			//Find last visible item
			int index2 = ((maxViewPos - minViewPos) / itemSize) - 1;

			int posEnd = viewPos + (index2 + 1) * itemSize;
			index2 += logPos;

			while(posEnd < maxViewPos)
			{
				posEnd += itemSize;
				++index2;
			}

			// The last index is clamped to count-1, so EndIndex is -1 when the list is empty.
			if (index2 >= count)
				index2 = count - 1;

			rowInfo.EndIndex = index2;
			rowInfo.EndViewPos = rowInfo.StartViewPos + (index2 - logPos + 1) * itemSize;
			
			// Skip items that end before the clip start so only items overlapping the clipped
			// region are drawn. The count check keeps the index inside the list.
			while(draw.StartClipPos > viewPos + itemSize && logPos + 1 < count )
			{
				viewPos += itemSize;
				++logPos;
			}

			draw.StartDrawIndex = logPos;
			draw.StartDrawPos = viewPos;
		}

        private void ResetRowInfoCache(int iIndex)
        {
            if (m_dynamicRowsList != null)
                m_dynamicRowsList.Reset(iIndex);
        }

        internal System.Drawing.Size Measure(int count)
        {
            int childrenCount = DataObjectCount;
            if (count < 0 || count > childrenCount)
                count = childrenCount;
            
            System.Drawing.Size size = System.Drawing.Size.Empty;
            if (count > 0)
            {
                size = GetOptimalCellSize();
                size.Height *= count;
            }
            return CorrectMeasure(size);
        }

        /// <summary>
        /// Measures the UI element to its optimal size.
        /// </summary>
        /// <returns>The measured size of the UI element.</returns>
        protected override internal System.Drawing.Size Measure(System.Drawing.Graphics gx, System.Drawing.Size availableSize)
        {
            return Measure(-1);
        }

        internal int MeasureTemplateHeight(System.Drawing.Graphics gx, UIControl tmp, int iIndex)
        {
            // With no template, the row height is the cell height minus padding.
            if (tmp == null && (tmp = SelectTemplate(iIndex)) == null)
                return m_cellSize.Height - m_cellPadding.Vertical;

            System.Drawing.Size newSize = tmp.Size;
            if (tmp.VerticalAlignment == VAlignment.Stretch)
            {
                if (tmp.HorizontalAlignment == HAlignment.Stretch)
                    newSize.Width = m_cellSize.Width - m_cellPadding.Horizontal;
                // Stretched templates are measured with unlimited height, so the result is their
                // natural height.
                newSize.Height = MAX_CONTENT_SIZE;

                if (gx != null)
                    newSize = tmp.Measure(gx, newSize);
                else
                {
                    using (System.Drawing.Graphics graphics = ElementContainer.CreateGraphics())
                    {
                        newSize = tmp.Measure(graphics, newSize);
                    }
                }

                if (newSize.IsEmpty)
                    newSize = m_cellSize;
            }
            return newSize.Height;
        }

		internal static System.Drawing.Size DefaultMinCellSize = new System.Drawing.Size(30, 1);
        internal static int MAX_CONTENT_SIZE = Int32.MaxValue;
        internal static System.Drawing.Size MaxContentSize = new System.Drawing.Size(MAX_CONTENT_SIZE, MAX_CONTENT_SIZE);

        /// <summary>
        /// Calculates optimal cell size from its contents.
        /// </summary>
        /// <returns>Optimal cell size.</returns>
        protected System.Drawing.Size MeasureCellSize()
        {
            int selIndex = m_selectedIndex;
            // Clear the selection while measuring so item 0 is measured with the normal template,
            // not the selected one. The real index is put back before the layout is used.
            m_selectedIndex = -1; // the template might change when item is selected
            UIControl template = DataObjectCount > 0 ? SelectTemplate(0) : DataTemplate;
            ElementLayout layout = template.Layout;
            m_selectedIndex = selIndex;

            // A fixed-size template in both directions is used as it is, without measuring.
            if (layout.HorizontalAlignment != HAlignment.Stretch && layout.VerticalAlignment != VAlignment.Stretch)
                return layout.Size;

            System.Drawing.Size available = MaxContentSize;
            if (layout.HorizontalAlignment != HAlignment.Stretch)
                available.Width = layout.Width;
            if (layout.VerticalAlignment != VAlignment.Stretch)
                available.Height = layout.Height;
            return MeasureCellSize(available);
        }

		/// <summary>
        /// Measures the cell contents and returns the size that best fits them. Other cell height depends on this value.
		/// </summary>
		/// <param name="availableSize">Cell size that is available.</param>
		/// <returns>Optimal cell size.</returns>
        protected System.Drawing.Size MeasureCellSize(System.Drawing.Size availableSize)
        {
            System.Drawing.Size cellMargin = this.CellPadding;
            // A MAX_CONTENT_SIZE side is free and gets filled from measurement. Fixed sides lose
            // the padding before measuring and get it back afterwards.
            if (availableSize.Width == MAX_CONTENT_SIZE || availableSize.Height == MAX_CONTENT_SIZE)
            {
                if (availableSize.Width != MAX_CONTENT_SIZE)
                    availableSize.Width -= cellMargin.Width;
                if (availableSize.Height != MAX_CONTENT_SIZE)
                    availableSize.Height -= cellMargin.Height;

                System.Drawing.Size estimated = System.Drawing.Size.Empty;
                if (ElementContainer != null)
                {
                    using (System.Drawing.Graphics graphics = ElementContainer.CreateGraphics())
                    {
                        estimated = MeasureCellSize(graphics, availableSize);
                    }
                }
                else
                {
                    // Without a container, screen graphics are used for measuring.
                    using (ScreenGraphics g = new ScreenGraphics())
                    {
                        estimated = MeasureCellSize(g.Graphics, availableSize);
                    }
                }

                if (availableSize.Width == MAX_CONTENT_SIZE)
                    availableSize.Width = estimated.Width;
                if (availableSize.Height == MAX_CONTENT_SIZE)
                    availableSize.Height = estimated.Height;
            }
            availableSize.Width += cellMargin.Width;
            availableSize.Height += cellMargin.Height;
            return availableSize;
        }

        /// <summary>
        /// Actual method, that only measures the cells contents. Can be overriden in derived classes.
        /// </summary>
        /// <param name="gx">Graphics element to use to measure cells.</param>
        /// <param name="availableSize">Cell size that is available.</param>
        /// <returns>Optimal cell size.</returns>
        protected virtual System.Drawing.Size MeasureCellSize(System.Drawing.Graphics gx, System.Drawing.Size availableSize)
        {
            if (DataObjectCount > 0)
            {
                System.Drawing.Size res = System.Drawing.Size.Empty;

                int cnt = DataObjectCount; // nr. of templates to be measured
                int oldHeight = 0; // for performance reason
                // With a fixed width only the first item is measured. Otherwise every item is
                // measured and the widest and tallest are kept.
                if (availableSize.Width != MAX_CONTENT_SIZE)
                    cnt = 1;
                for (int i = 0; i < cnt; i++)
                {
                    UIControl template = SelectTemplate(i);

                    if (template != null)
                    {
                        System.Drawing.Size cellSize = System.Drawing.Size.Empty;
                        if (!template.MeasureNeeded())
                        {
                            cellSize = template.Layout.Size;
                        }

                        if (cellSize.IsEmpty)
                        {
                            cellSize = template.Measure(gx, availableSize);
                        }

                        if (res.Width < cellSize.Width)
                            res.Width = cellSize.Width;
                        if (res.Height < cellSize.Height)
                        {
                            res.Height = cellSize.Height;
                            if (oldHeight == 0)
                                oldHeight = res.Height;
                        }
                    }
                }

                return res;
            }

            return System.Drawing.Size.Empty;
        }

		internal int ToIndex(int row, int col)
		{
			if (TouchScrollDirection == ScrollDirection.Horizontal)
				return col * this.m_rows + row;
			else
				return row * this.m_columns + col;
		}

		/// <summary>
		/// Converts a Point to the index of the associated list item.
		/// </summary>
        /// <remarks>
        /// PositionToIndex converts a position to an index into the current list.
        /// Typically, a position is the position of the mouse when you are doing drag-and-drop operations.
        /// A position is in pixels within the coordinates of the top-left corner of the list.
        /// In order to determine the index to which the mouse has been dragged, 
        /// call this method from a mouse event, for example the MouseMove method. 
        /// 
        /// Position passed to this method has to be in actual coordinates (it shouldn't be translated to
        /// this display origin). If content origin was transformed inside this display then
        /// don't use this method! You'll get exception.
        /// 
        /// The point is usually the coordinates of the mouse, in which case the m_eventArgs.Location property can be 
        /// used to get the coordinates to pass to the method.
        /// </remarks>
        /// <param name="p">A System.Drawing.Point indicating the location in the Form. </param>
        /// <param name="fixLoopMargins">If loop scrolling on, corrects margin cells.</param>
        /// <returns>The zero-based index of the item at the specified location. If there is no item at the location/position, the method returns 0.</returns>
        public int PositionToIndex(System.Drawing.Point p, bool fixLoopMargins)
		{
            int pos = 0;
            int nItems;
            if ((nItems = DataObjectCount) > 0)
            {
                if (fixLoopMargins)
                {
                    if (this.TouchScrollDirection == ScrollDirection.Vertical)
                        pos = p.Y / m_cellSize.Height;
                    else
                        pos = p.X / m_cellSize.Width;
                    // Negative positions in loop mode are shifted by a multiple of the item count
                    // before the modulo, so the result stays in the range [0, nItems). This only
                    // works for positions less than 10 lists away.
                    if (pos < 0)
                        pos += 10 * nItems;
                    pos %= nItems;
                }
                else
                    if (this.TouchScrollDirection == ScrollDirection.Vertical)
                    {
                        // Integer division rounds toward zero, so a negative coordinate is shifted
                        // one cell down first. This makes it floor. Example: a cell height of 20
                        // and y -5 give -24/20 = -1, not 0.
                        if (p.Y < 0)
                            p.Y -= m_cellSize.Height - 1;
                        pos = p.Y / m_cellSize.Height;
                    }
                    else
                    {
                        if (p.X < 0)
                            p.X -= m_cellSize.Width - 1;
                        pos = p.X / m_cellSize.Width;
                    }
            }

			return pos;
		}

        /// <summary>
        /// Converts the index of a list item to a position on the control surface.
        /// </summary>
        /// <param name="iIndex">The index of the list item.</param>
        /// <returns>A position relative to the upper-left corner of the control.</returns>
        public System.Drawing.Point IndexToPosition(int iIndex)
        {
            int row, col;
            if (TouchScrollDirection == ScrollDirection.Horizontal)
            {
                col = iIndex / this.m_rows;
                row = iIndex % this.m_rows;
            }
            else
            {
                row = iIndex / this.m_columns;
                col = iIndex % this.m_columns;
            }
            return new System.Drawing.Point(col * m_cellSize.Width, row * m_cellSize.Height);
        }

        private bool bLockDocRecalc = false;
        internal override void DoLayoutUpdate()
        {
            if (!this.IsLayoutSuspended && !bLockDocRecalc)
            {
                bool autoResizeCell = HasFlags(ScrollViewFlags.AutoResizeCell);
                // Guards against re-entry, because OnLayoutUpdated can set LayoutUpdated and reach
                // DoLayoutUpdate again. The AutoResizeCell flag is saved and restored because
                // layout work, such as CellSize setters, can clear it.
                bLockDocRecalc = true;
                StopScroll();
                OnLayoutUpdated();
                SetFlags(ScrollViewFlags.AutoResizeCell, autoResizeCell);
                SetFlags(ElementInternalFlags.LayoutUpdated, false);
                bLockDocRecalc = false;
            }
        }

        private int TemplateHeight(UIControl tmp, ref bool bDynamicRow)
        {
            if (tmp.VerticalAlignment != VAlignment.Stretch)
                return tmp.Layout.Height;
            else
            {
                int cellHeight = tmp.FontHeight;
                // when FocusedText.FontHeight() is called, then the desired size is calculated
                // which sets LayoutUpdated to false, thus a consecutive call to SelectTemplate()
                // will use the old desired size value (if present)
                UIText tx = tmp.FocusedText;
                // A difference between the template's font height and its focused text font height
                // means rows can have different heights.
                if (tx != null && tx.Font != null && cellHeight != tx.FontHeight(ElementContainer))
                    bDynamicRow = true;
                return cellHeight;
            }
        }

        internal virtual bool SupportDynamicRows()
        {
            if (TouchScrollDirection == ScrollDirection.Vertical)
            {
                UIControl tmp = SelectTemplate(-1);
                bool bDynamicRow = false;
                int currentCellHeight = this.TemplateHeight(tmp, ref bDynamicRow);
                int cellHeight = currentCellHeight;
                if (!bDynamicRow)
                {
                    int oldSelection = m_selectedIndex;
                    // Pretend item 0 is selected to compare the selected template's height with
                    // the normal one. The real selection is restored right after.
                    m_selectedIndex = 0;
                    tmp = SelectTemplate(m_selectedIndex);
                    cellHeight = this.TemplateHeight(tmp, ref bDynamicRow);
                    m_selectedIndex = oldSelection;
                }

                if ((currentCellHeight != cellHeight) || bDynamicRow)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Method is called after any property of this control is changed.
        /// </summary>
        protected internal override void OnLayoutUpdated()
        {
            m_columns = 1;
            m_rows = this.DataObjectCount;

            // Per-row heights are used only when the selected and normal templates differ in
            // height, or when the font-based height does not match. Once created, the list is
            // dropped only when a template or the template selector changes.
            if (m_dynamicRowsList == null && m_rows > 0 && SupportDynamicRows())
                m_dynamicRowsList = new DynamicRowsList(this);

            // to support auto resize cell while switching to different template
            m_cellSize = GetOptimalCellSize();
            UpdateDocumentSize();
        }

		private void UpdateDocumentSize()
        {
            if (this.DataObjectCount > 0)
            {
                Size elemSize = ContentSize;
                ScrollDirection direction = TouchScrollDirection;
                if (direction == ScrollDirection.Horizontal)
                {
                    int cellHeight = m_cellSize.Height;
                    if ((m_cellSize.Height == 0) && (ElementContainer != null))
                    {
                        UIControl tmp = SelectTemplate(-1);
                        if (tmp != null)
                            cellHeight = tmp.DesiredSize.Height;
                    }

                    m_cellSize.Width = m_AutoCellSize.Width;
    				
                    if ((cellHeight > 0))
                    {
                        // In horizontal mode the rows that fit in the content height set m_rows,
                        // with at least 1. The columns are rounded up. Example: 10
                        // items in 3 rows give 4 columns.
                        m_rows = elemSize.Height / cellHeight;
                        if (m_rows <= 0)
                            m_rows = 1;
                        // m_columns is rounded up, so a partial last column is counted.
                        m_columns = (this.DataObjectCount + m_rows - 1) / m_rows;
                    }
                }
                else
                {
                    direction = ScrollDirection.Vertical;
                    if (elemSize.Width > m_cellSize.Width && HasFlags(ScrollViewFlags.AlignCellWidth))
                        m_cellSize.Width = elemSize.Width / m_columns;
                    else if (elemSize.Width < m_cellSize.Width)
                        direction = ScrollDirection.BothSingle;
                }
                TouchScrollDirection = direction;
            }
            RefreshDocumentSize();
        }

        internal void RefreshDocumentSize()
        {
            if (TouchScrollDirection == ScrollDirection.BothSingle)
                SetDocument(m_rows, m_cellSize.Width, m_cellSize.Height, 1);
            else
                SetDocument(m_rows, m_columns, m_cellSize.Height, m_cellSize.Width);
        }

        internal System.Drawing.Size GetOptimalCellSize()
        {
            System.Drawing.Size optimalSize = m_cellSize;
            // Measured while auto sizing is on or no auto size has been measured yet. An empty
            // list returns the minimum size.
            if ((m_scrollViewFlags & ScrollViewFlags.AutoResizeCell) == ScrollViewFlags.AutoResizeCell || m_AutoCellSize.Height == 0)
            {
                if (this.DataObjectCount > 0)
                {
                    if (m_AutoCellSize.Height == 0)
                    {
                        // Mark the auto height as non-zero before measuring, because
                        // MeasureCellSize reaches SelectTemplate and layout code that can call
                        // GetOptimalCellSize again; a height of 0 there would restart the
                        // measurement and recurse without end.
                        m_AutoCellSize.Height = 1; // to avoid infinite loop
                        m_AutoCellSize = MeasureCellSize();
                        m_oldFontHeight = FontHeight;
                    }
                    optimalSize = m_AutoCellSize;
                }
                else
                    return CellMinimumSize;
            }

            if (optimalSize.Width < m_cellMinimumSize.Width)
                optimalSize.Width = m_cellMinimumSize.Width;
            if (optimalSize.Height < m_cellMinimumSize.Height)
                optimalSize.Height = m_cellMinimumSize.Height;
            
            return optimalSize;
        }
		#endregion

        #region Events

        /// <summary>
        ///	Does processing when this element resized.
        /// </summary>
        protected override void OnResize(System.Drawing.Size newCtrlSize)
        {
            // A cell height of 1 is the value left from construction, so the layout has not run
            // yet. This forces it, because a resize can come before OnParentChanged.
            if (m_cellSize.Height == 1)// OnParentChanged is called after OnResize
                SetFlags(ElementInternalFlags.LayoutUpdated, true);
            if (HasFlags(ElementInternalFlags.LayoutUpdated))
                DoLayoutUpdate();
            else if (!IsLayoutSuspended)
                UpdateDocumentSize();
            base.OnResize(newCtrlSize);
        }

		protected override void OnParentChanged(EventArgs e)
		{
			if (this.ElementContainer != null)
				ResetAutoCellSize(true);
			
			base.OnParentChanged(e);
		}

		/// <summary>
		///	Called when the control is clicked.	It's raising events.
		/// </summary>
		/// <param name="e">An UIMouseEventArgs that contains the event data.</param>
		protected override internal void OnClick(UIMouseEventArgs e)
		{
			if (!Focused)
				Focus();

			if (!HasFlags(ScrollViewFlags.IgnoreClick))
			{
				// Enter raises SelectedIndexChanged again for the current index with the Return
				// action, without changing the selection.
				if (m_selectionAction == ChangeAction.Return)
				{
					int index = this.SelectedIndex;
					if (index >= 0)
                        OnSelectedIndexChanged(new SelectedIndexChangedEventArgs(index, index, m_selectionAction));
				}
				else
				{
					int cell = GetCellAtPoint(e.ContentLocation);
					if (cell >= 0)
					{
                        // The selection action is set only around the call, so the events report
                        // the mouse as their source.
                        m_selectionAction = ChangeAction.Mouse;
						Select(cell, false);
                        m_selectionAction = ChangeAction.None;
					}
				}
			}
			base.OnClick(e);
		}

		
		/// <summary>
		/// Gets or sets cell index at specified point.
		/// </summary>
		/// <returns>Cell index at specified point.</returns>
		protected int GetCellAtPoint(System.Drawing.Point p)
		{
			int row=0, column=0;
			if(!GetCellAtPoint(p, ref row, ref column))
				return -1;

			// The blank cells after the last item in a partial last column match no item.
			int index = ToIndex(row, column);
			return index < DataObjectCount ? index : -1;
		}

		/// <summary>
		/// Gets or sets cell index and column at specified point. Returns nothing if not found.
		/// </summary>
		protected bool GetCellAtPoint(System.Drawing.Point p, ref int row, ref int column)
		{
			Size s = this.DocumentSize;
			// Points outside the document match no cell.
			if(p.X<0 || p.Y<0 || p.X>=s.Width || p.Y>=s.Height)
				return false;
            if (m_dynamicRowsList == null)
            {
                column = p.X / CellSize.Width;
                row = p.Y / CellSize.Height;
            }
            else
                row = m_dynamicRowsList.GetRowAtPosition(p.Y, ref m_viewY);
			return column >= 0 && column < m_columns && row >=0 && row<m_rows;
		}

        /// <summary>
        ///	Called when a key is pressed. It's handling input events situated out of textbox.
        /// </summary>
		/// <param name="e">A KeyEventArgs that contains the event data.</param>
		protected override void OnKeyDown(System.Windows.Forms.KeyEventArgs e)
		{
			base.OnKeyDown(e);

			if (e.Handled)
				return;

			if (e.KeyCode == Keys.Return)
			{
				m_selectionAction = ChangeAction.Return;
				OnClick(new UIMouseEventArgs(this));
				m_selectionAction = ChangeAction.None;
				return;
			}

			if (EnableScroll)
			{
				m_selectionAction = ChangeAction.Key;
				switch (e.KeyCode)
				{
					case Keys.Up:
						{
							// Up from no selection goes to the last item. Down from no selection
							// goes to item 0.
							if (m_selectedIndex > 0 || (m_selectedIndex == -1 && this.DataObjectCount > 0))
							{
                                this.Select(m_selectedIndex == -1 ? this.DataObjectCount-1 : m_selectedIndex - 1, true);
								e.Handled = true;
							}
                            break;
						}
					case Keys.Down:
						{
							if (m_selectedIndex < this.DataObjectCount - 1)
							{
								Select(m_selectedIndex + 1, true);
								e.Handled = true;
							}
                            break;
						}
					case Keys.Left:
					case Keys.Right:
                        if ((TouchScrollDirection & ScrollDirection.Horizontal) > 0)
                        {
							System.Drawing.Point p = ScrollPosition;
							System.Drawing.Point p2 = p;
							// Left and right scroll by a single pixel. The key counts as handled
							// only when the position actually changed.
							p2.X = p2.X + ((e.KeyCode == Keys.Left) ? -1 : +1);
							ScrollPosition = p2;
							if(p!=ScrollPosition)
								e.Handled = true;
						}
						break;
				}
				m_selectionAction = ChangeAction.None;
			}
		}
		#endregion

        #region Internals
        internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
        {
            if (p.AppearanceStyle != AppearanceStyle.Default)
            {
                p.SetWindowApparence(colors, -1, false);
                if (m_selectedDataTemplate != null)
                {
                    m_selectedDataTemplate.ForeColor = colors.SelectedText;
                    m_selectedDataTemplate.BackColor = colors.SelectedBkgnd;
                    m_selectedDataTemplate.FocusedBackground.BackColor = colors.SelectedBkgnd;
                }
            }
        }

        internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
        {
            p.SetWindowApparence(style.Colors, 1, false);
            // style is read here before the null check below, so a null style throws at this line.
            if (style.Colors.RoundCornerRadius >= 0)
                m_roundedCornerRadius = (short)style.Colors.RoundCornerRadius;

            if (style != null)
            {
                UIThemeStyle c = style.Colors;
                UIStyle s;
                if ((s = style.AddElementStyle("DataTemplate")) != null)
                {
                    p = s.UIBaseAppearance;
                    s.m_padding = new Thickness(5, 3);
                    s.m_textAlignment = Renvaren.Drawing.Alignment.ExVACenter | Renvaren.Drawing.Alignment.Left;
                    p.SetForeColor(ElementState.Disabled, c.DisabledText);
                }
                if ((s = style.AddElementStyle("SelectedDataTemplate")) != null)
                {
                    p = s.UIBaseAppearance;
                    s.m_padding = new Thickness(5, 3);
                    s.m_textAlignment = Renvaren.Drawing.Alignment.ExVACenter | Renvaren.Drawing.Alignment.Left;
                    // The function UIThemeStyle.GetColor is called to mute selection highlight color visibility in non-focused active control state.
                    p.SetBrush(ElementState.Normal, UIThemeStyle.GetColor(48 /*0x30*/, c.SelectedBkgnd), System.Drawing.Color.Transparent, 0);
                    p.SetBrush(ElementState.Focused, c.FocusedBkgnd, c.SelectedBkgnd, 0);
                    p.SetBrush(ElementState.Disabled, c.DisabledBkgnd, c.DisabledBkgnd, 0);
                    p.SetForeColor(ElementState.Normal, c.SelectedText);
                }
            }
        }
        #endregion
	}
}
