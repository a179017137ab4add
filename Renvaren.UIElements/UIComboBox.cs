/*
 * Provides a combo box whose content element is a transparent text box in DropDown style and a
 * label otherwise, and whose drop-down is a UIListView. Data comes either from an explicit
 * DataSource or from a member of the DataContext named by DataSourceMember, through a
 * CurrencyManager taken from BindingContext and passed on to the list view. The selected index is
 * kept in _SelectedIndex and mirrored to the list view and to the currency position through
 * SetSelectedIndexList and SetSelectedIndex. Those methods also refresh the label and raise the
 * text, value, item and index events. Selections made before a currency manager exists are held in
 * the m_pre* fields and applied when OnDataSourceChanged rebinds. Handlers on the list view, the
 * currency manager and the data-context manager are removed whenever those objects are replaced
 * and again in Dispose.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Renvaren.UIElements.Binding;


namespace Renvaren.UIElements
{		
	/// <summary>
    /// Represents a Windows combo box control.
    /// </summary>
    /// <remarks>A combo box element combines the attributes of a text box with a drop-down
    /// list, which allows users to select items from the list. The default is the standard
    /// Windows combo box.</remarks>
	public class UIComboBox:UIBaseComboBox
	{
		#region constructor
		/// <summary>
        /// Initializes a new instance of the <see cref="T:Renvaren.UIElements.UIComboBox"></see> class.
        /// </summary>
		public UIComboBox()
		{			
		}
		#endregion

		/// <summary>
		/// Cached list-view drop-down content; it is refreshed in OnDropDownContentChanged and is
		/// the object the Click and SelectedIndexChanged handlers are attached to.
		/// </summary>
		UIListView _ListView = null;
		object m_dataSource;
		string m_dataSourceMember;
		/// <summary>
		/// Currency manager of the current data source; it is null without a data source. While it
		/// is null, the selection setters store their values in the m_pre* fields instead.
		/// </summary>
		CurrencyManager m_bindingManager;
		/// <summary>
		/// Manager of the DataContext. Its CurrentItemChanged event makes DataSourceMember be
		/// evaluated again.
		/// </summary>
		BindingManagerBase m_dataContextBindingManager;
		/// <summary>
		/// Text shown when nothing is selected outside DropDown style, and placed in the label when
		/// a negative index is selected.
		/// </summary>
		string m_defaultText = string.Empty;
		
		#region destructor
        protected override void Dispose(bool disposing)
        {
			// Handlers are removed only when disposing is true, before the base releases the
			// content elements.
			if (disposing)
			{
                if (m_dataContextBindingManager != null)
                    HookDataContextBindingManager(m_dataContextBindingManager, false);
                m_dataContextBindingManager = null;

                if (m_bindingManager != null)
					HookBindingManager(m_bindingManager, false);
				m_bindingManager = null;

				UIControl label = Label;
				if (label != null)
					label.TextChanged -= new EventHandler(this.OnContentElementTextChanged);

				UIListView listView = ListView;
				// listView equals _ListView whenever the cache is set, so this removes exactly the
				// handlers that were attached through the cache.
				if(listView != null && _ListView != null)
				{
					listView.Click -= new UIMouseEventHandler(OnDropDownClick);
					listView.SelectedIndexChanged -= new SelectedIndexChangedEventHandler(this.OnSelectedIndexChanged);
				}
			}
            base.Dispose(disposing);
        }
		#endregion

		#region ListView    

		/// <summary> 
		/// Returns the <see cref="UIListView"/> control attached to the <see cref="UIComboBox"/> control.
		/// </summary> 
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
		public UIListView ListView
		{
			// Falls back to reading DropDownContent before the cache has been filled.
			get {	return _ListView ?? DropDownContent as UIListView;	}
			set {	DropDownContent = value;	}
		}
		#endregion
		
		#region Text, Value, Index
		/// <summary>
		/// Returns the <see cref="UILabel"/> used in the <see cref="UIComboBox"/> control.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public UIControl Label
		{
            // Alias for ContentElement, so it is a UITextBox or a UILabel depending on the style
            // in which CreateContentElement ran.
            get { return this.ContentElement; }
            set { this.ContentElement = value; }
		}

		string _DisplayMember = string.Empty;
		/// <summary> 
		/// Returns or sets current DisplayMember.
		/// </summary> 
		[TypeConverter(typeof(Design.DataMemberConverter))]
		[DefaultValue("")]
		[Category("Data")]
		public string DisplayMember
		{
            get { return _DisplayMember ?? string.Empty; }
			set
			{
                // Null is stored as an empty string, so the comparison and the later Split calls
                // never see null. A changed value is forwarded to the list view.
                if (value == null)
                    value = string.Empty;
				if(_DisplayMember != value)
				{
					_DisplayMember = value;
					if(this.ListView != null)
						this.ListView.DisplayMember = value;
				}
			}

		}

		string _ValueMember = string.Empty;
		/// <summary>
		/// Returns or sets name of value member.
		/// </summary>
		[Category("Data")]
		[DefaultValue("")]
		[TypeConverter(typeof(Design.DataMemberConverter))]
		public string ValueMember
		{
            get { return _ValueMember ?? string.Empty; }
			set
			{
                if (value == null)
                    value = string.Empty;
                if (_ValueMember != value)
				{
					_ValueMember = value;
					if(this.ListView!=null)
						this.ListView.ValueMember = value;
				}
			}
		}

		/// <summary>
		/// Value requested before a currency manager existed; OnDataSourceChanged applies it and
		/// then clears it.
		/// </summary>
		object m_preSelectedValue = null;
        /// <summary>
        /// Returns or sets the value of the specified ValueMember.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
		[Bindable(true)]
		public object SelectedValue
		{
			get
			{
				object objSelected = SelectedItem;
				if (objSelected != null && !string.IsNullOrEmpty(this._ValueMember))
				{
                    // A dotted ValueMember is split into path parts; for example "A.B" becomes
                    // ["A", "B"], which are resolved against the selected item.
                    string[] valueMemberParts = _ValueMember.Split('.');
                    return BindingHelper.GetPropertyValue(this.BindingManager, valueMemberParts, objSelected);
				}
				return null;
			}
			set
			{
				// With a manager, the value is turned into an index and applied through
				// SelectedIndex, so the events fire only if the index changes.
				if(BindingManager != null )	
                    SelectedIndex = BindingHelper.FindPropertyValue(BindingManager, _ValueMember, value);
				else
					m_preSelectedValue = value;
			}
        }

        /// <summary>
        /// Deferred index; -1 means none was requested.
        /// </summary>
        int m_preSelectedIndex = -1;
		int _SelectedIndex = -1;
		/// <summary> 
        /// Returns or sets the zero-based index of the currently selected <see cref="Renvaren.UIElements.UIComboBox"/> item.
		/// </summary> 
		/// <value>The zero-based index of the currently selected item. The default is -1.</value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Bindable(true)]
        [Browsable(false)]
        public virtual int SelectedIndex
		{
			get {return _SelectedIndex;}
			set
			{
				// An unchanged index does nothing and raises no events.
				if (value != _SelectedIndex )
				{
					if (BindingManager != null)
					{
                        // For a cleared selection the label first receives the default text.
                        // SetSelectedIndex then writes Text back into it, and Text reads that
                        // label in DropDown style.
                        if (value < 0 && Label != null)
						{
							Label.Text = m_defaultText;
						}
						SetSelectedIndexList(value);
					}
					else
						m_preSelectedIndex = value;
				}
			}
        }

		object m_preSelectedItem = null;
		/// <summary> 
        /// Returns or sets currently selected <see cref="Renvaren.UIElements.UIComboBox"/> item.
		/// </summary> 
		/// <value>The currently selected item in the combo box list.</value> 
        [Bindable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual object SelectedItem
        {
			get
			{
				UIListView listView = this.ListView;
				if (listView == null)
                    return null;
				return listView.SelectedItem;
			}
			set
			{
				if (BindingManager != null)
				{
					UIListView listView = this.ListView;
					if(listView != null)
					{
						// The list view looks up the item, and its resulting index is routed
						// through SelectedIndex so the binding position and the events follow.
						listView.SelectedItem = value;
						SelectedIndex = listView.SelectedIndex;
					}
				}
				else
					m_preSelectedItem = value;
			}
        }

        /// <summary>
        /// Returns or sets the text that is associated with the <see cref="Renvaren.UIElements.UIComboBox"/>.
        /// </summary>
        public override string Text
        {
            get
            {
                if (_SelectedIndex == -1)
                {
                    // With no selection, DropDown style reports whatever is typed in the text box;
                    // other styles report the default text.
                    return (this.DropDownStyle == UIComboBoxStyle.DropDown && this.Label != null) ? this.Label.Text : m_defaultText;
                }

                object selValue = SelectedItem;
                if (selValue != null && !string.IsNullOrEmpty(_DisplayMember))
                {                    
                    string[] displayMemberParts = _DisplayMember.Split('.');
                    // The display value is read along the dotted DisplayMember path from the
                    // selected item.
                    selValue = BindingHelper.GetPropertyValue(this.BindingManager, displayMemberParts, selValue);
                }
                // Convert.ToString turns a null selection into an empty string.
                return Convert.ToString(selValue);
            }
            set
            {
                // Setting Text searches the items by DisplayMember, so typing text that matches an
                // item selects that item.
                int index = BindingHelper.FindPropertyValue(this.BindingManager, _DisplayMember, value);
                m_displayText = null;
                // When nothing matches, the typed text stays visible in DropDown style, while
                // other styles fall back to the default text.
                if (index < 0 && this.Label != null)
                {
					this.Label.Text = (this.DropDownStyle == UIComboBoxStyle.DropDown) ? value : m_defaultText;
                }
                if (index != _SelectedIndex)
                    SetSelectedIndexList(index);
            }
		}

        /// <summary>
        /// -1 means the dimension is unset; OnDroppingDown uses only positive values and derives
        /// the rest.
        /// </summary>
        Size m_dropDownSize = new Size(-1, -1);
        /// <summary>
        /// Returns or sets height of DropDown list.
        /// </summary>
        [Category("DropDown")]
        [Description("Gets or sets height of DropDown list.")]
        public int DropDownHeight
        {
            get { return m_dropDownSize.Height;  }
            set
            {
                if (value != m_dropDownSize.Height)
                    m_dropDownSize.Height = value;
            }
        }

        /// <summary>
        /// Returns or sets width of DropDown list.
        /// </summary>
        [Description("Gets or sets width of DropDown list.")]
        [Category("DropDown")]
        public int DropDownWidth
        {
            get { return m_dropDownSize.Width; }
            set
            {
                if (value != m_dropDownSize.Width)
                    m_dropDownSize.Width = value;
            }
        }
		
		#region Events
		/// <summary>
		/// Backing delegates for the explicitly implemented events below.
		/// </summary>
		EventHandler	EventSelectedIndexChanged;
		/// <summary>
		/// Occurs wehen the <see cref="Renvaren.UIElements.UIComboBox.SelectedIndex"/> property has been changed.
		/// </summary>
		public event EventHandler SelectedIndexChanged 
		{
			add {EventSelectedIndexChanged += value;}
			remove {EventSelectedIndexChanged -= value;}
		}
		/// <summary>
		/// Raises the SelectedIndexChanged event when the <see cref="Renvaren.UIElements.UIComboBox.SelectedIndex"/> property has been changed.
		/// </summary>
		/// <param name="args">An event data.</param> 
        protected virtual void OnSelectedIndexChanged(EventArgs args)
		{
			if(EventSelectedIndexChanged != null)
				EventSelectedIndexChanged(this, args);
		}

		EventHandler EventSelectedItemChanged;
		/// <summary>
		/// Occurs when the <see cref="Renvaren.UIElements.UIComboBox.SelectedItem"/> property has been changed.
		/// </summary>
		public event EventHandler SelectedItemChanged 
		{
			add {EventSelectedItemChanged += value;}
			remove {EventSelectedItemChanged -= value;}
		}
		/// <summary>
		/// Raises the SelectedItemChanged event when the <see cref="Renvaren.UIElements.UIComboBox.SelectedItem"/> property has been changed.
		/// </summary>
		/// <param name="args">An event data.</param> 
        protected virtual void OnSelectedItemChanged(EventArgs args)
		{
			if(EventSelectedItemChanged != null)
				EventSelectedItemChanged(this, args);
		}

		EventHandler EventSelectedValueChanged;
		/// <summary>
		/// Occurs when the <see cref="Renvaren.UIElements.UIComboBox.SelectedValue"/> property has been changed.
		/// </summary>
		public event EventHandler SelectedValueChanged 
		{
			add {EventSelectedValueChanged += value;}
			remove {EventSelectedValueChanged -= value;}
		}
		/// <summary>
		/// Raises the SelectedValueChanged event when the <see cref="Renvaren.UIElements.UIComboBox.SelectedValue"/> property has been changed.
		/// </summary>
		/// <param name="args">An event data.</param>
        protected virtual void OnSelectedValueChanged(EventArgs args)
		{
			if(EventSelectedValueChanged != null)
				EventSelectedValueChanged(this,args);
		}
        #endregion

        private void SetSelectedIndexList(int value)
        {
            // The list view is updated first, then SetSelectedIndex stores the index, moves the
            // binding position and raises the events.
            UIListView listView = this.ListView;
			if(listView != null)
				listView.SelectedIndex=value;
            SetSelectedIndex(value);
        }

        private void SetSelectedIndex(int index)
        {
            // The field is set before the position changes. The resulting PositionChanged call
            // then reaches the SelectedIndex setter with an equal value and returns there, which
            // stops a loop.
            _SelectedIndex = index;
            // Negative indexes leave the currency position unchanged.
            if (this.m_bindingManager != null && _SelectedIndex >= 0)
            {
                m_bindingManager.Position = _SelectedIndex;
            }
            UIControl label = Label;
            if (label != null)
                label.Text = this.Text;
            // Events are raised in this order: text, value, item, index. They fire on every call,
            // even when the index did not change.
            OnTextChanged(EventArgs.Empty);
            OnSelectedValueChanged(EventArgs.Empty);
            OnSelectedItemChanged(EventArgs.Empty);
            OnSelectedIndexChanged(EventArgs.Empty);
        }
        #endregion

        protected virtual void OnDropDownClick(object sender, UIMouseEventArgs e)
        {
			if(_ListView != null)
				_ListView.StopScroll();
			DroppedDown = false;
		}
		#region private methods implementation
        #region UIElement methods
        protected override UIControl CreateContentElement()
        {
            // DropDown style creates an editable text box that draws with the combo's own text
            // appearance. Its text changes are sent to this control's Text setter, which can
            // select a matching item.
            if (this.DropDownStyle == UIComboBoxStyle.DropDown)
            {
			UITextBox text = new UITextBox();
			text.BackColor = Color.Transparent;
                text.ForeColor = Color.Transparent;
                text.Text = base.Text;
                text.TextSelectionMode = UITextBoxSelectionMode.Always;
			text.TextAlignment = this.TextAlignment;
                text.Padding = new Thickness(0);
			text.BorderThickness = 0;
			text.Enabled = this.Enabled;
                text.HideSelection = !this.Focused;
                text.SetTransparentBackground();
                text.UseParentsTextAppearance();
                text.TextChanged += new EventHandler(this.OnContentElementTextChanged);
			return text;
		}
			else
		{
			UILabel label = new UILabel();
                label.Text = base.Text;
			return label;
		}
		}

		protected override UIControl CreateDropDownContent()
		{
            // The list view is created with the combo's border color and with handlers that close
            // the drop-down on selection or click.
            UIListView dropDown = new UIListView();
			dropDown.BorderThickness = 1;
			dropDown.AutoHideScrollers = false;
			dropDown.BorderColor = this.BorderColor;
			dropDown.SelectedIndexChanged += new SelectedIndexChangedEventHandler(OnSelectedIndexChanged);
			dropDown.Click += new UIMouseEventHandler(OnDropDownClick);
			return dropDown;
		}

		internal void OnSelectedIndexChanged(object sender, SelectedIndexChangedEventArgs e)
		{
			// Only mouse or Return selections close the drop-down, so other changes, such as
			// moving through items, leave it open.
			if(e.ChangeAction == ChangeAction.Mouse || e.ChangeAction == ChangeAction.Return)
			{
                if (this.DroppedDown)
				{
					UIListView dropDownListView = (UIListView)this.DropDownContent;
					this.DroppedDown = false;
					dropDownListView.StopScroll();
				}
			}
		}

		#region Listeners management
		protected override bool OnDropDownContentChanging()
		{
			// Handlers are removed from the outgoing list view; returning true lets the
			// replacement go ahead.
			base.OnDropDownContentChanging();

			if(_ListView != null)
			{
				_ListView.SelectedIndexChanged -= new SelectedIndexChangedEventHandler(OnSelectedIndexChanged);
				_ListView.Click -= new UIMouseEventHandler(OnDropDownClick);
			}
			return true;
		}

		protected override void OnDropDownContentChanged()
		{
			base.OnDropDownContentChanged();
			_ListView = this.DropDownContent as UIListView;
			if(_ListView != null)
			{
                // A separate BindingContext gives the list its own currency manager, so moving
                // through the list does not move this control's binding position.
                _ListView.BindingContext = new BindingContext();
                _ListView.DataSource = this.DataSource;
				_ListView.SelectedIndex = _SelectedIndex;
				// Removing before adding means a list view assigned a second time does not get
				// each handler twice.
				_ListView.SelectedIndexChanged -= new SelectedIndexChangedEventHandler(OnSelectedIndexChanged);
				_ListView.Click -= new UIMouseEventHandler(OnDropDownClick);
				_ListView.SelectedIndexChanged += new SelectedIndexChangedEventHandler(OnSelectedIndexChanged);
				_ListView.Click += new UIMouseEventHandler(OnDropDownClick);
			}
		}
		#endregion
		#endregion
		#endregion

		/// <summary>
		/// Raises the <see cref="M:Renvaren.UIElements.UIComboBox.OnDroppingDown"/> event.
		/// </summary>
		/// <param name="args">We can cancel dropping down of the child form by setting args.Cancel = true.</param> 
		protected override void OnDroppingDown(System.ComponentModel.CancelEventArgs args)
		{
            UIListView dropDownView;
			// UIRollerPicker skips list sizing and uses only the base behavior.
			if (this is UIRollerPicker)
			{
				base.OnDroppingDown(args);
			}
			else if ((dropDownView = this.ListView) != null)
            {
                Size size = Size.Empty;
                if (dropDownView.ElementContainer == null)
                {
                    this.DropDownContainer.UIControl = dropDownView;
                }
                // Explicit sizes are DPI-scaled. The width falls back to the combo's width unless
                // the drop-down opens to the left or right.
                if(m_dropDownSize.Width > 0)
                    size.Width = Constants.DPIScaleX(m_dropDownSize.Width);
                if (m_dropDownSize.Height > 0)
                    size.Height = Constants.DPIScaleX(m_dropDownSize.Height);
                if (size.Width <= 0 && this.DropDownPosition != DropDownPosition.Left && this.DropDownPosition != DropDownPosition.Right)
                {
                    size.Width = this.Width;
                }
                // Any dimension still zero is measured from the list (Measure(7)), or set to 100
                // by 100 scaled when the list has no items. Example: a 200-wide combo with
                // DropDownHeight 150 and a drop-down below gets width 200 and height scaled from
                // 150, without measuring.
                if (size.Width == 0 || size.Height == 0)
                {
                    Size measure = dropDownView.DataObjectCount > 0 ? dropDownView.Measure(7) : new Size(Constants.DPIScaleX(100), Constants.DPIScaleY(100));
                    if (size.Height == 0)
                        size.Height = measure.Height;
                    if (size.Width == 0)
                        size.Width = measure.Width;
                }
                dropDownView.Size = size;
				base.OnDroppingDown(args);
				dropDownView.Focus();
            }
            else
                base.OnDroppingDown(args);
        }	

        protected override void OnDropDownStyleChanged()
        {
            // The current content element is dropped because its type depends on the style; this
            // happens before the base handles the change.
            this.ContentElement = null;
            base.OnDropDownStyleChanged();
        }

        protected override void OnCloseUp(EventArgs args)
        {
            UIListView listView = this.ListView;
            // Closing commits the list's selection when it differs from the stored index. In
            // DropDown style the text is then selected for replacement.
            if (listView != null && _SelectedIndex != listView.SelectedIndex)
            {
                SetSelectedIndex(listView.SelectedIndex);
                if (this.DropDownStyle == UIComboBoxStyle.DropDown && this.Label is UITextBox)
                {
                    ((UITextBox)this.Label).SelectAll();
                }
            }
            this.Invalidate();
            base.OnCloseUp(args);
		}

        void OnContentElementTextChanged(object sender, EventArgs e)
        {
            UIControl uiControl = sender as UIControl;
            if (uiControl != null)
                this.Text = uiControl.Text;
        }

        protected internal override void OnGotFocus()
        {
            // In DropDown style, focus passes to the text box with all text selected and the
            // selection visible; losing focus hides the selection again.
            if (this.DropDownStyle == UIComboBoxStyle.DropDown && this.Label is UITextBox)
            {
                UITextBox textBox = (UITextBox)this.Label;
                textBox.SelectAll();
                textBox.HideSelection = false;
                textBox.OnGotFocus();
            }
            base.OnGotFocus();
        }

        protected internal override void OnLostFocus()
        {
            if (this.DropDownStyle == UIComboBoxStyle.DropDown && this.Label is UITextBox)
            {
                UITextBox textBox = (UITextBox)this.Label;
                textBox.HideSelection = true;
                textBox.OnLostFocus();
            }
            base.OnLostFocus();
        }

        #region Data binding
        /// <summary>
        /// Returns or sets the member of the data context used as the data source.
        /// </summary>
        [RefreshProperties(RefreshProperties.Repaint)]
        [Category("Data")]
        [Description("Indicates the source of data for the DataSource property.")]
        [TypeConverter(typeof(Design.DataSourceMemberConverter))]
        public string DataSourceMember
        {
            get { return m_dataSourceMember; }
            set
            {
                if (m_dataSourceMember != value)
                {
                    // An empty string is stored as null. A rebind happens only when no explicit
                    // DataSource is set, because NotifyDataSourceChanged receives false here.
                    if (string.IsNullOrEmpty(value))
                        value = null;
                    m_dataSourceMember = value;
                    NotifyDataSourceChanged(false);
                }
            }
        }

        protected virtual bool ShouldSerializeDataSourceMember()
        {
            return !string.IsNullOrEmpty(m_dataSourceMember);
        }

        /// <summary>
        /// Resets the DataSourceMember to its default value.
        /// </summary>
        public void ResetDataSourceMember()
        {
            this.DataSourceMember = null;
        }

        /// <summary>
        /// Returns or sets the data source of the combo box.
        /// </summary>
        [Category("Data")]
        [Description("Indicates the source of data for the element.")]
        [RefreshProperties(RefreshProperties.Repaint)]
        [Editor("System.Windows.Forms.Design.DataSourceListEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(System.Drawing.Design.UITypeEditor))]
        public virtual object DataSource
        {
            get
            {
                // Resolution order: explicit data source first; then the DataContext itself for
                // the DataContextSource marker; then the named property of the data context's
                // current item; otherwise null.
                if (m_dataSource != null)
                    return m_dataSource;
                if (!string.IsNullOrEmpty(m_dataSourceMember))
                {
                    if (m_dataSourceMember.Equals(UIElement.DataContextSource))
                        return this.DataContext;
                    BindingContext bindingContext = this.BindingContext;
                    if (bindingContext != null)
                    {
                        object dataContext = this.DataContext;
                        if (dataContext != null)
                        {
                            BindingManagerBase manager = bindingContext[dataContext];
                            // An empty data-context list yields no data source.
                            if (manager != null && manager.Count > 0)
                                return BindingHelper.GetPropertyValue(manager, m_dataSourceMember, manager.Current);
                        }
                    }
                }
                return null;
            }
            set { SetDataSource(value, false); }
        }

        protected virtual bool ShouldSerializeDataSource()
        {
            // String arrays are persisted through StringData, so they are left out of DataSource
            // serialization.
            return m_dataSource != null && StringData == null;
        }

        /// <summary>
        /// Resets the DataSource to its default value.
        /// </summary>
        public virtual void ResetDataSource()
        {
            this.DataSource = null;
        }

        /// <summary>
        /// Returns or sets the string array used as the data source.
        /// </summary>
        [Category("Data")]
        public string[] StringData
        {
            get
            {
                if (this.DataSource is string[])
                    return (string[])this.DataSource;
                return null;
            }
            set
            {
                // An empty array clears the data source in the same way as null.
                if (value != null && value.Length == 0)
                    value = null;
                this.DataSource = value;
            }
        }

        protected virtual bool ShouldSerializeStringData()
        {
            return StringData != null && StringData.Length > 0;
        }

        /// <summary>
        /// Resets the StringData to its default value.
        /// </summary>
        public virtual void ResetStringData()
        {
            this.StringData = null;
        }

        private void SetDataSource(object value, bool force)
        {
            // force makes the same object rebind; OnBindingContextChanged uses it.
            if (m_dataSource != value || force)
            {
                m_dataSource = value;
                NotifyDataSourceChanged(true);
            }
        }

        private void NotifyDataSourceChanged(bool force)
        {
            // Without force, the rebind runs only when the source comes from DataSourceMember,
            // because there is no explicit data source. The rebind needs a BindingContext to run.
            if (force || m_dataSource == null)
            {
                ResetAutoSizeValue();
                SetFlags(ElementInternalFlags.LayoutUpdated, true);
                if (this.BindingContext != null)
                {
                    OnDataSourceChanged(EventArgs.Empty);
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Raises the data source changed notification and rebinds the list.
        /// </summary>
        /// <param name="e">An event data.</param>
        protected virtual void OnDataSourceChanged(EventArgs e)
        {
            object dataSource = this.DataSource;
            // The old currency manager is unhooked before the new source is resolved, so stale
            // position and list events stop arriving.
            if (m_bindingManager != null)
                HookBindingManager(m_bindingManager, false);
            m_bindingManager = null;

            if (dataSource != null)
            {
                if (dataSource is IList || dataSource is IListSource || dataSource is IEnumerable)
                {
                    m_bindingManager = this.BindingContext[dataSource] as CurrencyManager;
                    if (m_bindingManager != null)
                        HookBindingManager(m_bindingManager, true);
                }
                // A source that does not give a CurrencyManager raises ArgumentException before
                // the list view is changed.
                if (m_bindingManager == null)
                    throw new ArgumentException("Not an IList, IListSource or IEnumerable");
            }

            if (this.ListView != null)
                this.ListView.DataSource = dataSource;

            // Deferred selections apply in this priority: item, then value, then index, then the
            // manager's current position. Example: SelectedIndex = 2 set before binding becomes
            // SetSelectedIndexList(2) here.
            if (m_preSelectedItem != null)
                SelectedItem = m_preSelectedItem;
            else if (m_preSelectedValue != null)
                SelectedValue = m_preSelectedValue;
            else
            {
                int index = m_preSelectedIndex >= 0 ? m_preSelectedIndex : (m_bindingManager != null ? m_bindingManager.Position : -1);
                SetSelectedIndexList(index);
            }
            // These are cleared after the setters run. A deferred item or value therefore
            // disappears when the new source is null, because the setters only store it again.
            m_preSelectedItem = null;
            m_preSelectedValue = null;
            m_preSelectedIndex = -1;
        }

        private void OnBindingManagerPositionChanged(object sender, EventArgs e)
        {
            // Position changes made elsewhere on the shared currency manager move this control's
            // selection.
            if (BindingManager != null)
                SelectedIndex = BindingManager.Position;
        }

        private void OnBindingManagerListChanged(object sender, ListChangedEventArgs e)
        {
            switch (e.ListChangedType)
            {
                // Any structural or item change refreshes the label text. Other change types are
                // ignored.
                case ListChangedType.Reset:
                case ListChangedType.ItemAdded:
                case ListChangedType.ItemDeleted:
                case ListChangedType.ItemMoved:
                case ListChangedType.ItemChanged:
                    if (Label != null)
                    {
                        Label.Text = this.Text;
                        if (this.DropDownStyle == UIComboBoxStyle.DropDown && this.Label is UITextBox)
                            ((UITextBox)this.Label).SelectAll();
                    }
                    break;
            }
        }

        /// <summary>
        /// Returns the currency manager of the current data source.
        /// </summary>
        protected CurrencyManager BindingManager
        {
            get { return m_bindingManager; }
        }

        private void HookBindingManager(CurrencyManager cm, bool bHook)
        {
            // Both hook helpers ignore a null manager, so callers can pass the current field
            // without checking it.
            if (cm == null)
                return;
            if (bHook)
            {
                cm.PositionChanged += new EventHandler(OnBindingManagerPositionChanged);
                cm.ListChanged += new ListChangedEventHandler(OnBindingManagerListChanged);
            }
            else
            {
                cm.PositionChanged -= new EventHandler(OnBindingManagerPositionChanged);
                cm.ListChanged -= new ListChangedEventHandler(OnBindingManagerListChanged);
            }
        }

        private void HookDataContextBindingManager(BindingManagerBase bmb, bool bHook)
        {
            if (bmb == null)
                return;
            if (bHook)
                bmb.CurrentItemChanged += new EventHandler(OnDataContextCurrentItemChanged);
            else
                bmb.CurrentItemChanged -= new EventHandler(OnDataContextCurrentItemChanged);
        }

        private void OnDataContextCurrentItemChanged(object sender, EventArgs e)
        {
            // The item of the data context that DataSourceMember reads from has changed, so the
            // derived source is evaluated again.
            NotifyDataSourceChanged(false);
        }

        protected override void OnDataContextChanged(EventArgs e)
        {
            // The manager for the previous data context is unhooked before the new one is looked
            // up. The derived data source is re-evaluated after the base has handled the change.
            HookDataContextBindingManager(m_dataContextBindingManager, false);
            m_dataContextBindingManager = null;
            object dataContext = this.DataContext;
            if (dataContext != null)
            {
                m_dataContextBindingManager = this.BindingContext[dataContext];
                if (m_dataContextBindingManager != null)
                    HookDataContextBindingManager(m_dataContextBindingManager, true);
            }
            base.OnDataContextChanged(e);
            NotifyDataSourceChanged(false);
        }

        protected internal override void OnBindingContextChanged(EventArgs e)
        {
            // Currency managers belong to a BindingContext, so an explicit source is forced to
            // rebind against the new context before the base handles the change.
            if (m_dataSource != null)
                SetDataSource(m_dataSource, true);
            base.OnBindingContextChanged(e);
        }
        #endregion

        /// <summary>
        /// Returns or sets the style of the combo box.
        /// </summary>
        [Category("DropDown")]
        [Description("")]
        public new UIComboBoxStyle DropDownStyle
        {
            // Re-declared so it can carry its own designer attributes; it stores nothing and
            // forwards to the base.
            get { return base.DropDownStyle; }
            set { base.DropDownStyle = value; }
        }
	}
}
