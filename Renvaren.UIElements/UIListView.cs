/*
 * A list view that binds to a data source or a plain string array and draws each data item through
 * a template control. When no template is assigned, it lazily builds default label templates bound
 * to DisplayMember and ImageMember. Appearance properties (selected colors and font, alignment,
 * image list) are pushed into those default templates, which own the values once they exist. A
 * mouse press on a row whose template is a panel makes that panel the live active template for the
 * row and routes the press to the enabled child under the pointer. It also subscribes once to the
 * container's action event, so child actions come back as TemplateElementAction carrying the row
 * index and data object.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.Controls;
using System.Drawing.Drawing2D;
using Renvaren.ComponentModel;
using Renvaren.Drawing;
using Renvaren.UIElements.Design;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Represents a Windows UI list view.
	/// </summary>
	[DesignerAttribute(typeof(UIListViewDesigner), typeof(IDesigner))]
	public class UIListView : UIBaseListView
	{
		/// <summary>
		/// Chooses which default template CreateDefaultDataTemplate builds; ItemTemplate is an
		/// alias with the same value as Normal, so only Selected gets the selection styling.
		/// </summary>
		public enum TemplateType
		{
			Normal,
			Selected,
			ItemTemplate = Normal,
		}

		// fields
		ImageListEx m_imageList = null;
		/// <summary>
		/// The three member names start empty, and their setters turn null into empty, so the
		/// getters never hand out null.
		/// </summary>
		string m_displayMember = String.Empty;
		string m_valueMember = String.Empty;
		string m_imageMember = String.Empty;
		/// <summary>
		/// The panel template currently attached as a live element for the row in
		/// m_activeTemplateIndex, so its children can take mouse input; null when no row is active.
		/// </summary>
		UIControl m_activeTemplate = null;
        /// <summary>
        /// Default templates created on demand by the template getters and owned by this control;
        /// ResetDefaultDataTemplates disposes them.
        /// </summary>
        UIControl m_defaultDataTemplate = null;
        UIControl m_defaultSelectedDataTemplate = null;
		/// <summary>
		/// Records whether OnTemplateElementAction is subscribed to
		/// ElementContainer.ElementActionEvent, so the handler is added at most once and removed
		/// only if it was added.
		/// </summary>
		bool m_conteinerEventSet = false;

        /// <summary>
        /// Selection appearance used while no default selected template exists; once that template
        /// exists the getters read from it instead.
        /// </summary>
        Color m_selectedBackColor = SystemColors.Highlight;
        Color m_selectedForeColor = SystemColors.HighlightText;
        Font m_selectedFont = UIControl.DefaultFont;

		/// <summary>
		/// -1 means no active row; it is kept in step with m_activeTemplate by SetActiveTemplate
		/// and ResetActiveTemplate.
		/// </summary>
		int m_activeTemplateIndex = -1;

		/// <summary>
		/// Initializes a new instance of the <see cref="UIListView"></see> class.
		/// </summary>
		public UIListView()
		{
		}

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Default templates are disposed and the container handler is detached before base
                // disposal; removing a freshly built delegate works because delegate removal
                // matches on target and method.
                ResetDefaultDataTemplates();
                if (m_conteinerEventSet)
                {
                    ElementContainer.ElementActionEvent -= new UITemplateActionEventHandler(OnTemplateElementAction);
                }
            }
            base.Dispose(disposing);
        }

		/// <summary>
		/// Gets or sets the array of strings which represents displayed data
		/// </summary>
		[Category("Data")]
		public string[] StringData
		{
			get
			{
				// Any data source other than a string array reads back as null here.
				if (DataSource is String[])
					return (String[])DataSource;
				return null;
			}
			set
			{
				// An empty array is stored as null, so an empty StringData is the same as having
				// no data source.
				if (value != null && value.Length == 0)
					value = null;
				DataSource = value;
			}
		}

		/// <summary>
		/// Determines whether stringdata property needs to be serialized
		/// </summary>
		/// <returns></returns>
		protected virtual bool ShouldSerializeStringData()
		{
			return (this.StringData != null && this.StringData.Length > 0);
		}

		/// <summary>
		/// Resets stringdata property to its initial state
		/// </summary>
		public virtual void ResetStringData()
		{
			StringData = null;
		}

		protected override bool ShouldSerializeDataSource()
		{
			// DataSource is persisted only when it is not a string array, because
			// ShouldSerializeStringData already writes that case and the data would otherwise be
			// serialized twice.
			return StringData == null && base.ShouldSerializeDataSource();
		}

        /// <summary>
        /// Gets or sets UI that is used to display a data items contained in this list
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override UIControl DataTemplate
        {
            get
            {
                // Reading the property has a side effect: with nothing assigned, it builds the
                // default template once and installs it through the setter, so the value returned
                // is never null.
                if (m_dataTemplate == null)
                {
                    if (m_defaultDataTemplate == null)
                        m_defaultDataTemplate = CreateDefaultDataTemplate(TemplateType.Normal);
                    DataTemplate = m_defaultDataTemplate;
                }
                return m_dataTemplate;
            }
            set
            {
                base.DataTemplate = value;
            }
        }

        /// <summary>
        /// Gets or sets UI that is used to display a selected data items contained in this list
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override UIControl SelectedDataTemplate
        {
            get
            {
                // Same lazy path as DataTemplate, using the Selected variant of the default label.
                if (m_selectedDataTemplate == null)
                {
                    if (m_defaultSelectedDataTemplate == null)
                        m_defaultSelectedDataTemplate = CreateDefaultDataTemplate(TemplateType.Selected);
                    SelectedDataTemplate = m_defaultSelectedDataTemplate;
                }
                return m_selectedDataTemplate;
            }
            set
            {
                base.SelectedDataTemplate = value;
            }
        }

        /// <summary>
        /// Builds a label with the current alignment, the TransparentMouse flag and a Text binding
        /// to DisplayMember, plus the image binding. The Selected variant reads SelectedForeColor,
        /// SelectedBackColor and SelectedFont while m_defaultSelectedDataTemplate is still null, so
        /// those getters return the stored fields.
        /// </summary>
        protected virtual UIControl CreateDefaultDataTemplate(TemplateType type)
        {
            UILabel label = new UILabel();
			label.TextAlignment = this.TextAlignment;
			label.SetFlags(ElementInternalFlags.TransparentMouse, true);
			if (type == TemplateType.Selected)
			{
                label.ForeColor = this.SelectedForeColor;
                label.BackColor = this.SelectedBackColor;
                label.Font = this.SelectedFont;
			}
			label.DataBindings.Add("Text", this.DisplayMember);
			SetImageBinding(label);
            return label;
        }

        /// <summary>
        /// Disposes both default templates and nulls the fields, so property setters stop
        /// forwarding values to them.
        /// </summary>
        protected void ResetDefaultDataTemplates()
        {
            if (m_defaultDataTemplate != null)
                m_defaultDataTemplate.Dispose();
            m_defaultDataTemplate = null;
            if (m_defaultSelectedDataTemplate != null)
                m_defaultSelectedDataTemplate.Dispose();
            m_defaultSelectedDataTemplate = null;
        }

		/// <summary>
		/// Controls which property is used to display data values in the list 
		/// </summary>
		[TypeConverter(typeof(DataMemberConverter))]
		[Category("Data"), DefaultValue("")]
		public virtual string DisplayMember
		{
			get
			{
                return m_displayMember != null ? m_displayMember : String.Empty;
			}
			set
			{
				if (value == null)
					value = String.Empty;

				// Only a real change touches the templates: each default template that exists gets
				// a Text binding for the new member.
				if (value != m_displayMember)
				{
					m_displayMember = value;
                    if (m_defaultDataTemplate != null)
                        m_defaultDataTemplate.DataBindings.Add("Text", m_displayMember);
                    if (m_defaultSelectedDataTemplate != null)
                        m_defaultSelectedDataTemplate.DataBindings.Add("Text", m_displayMember);
				}
			}
		}

		/// <summary>
		/// Gets the data object of selected item
		/// </summary>
		public object GetSelectedObject()
		{
			// A SelectedIndex outside the data range, such as -1, yields null through GetObject's
			// range check.
			return GetObject(this.SelectedIndex);
		}

		/// <summary>
		/// Gets the data object of item with index <paramref name="iIndex"/>
		/// </summary>
		public object GetObject(int iIndex)
		{
			// The index is checked against DataObjectCount before indexing the binding manager's
			// list; out of range or no binding manager returns null.
			if ((iIndex >= 0) && (iIndex < this.DataObjectCount))
			{
				CurrencyManager cm = this.BindingManager;
				if (cm != null && cm != null)
				{
					return cm.List[iIndex];
				}
			}
			return null;
		}

		/// <summary>
		/// Controls which property is used to obtain the value that corresponds to the item selected in the list
		/// </summary>
		[TypeConverter(typeof(DataMemberConverter))]
		[DefaultValue("")]
		[Category("Data")]
		public virtual string ValueMember
		{
			get
			{
                return m_valueMember != null ? m_valueMember : String.Empty;
			}
			set
			{
				if (value == null)
					value = String.Empty;

				// No template is updated here; SelectedValue and its setter read the member on
				// demand.
				m_valueMember = value;
			}
		}

		/// <summary>
		/// Controls which property returns the image with corresponding to data item object
		/// </summary>
		[TypeConverter(typeof(DataMemberConverter))]
		[DefaultValue("")]
		[Category("Data")]
		public virtual string ImageMember
		{
			get
			{
                return m_imageMember != null ? m_imageMember : String.Empty;
			}
			set
			{
				if (value == null)
					value = String.Empty;

				// On change, the image binding of each existing default label is rebuilt against
				// the new member.
				if (value != m_imageMember)
				{
					m_imageMember = value;
					if (m_defaultDataTemplate != null && m_defaultDataTemplate is UILabel)
						SetImageBinding((UILabel) m_defaultDataTemplate);
					if (m_defaultSelectedDataTemplate != null && m_defaultSelectedDataTemplate is UILabel)
						SetImageBinding((UILabel) m_defaultSelectedDataTemplate);
				}
			}
		}

		/// <summary>
		/// Gets or sets the <see cref="ImageList"></see> that contains the <see cref="Image"></see> displayed on a row.
		/// </summary>
		[Description("Gets or sets the ImageList that contains the Image displayed on a row.")]
		[Category("Appearance")]
		public ImageListEx ImageList
		{
			get
			{
				return m_imageList;
			}
			set
			{
				// A new image list rebinds the default labels, because the list decides between
				// ImageIndex and Image binding, then resets automatic cell sizing and repaints.
				if (m_imageList != value)
				{
					m_imageList = value;
					if (m_defaultDataTemplate != null && m_defaultDataTemplate is UILabel)
						SetImageBinding((UILabel) m_defaultDataTemplate);
					if (m_defaultSelectedDataTemplate != null && m_defaultSelectedDataTemplate is UILabel)
						SetImageBinding((UILabel) m_defaultSelectedDataTemplate);

					ResetAutoCellSize(true);
					ResetAutoSizeValue();
					Invalidate();
				}
			}
		}

		/// <summary> 
		/// Determines if this image list-property value should be persisted,
		/// which is the case when the image list holds any images.
		/// </summary>
		protected virtual bool ShouldSerializeImageList()
		{
			return (this.m_imageList != null && m_imageList.Images.Count > 0);
		}

		/// <summary> 
		/// Resets the image list back to its default value: which is null/nothing. 
		/// </summary>
		public virtual void ResetImageList()
		{
			ImageList = null;
		}

		/// <summary>
		/// Gets or sets the alignment of data text.
		/// </summary>
		public override Alignment TextAlignment
		{
			get
			{
				return base.TextAlignment;
			}
			set
			{
				// Alignment is forwarded to both default templates so existing rows follow it
				// without being rebuilt.
				base.TextAlignment = value;
				if (m_defaultDataTemplate != null)
					m_defaultDataTemplate.TextAlignment = value;
				if (m_defaultSelectedDataTemplate != null)
					m_defaultSelectedDataTemplate.TextAlignment = value;
			}
		}

		/// <summary>
		/// Gets or sets the selection background color.
		/// </summary>
		[Description("Sets selection background color.")]
		[Category("Appearance")]
        public Color SelectedBackColor
		{
			get
			{
                // Once the selected template exists, it is the source of truth, so a color set
                // directly on that template is what this getter reports.
                if (m_defaultSelectedDataTemplate != null)
                    return m_defaultSelectedDataTemplate.BackColor;
                return m_selectedBackColor;
			}
			set
			{
                // The change check compares with the stored field, so the template and the repaint
                // are updated only when the field differs.
                if (m_selectedBackColor != value)
				{
                    m_selectedBackColor = value;
                    if (m_defaultSelectedDataTemplate != null)
                        m_defaultSelectedDataTemplate.BackColor = value;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the selection text color.
		/// </summary>
		[Description("Sets selection text color.")]
		[Category("Appearance")]
        public Color SelectedForeColor
		{
			get
			{
                if (m_defaultSelectedDataTemplate != null)
                    return m_defaultSelectedDataTemplate.ForeColor;
                return m_selectedForeColor;
			}
			set
			{
                if (m_selectedForeColor != value)
				{
                    m_selectedForeColor = value;
                    if (m_defaultSelectedDataTemplate != null)
                        m_defaultSelectedDataTemplate.ForeColor = value;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the selection text font.
		/// </summary>
		[Description("Sets selection text font.")]
		[Category("Appearance")]
        public Font SelectedFont
		{
			get
			{
                if (m_defaultSelectedDataTemplate != null)
                    return m_defaultSelectedDataTemplate.Font;
                return m_selectedFont;
			}
			set
			{
                if (m_selectedFont != value)
				{
					m_selectedFont = value;
                    if (m_defaultSelectedDataTemplate != null)
                        m_defaultSelectedDataTemplate.Font = value;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Notifies the control that this element has changed its foreground color.
		/// </summary>
		protected override void OnForeColorChanged()
		{
            // Only the default normal template reacts: its ForeColor is set to Color.Transparent
            // and the control repaints; without a default template nothing happens, and the base
            // is not called.
            if (m_defaultDataTemplate != null)
            {
                m_defaultDataTemplate.ForeColor = Color.Transparent;
                Invalidate();
            }
		}

		public override void ResetForeColor()
		{
            if (m_defaultDataTemplate != null)
                m_defaultDataTemplate.ResetForeColor();
			base.ResetForeColor();
		}

		/// <summary>
		/// Notifies the control that this element has changed its font.
		/// </summary>
		protected internal override void OnFontChanged(UIElement fontOwner, Font font)
		{
            // The default template's font is reset before base handling; afterwards, with
            // AutoResizeCell set and a changed font height, cell sizes are recalculated.
            if (m_defaultDataTemplate != null)
                m_defaultDataTemplate.ResetFont();
			base.OnFontChanged(fontOwner, font);
			if (HasFlags(ScrollViewFlags.AutoResizeCell) && m_oldFontHeight != this.FontHeight)
				ResetAutoCellSize(true);
		}

		public override void ResetFont()
		{
            if (m_defaultDataTemplate != null)
                m_defaultDataTemplate.ResetFont();
            if (m_defaultSelectedDataTemplate != null)
                m_defaultSelectedDataTemplate.ResetFont();
			base.ResetFont();
		}

		/// <summary>
		/// Gets or sets the value of the member property specified by the <see cref="ValueMember"></see> property.
		/// </summary>
		[Bindable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public virtual object SelectedValue
		{
			get
			{
				// Walks a dotted ValueMember: "Customer.Name" splits into ["Customer", "Name"] and
				// reads Customer, then Name. An empty ValueMember or no selection gives null.
				object selectedObject = SelectedItem;
				if (selectedObject != null && !string.IsNullOrEmpty(m_valueMember))
				{
					string[] pathParts = m_valueMember.Split('.');
					return GetPropertyValue(pathParts, selectedObject);
				}
				return null;
			}
			set
			{
				// FindPropertyValue returns -1 when nothing matches, so assigning an unknown value
				// clears the selection.
				SelectedIndex = FindPropertyValue(m_valueMember, value);
			}
		}

		internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
		{
			// Only a non-default appearance style applies theme colors; Default leaves both the
			// base and the selection colors untouched.
			if (p.AppearanceStyle != AppearanceStyle.Default)
			{
				base.SetAppearanceStyle(p, colors);
				this.SelectedForeColor = colors.SelectedText;
				this.SelectedBackColor = colors.SelectedBkgnd;
			}
		}

		// helper methods
		private object GetPropertyValue(string[] propertyPath, object o)
		{
			PropertyDescriptor prop;
			// A single-segment path first tries the binding manager's item properties, then falls
			// back to TypeDescriptor on the object. Lookups ignore case, and a null object or
			// unknown segment at any step returns null.
			if (propertyPath.Length == 1 && this.BindingManager != null)
			{
				PropertyDescriptorCollection bindingProps = this.BindingManager.GetItemProperties();
				if ((prop = bindingProps.Find(propertyPath[0], true)) != null)
					return prop.GetValue(o);
			}

			for (int i = 0; i < propertyPath.Length; i++)
			{
				if (o == null)
					return null;
				if ((prop = TypeDescriptor.GetProperties(o).Find(propertyPath[i], true)) == null)
					return null;
				o = prop.GetValue(o);
			}
			return o;
		}

		private int FindPropertyValue(string propName, object value)
		{
			// With a null value or no binding manager, returns -1. An empty property name compares
			// the list items themselves with object.Equals.
			if (value != null && this.BindingManager != null)
			{
				if (String.IsNullOrEmpty(propName))
				{
					IList list = this.BindingManager.List;
					if (list != null)
					{
						int iIndex = 0;
						foreach (object o in list)
						{
							if (object.Equals(value, o))
								return iIndex;
							iIndex++;
						}
					}
					return -1;
				}

				PropertyDescriptor prop;
				PropertyDescriptorCollection bindingProps = this.BindingManager.GetItemProperties();
				// A property known to the binding manager uses IBindingList.Find when the list
				// supports searching, otherwise a linear scan. Example: value 5 with member "Id"
				// over items with Id 3, 5, 7 returns 1.
				if ((prop = bindingProps.Find(propName, true)) != null)
				{
					if (this.BindingManager.List is IBindingList)
					{
						if (((IBindingList) BindingManager.List).SupportsSearching)
							return ((IBindingList) BindingManager.List).Find(prop, (object) value);
					}

					for (int i = 0; i < BindingManager.List.Count; i++)
					{
						object idx = prop.GetValue(BindingManager.List[i]);
						if (object.Equals(value, idx))
							return i;
					}
				}
				else // search via TypeDescriptors
				{
					// A name the binding manager does not know, such as a dotted path, is resolved
					// per item through GetPropertyValue.
					string[] pathParts = propName.Split('.');
					IList items = BindingManager.List;
					for (int i = 0; i < items.Count; i++)
					{
						object idx = GetPropertyValue(pathParts, items[i]);
						if (object.Equals(value, idx))
							return i;
					}
				}
			}
			return -1;
		}

		private void SetImageBinding(UILabel label)
		{
			label.ImageList = m_imageList;
			// Both image bindings are removed before one is added, so switching the image list on
			// or off never leaves the other binding behind. With an image list, the member
			// supplies an index; without one, it supplies the image itself.
			label.DataBindings.Remove("Image");
			label.DataBindings.Remove("ImageIndex");
			if (!String.IsNullOrEmpty(ImageMember))
				label.DataBindings.Add(label.ImageList != null ? "ImageIndex" : "Image", ImageMember);
		}

		internal override void DrawElement(UIPaintEventArgs e, Point pos)
		{
			// While not scrolling, the active template is flagged as a template during base
			// drawing and then restored to its earlier bounds, so any repositioning done while
			// drawing cells does not stick to the live element.
			if (!IsScrolling && m_activeTemplate != null)
			{
				Rectangle orgBounds = m_activeTemplate.Bounds;
				m_activeTemplate.SetFlags(ElementInternalFlags.Template, true);
				base.DrawElement(e, pos);
				m_activeTemplate.SetFlags(ElementInternalFlags.Template, false);
				m_activeTemplate.SetPosition(orgBounds.Location, orgBounds.Size);
			}
			else
			{
				base.DrawElement(e, pos);
			}
		}

		#region handling events

		/// <summary>
		/// Raises the <see cref="OnMouseDown(UIMouseEventArgs)"></see> event.
		/// </summary>
		/// <param name="e">The <see cref="UIMouseEventArgs"></see> for the event.</param>
		protected internal override void OnMouseDown(UIMouseEventArgs e)
		{
			// Only a press without touch movement, over a cell whose template is a panel, can
			// activate a template.
			if (e.HasTouchMove == GestureDirection.None)
			{
				int iIndex = GetCellAtPoint(e.ContentLocation);
				if (iIndex >= 0)
				{
					UIControl template = SelectTemplate(iIndex);
					if (template is UIPanel)
					{
						Rectangle cellBounds = GetCellBounds(iIndex);
						Point p = e.ContentLocation;
						Point containerLocation = template.ContentLocation;
						// Converts the press into template-local coordinates by subtracting the
						// cell origin and the template's content location: a press at (50,130) in
						// a cell at (0,120) with content location (2,2) becomes (48,8).
						p.Offset(-(cellBounds.X + containerLocation.X), -(cellBounds.Y + containerLocation.Y));

						UIElement clickedChild;
						// When a child is hit, the event is retargeted to it and delivered
						// directly. The method returns whenever the template is a panel, so base
						// handling is skipped even when no child was hit.
						if ((clickedChild = SetActiveTemplate((UIPanel) template, p, iIndex)) != null)
						{
							m_activeTemplate.Visible = true;
							e.Set(clickedChild, true);
							clickedChild.OnMouseDown(e);
						}
						return;
					}
				}
			}
			// Touch movement, a press outside any cell, or a non-panel template drops the active
			// template and falls back to default handling.
			ResetActiveTemplate();
			base.OnMouseDown(e);
		}

		protected internal override void OnMouseUp(UIMouseEventArgs e)
		{
			base.OnMouseUp(e);
		}

		private UIElement SetActiveTemplate(UIPanel template, Point location, int index)
		{
			UIElement clickedChild = null;

			// Switching to a different panel first releases the old one. A new panel or row is
			// recorded, attached to this control's container if needed, and re-measured;
			// GetElementArea then supplies the row's cell area.
			if (template != m_activeTemplate)
				ResetActiveTemplate();

			if (template != m_activeTemplate || m_activeTemplateIndex != index)
			{
				m_activeTemplate = template;
				m_activeTemplateIndex = index;
				if (template.Parent != this || template.ElementContainer == null)
					template.SetContainer(ElementContainer, this);
				m_activeTemplate.RecalculateBounds();
			}

			if (template.Enabled)
			{
				// Lays the panel out when it has no size yet or is flagged for rearranging, then
				// climbs from the hit child to its nearest enabled ancestor. Reaching the panel
				// itself counts as no hit.
				if (template.DocumentSize == Size.Empty || ((UIElement) template).HasFlags(ElementInternalFlags.RearrangePanel))
					template.Rearrange();

				clickedChild = template.GetChildAtPoint(location);
				while (clickedChild != null && !(clickedChild.Enabled) && clickedChild != template)
					clickedChild = clickedChild.Parent;
				if (clickedChild == template)
					clickedChild = null;
			}

			if (clickedChild == null)
			{
				ResetActiveTemplate();
			}
			else
			{
				// With a child hit, OnRegisterAsTemplate is called with false while the panel is
				// still flagged as a template, and ResetActiveTemplate later passes true. The
				// container handler is subscribed only once.
				if (m_activeTemplate.IsTemplate)
					m_activeTemplate.OnRegisterAsTemplate(this, false);
				if (m_conteinerEventSet == false)
				{
					m_conteinerEventSet = true;
					ElementContainer.ElementActionEvent += new UITemplateActionEventHandler(OnTemplateElementAction);
				}
			}
			return clickedChild;
		}

		private void ResetActiveTemplate()
		{
			if (m_activeTemplate != null)
			{
				m_activeTemplate.OnRegisterAsTemplate(this, true);
				m_activeTemplate = null;
				m_activeTemplateIndex = -1;
			}
		}

		protected override void OnResize(Size newCtrlSize)
		{
			if (m_activeTemplate is UIPanel)
				m_activeTemplate.SetFlags(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds, true);
			base.OnResize(newCtrlSize);
		}

		protected internal override Rectangle GetElementArea(UIElement element)
		{
			// The active template's area is its row's cell bounds reduced by CellPadding; any
			// other element uses the base area.
			if (m_activeTemplate == element && m_activeTemplateIndex >= 0)
			{
				Rectangle cellBounds = GetCellBounds(m_activeTemplateIndex);
				return this.CellPadding.Apply(cellBounds);
			}
			return base.GetElementArea(element);
		}

		/// <summary>
		/// Raises the <see cref="SelectedIndexChanged"></see> event.
		/// </summary>
		/// <param name="e">The <see cref="SelectedIndexChangedEventArgs"></see> that contains the event data.</param>
		protected override void OnSelectedIndexChanged(SelectedIndexChangedEventArgs e)
		{
			// A selection change releases the active template before base handling, so no earlier
			// row keeps a live panel.
			ResetActiveTemplate();
			base.OnSelectedIndexChanged(e);
		}

		/// <summary>
		/// Occurs when an element of the active row template raises an action.
		/// </summary>
		public event UIListViewTemplateActionEventHandler TemplateElementAction;

		protected virtual void OnTemplateElementAction(object sender, UITemplateActionEventArgs e)
		{
			// Climbs the sender's parent chain, so only actions from elements inside the active
			// template are reported, with the active row index and its data object; with no
			// subscribers or no active template, the action is ignored.
			if (TemplateElementAction != null && m_activeTemplate != null)
			{
				UIElement p = (UIElement) sender;
				while (p != null)
				{
					if (p == m_activeTemplate)
					{
						TemplateElementAction(sender, new UIListViewTemplateActionEventArgs(e, m_activeTemplateIndex, GetObject(m_activeTemplateIndex)));
						return;
					}
					p = p.Parent;
				}
			}
		}

		#endregion
	}
}
