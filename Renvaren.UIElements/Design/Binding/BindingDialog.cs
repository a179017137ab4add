/*
 * Builds a design-time Windows Forms dialog for editing an element's data bindings, with one entry
 * per writable property. On load it reads the element and its DataContext through TypeDescriptor
 * and fills the data member drop-down via ElementBindingHelper. It then builds one BindingTreeNode
 * per property under the "Common" or "All" root. Each node holds its own pending binding object:
 * BeforeSelect writes the editor controls into the node being left, and AfterSelect loads the next
 * node into them. On OK the current node is committed and, only when Changed is set, the
 * collection is cleared and rebuilt from every node inside component-change notifications. Nested
 * FormattingType subclasses translate between a format string and the format controls in both
 * directions.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Drawing;
using System.ComponentModel;
using System.Globalization;
using System.ComponentModel.Design;

namespace Renvaren.UIElements.Design.Binding
{
	/// <summary>
	/// BindingDialog
	/// </summary>
	public class BindingDialog : Form
	{
		/// <summary>
		/// Owns components such as the image list so Dispose can release them together.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label bindingLabel;
		private System.Windows.Forms.Label infoLabel;
		private System.Windows.Forms.Label propertyLabel;
		private System.Windows.Forms.Label updateModeLabel;
		private System.Windows.Forms.TreeView propertiesTreeView;
		private System.Windows.Forms.ComboBox bindingComboBox;
		private System.Windows.Forms.ComboBox updateModeComboBox;
		private System.Windows.Forms.GroupBox formatGroupBox;
		private System.Windows.Forms.ListBox formatTypeList;
		private System.Windows.Forms.Label formatTypeLabel;
		private System.Windows.Forms.Label formatOverviewLabel;
		private System.Windows.Forms.GroupBox sampleGroupBox;
		private System.Windows.Forms.Label sampleLabel;
		private System.Windows.Forms.Label decimalPlacesLabel;
		private System.Windows.Forms.Label nullValueLabel;
		private System.Windows.Forms.NumericUpDown decimalPlacesNumeric;
		private System.Windows.Forms.TextBox nullValueTextBox;
		private System.Windows.Forms.TextBox customFormatTextBox;
		private System.Windows.Forms.Label customFormatLabel;
		private System.Windows.Forms.ListBox typeList;
		private System.Windows.Forms.Label typeLabel;
		private System.Windows.Forms.ImageList propertiesImageList;
		private System.Windows.Forms.Button cancelButton;
		private System.Windows.Forms.Button okButton;

		//IDesignerHost reference for creating the bindings
		private IDesignerHost m_host = null;

		/// <summary>
		/// Collection the dialog reads from and rebuilds on save; its element and default update
		/// mode are read by property name through TypeDescriptor, so only those named properties
		/// are required of it.
		/// </summary>
		private BaseCollection m_bindings = null;
		/// <summary>
		/// Dirty flag, mirrored as a '*' in the title by the Changed setter; SaveChanges does
		/// nothing while it is false.
		/// </summary>
		private bool m_changed = false;
		/// <summary>
		/// Node whose binding the editor controls currently show; null before the first selection
		/// and while a root group node is selected, so BeforeSelect and OK then have nothing to
		/// commit.
		/// </summary>
		private BindingTreeNode m_currentNode = null;
		/// <summary>
		/// True only while AfterSelect pushes a node's values into the controls, so the binding
		/// combo box handlers ignore those programmatic text and index changes.
		/// </summary>
		private bool m_inAfterSelect = false;


		#region Constructor

		/// <summary>
		/// Constructor
		/// </summary>
		public BindingDialog()
		{
			InitializeComponent();
		}

		#endregion


		#region Window Events

		/// <summary>
		/// OnLoad
		/// </summary>
		/// <param name="e">Event arguments.</param>
		private void BindingDialog_Load(object sender, System.EventArgs e)
		{
			//reset the current node
			m_currentNode = null;

			//set a default font
			Font font = Control.DefaultFont;

			//get the designer font for a more consistent design experience
			IUIService s = null;
			// Resolves through Bindings and is null when Bindings is unset or has no
			// BindableElement property, in which case the default control font is kept.
			IComponent ctrl = BindableElement;
			if (ctrl != null) 
			{
				if (ctrl.Site != null)
				{	
					s = ctrl.Site.GetService(typeof(IUIService)) as IUIService; 
				}
			}

			//grab the service if available
			if (s != null)
			{
				// The designer's "DialogFont" style makes the dialog match the host's own dialogs.
				font = (Font)s.Styles["DialogFont"];
			}	

			//apply the font
			this.Font = font;

            //Get the class info for Control
            Type tbase = ctrl != null ? ctrl.GetType() : null;

            //Get the properties for this control
            PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(ctrl);
            // Sort with no arguments orders by property name, so both tree groups list properties
            // alphabetically.
            properties = properties.Sort();

            //update the mode drop down
			updateModeComboBox.DataSource = new DataSourceUpdateMode[] {DataSourceUpdateMode.Never,
			                                                            DataSourceUpdateMode.OnPropertyChanged,
			                                                            DataSourceUpdateMode.OnValidation};

			//get the data context for dropdown
            PropertyDescriptor dd = properties["DataContext"];
            // Stays null when the element has no DataContext property; it is then passed to
            // ElementBindingHelper as the source for listing data members.
            object dataSource = null;
            if (dd != null)
            {
                dataSource = dd.GetValue(ctrl);
            }

			//create a new binding context
			BindingContext bindingContext = new BindingContext();

            //get the data source list
            List<string> dataSourceList = ElementBindingHelper.GetDataSourcePropertyList(bindingContext, dataSource, null, true);

			//store our list in the combo box
			bindingComboBox.DataSource = dataSourceList;

			//load up the format drop downs
			LoadFormatGroup();
			
            //store default data binding attribute
            string defaultDataBinding = null;
            // A DefaultBindingPropertyAttribute wins and ends the loop; a DefaultPropertyAttribute
            // is only a fallback, and a later one overwrites an earlier one until a binding
            // attribute is found.
            foreach (System.Attribute a in TypeDescriptor.GetAttributes(ctrl))
            {
                if (a is DefaultBindingPropertyAttribute)
                {
                    defaultDataBinding = ((DefaultBindingPropertyAttribute)a).Name;
                    break;
                }
                else if (a is DefaultPropertyAttribute)
                {
                    defaultDataBinding = ((DefaultPropertyAttribute)a).Name;
                }
            }

            //setup the trees for the properties
            TreeNode commonNode = this.propertiesTreeView.Nodes["NodeCommon"];
            TreeNode allNode = this.propertiesTreeView.Nodes["NodeAll"];

            //clear them
            commonNode.Nodes.Clear();
            // Clearing both groups keeps a second load from adding duplicate nodes.
            allNode.Nodes.Clear();

            //create a default data binding tree node
			BindingTreeNode defaultNode = null;

			//iterate over the properties which are not ReadOnly
			for (int i = 0; i < properties.Count; i++)
			{
				// Read-only properties cannot take a value from a source, so they are never
				// listed.
				if (properties[i].IsReadOnly) continue;

                //Get the attributes of the property
                BindableAttribute bindable = properties[i].Attributes[typeof(BindableAttribute)] as BindableAttribute;

                //check browsability
				BrowsableAttribute browsable = properties[i].Attributes[typeof(BrowsableAttribute)] as BrowsableAttribute;
				if (browsable != null)
				{
					// A property is hidden only when it is marked non-browsable and not marked
					// bindable; one with no BrowsableAttribute, or with Bindable(true), is still
					// listed.
					if (!browsable.Browsable && 
                        (bindable == null || !bindable.Bindable))
					{
						continue;
					}
				}

                //create a new node for the property
				BindingTreeNode node = new BindingTreeNode(properties[i].Name);

				//grab the current binding for it
				node.Binding = ElementBindingHelper.GetElementBinding(Bindings, properties[i].Name);

				// The saved format string decides which format entry to show, e.g. "N2" gives
				// Numeric, "C3" Currency, "yyyy-MM" or "E7" Custom, and an empty string None.
				if (node.Binding != null)
				{
					node.FormatType = BindingDialog.FormattingType.GetFormatTypeFromFormatString(node.BindingFormatString);
				}
				else
				{
					node.FormatType = FormatType.None;
				}

                //if it is bindable, show it in the common properties
                if (bindable != null && bindable.Bindable)
                {
                    // Properties marked bindable go under "Common"; everything else goes under
                    // "All".
                    commonNode.Nodes.Add(node);
                }
                else
                {
                    allNode.Nodes.Add(node);
                }

                //store the default binding node
                if (defaultNode == null && !String.IsNullOrEmpty(defaultDataBinding) && String.Compare(properties[i].Name, defaultDataBinding, false, CultureInfo.CurrentCulture) == 0)
                {
                    // Only the first case-sensitive match is kept as the node to select on open.
                    defaultNode = node;
                }
			}

			//expand the trees
			commonNode.Expand();
			allNode.Expand();

			//did we find the default data binding
			TreeNode selectedNode = null;

            //select the default property or the first
            if (defaultNode != null)
            {
                // Selection priority is the default binding property, then the first "Common"
                // node, then the first "All" node.
                selectedNode = defaultNode;
            }
            else if (commonNode.Nodes.Count > 0)
            {
                selectedNode = commonNode.Nodes[0] as BindingTreeNode;
            }
            else if (allNode.Nodes.Count > 0)
            {
                selectedNode = allNode.Nodes[0] as BindingTreeNode;
            }

            // Setting SelectedNode raises the select events, so AfterSelect fills the controls;
            // m_currentNode was reset above, so BeforeSelect commits nothing here.
            propertiesTreeView.SelectedNode = selectedNode;
            if (selectedNode != null)
            {
                selectedNode.EnsureVisible();
            }

            // Filling the controls during load fires handlers that set Changed, so the flag is
            // cleared to start the dialog clean.
            Changed = false;
		}
		#endregion

		#region Public Properties

		/// <summary>
		/// DesignerHost
		/// </summary>
		public IDesignerHost DesignerHost
		{
			get 
			{
				return m_host;
			}
			set
			{
				// SaveChanges calls GetService on this whenever Changed is true, and it is passed
				// to CreateElementBinding, so it must be set before the user presses OK after
				// editing.
				m_host = value;
			}
		}

		/// <summary>
		/// Bindings
		/// </summary>
		public BaseCollection Bindings
		{
			get
			{
				return m_bindings;
			}
			set
			{
				m_bindings = value;
			}
		}

		/// <summary>
		/// DefaultDataSourceUpdateMode
		/// </summary>
		public DataSourceUpdateMode DefaultDataSourceUpdateMode
		{
			get
			{
				if (Bindings != null)
				{
					// Read by name through TypeDescriptor; when Bindings is null or lacks the
					// property the result falls back to OnPropertyChanged.
					PropertyDescriptor property = TypeDescriptor.GetProperties(Bindings)["DefaultDataSourceUpdateMode"];

					if (property != null)
					{
						return (DataSourceUpdateMode)property.GetValue(Bindings);
					}
				}

				return DataSourceUpdateMode.OnPropertyChanged;
			}
		}

		/// <summary>
		/// Changed
		/// </summary>
		public bool Changed
		{
			get 
			{
				return m_changed;
			}
			set
			{
				m_changed = value;

				// Appends a single '*' only when none is present; clearing removes every '*' in
				// the title, including any that were part of the title text.
				if (m_changed && !this.Text.Contains("*"))
				{
					this.Text += "*";
				}
				if (!m_changed)
				{
					this.Text = this.Text.Replace("*", "");
				}
			}
		}

		/// <summary>
		/// Gets the bindable control from the bindings
		/// </summary>
		private IComponent BindableElement
		{
			get
			{
				if (Bindings != null)
				{
					// Looked up by name, so any Bindings object exposing a BindableElement
					// property that holds an IComponent supplies the element.
					PropertyDescriptor property = TypeDescriptor.GetProperties(Bindings)["BindableElement"];

					if (property != null)
					{
						return property.GetValue(Bindings) as IComponent;
					}
				}

				return null;
			}
		}
		#endregion


		#region Private Methods

		/// <summary>
		/// Update the binding from the currently active controls
		/// </summary>
		/// <param name="node">Node to update.</param>
		private void UpdateBinding(BindingTreeNode node)
		{
			//get the text of the binding combo box
			string bindingMember = this.bindingComboBox.Text;

			//test for no binding first
			if (ElementBindingHelper.IsDataMemberNone(bindingMember))
			{
				// "(None)" in the combo box means the property is left unbound; its format
				// settings are not stored.
				node.Binding = null;
				// Returning here before the format controls are read leaves an unbound node's
				// FormatType as it was.
				return;
			}

			//check for the default data binding
			if (ElementBindingHelper.IsDataMemberDefault(bindingMember))
			{
				// The default data member is passed on as an empty string; the format string read
				// next turns formatting on only when it is non-empty, so "No Formatting" (empty)
				// saves a binding with formatting disabled.
				bindingMember = "";
			}

			//grab the format string
			string formatString = FormatFormatString;

			//store the new format type
			node.FormatType = FormatFormatType;

			//create the new binding
			node.Binding = ElementBindingHelper.CreateElementBinding(DesignerHost, Bindings, node.Text, bindingMember,
				               (DataSourceUpdateMode)this.updateModeComboBox.SelectedItem,
				               FormatNullValue, !String.IsNullOrEmpty(formatString), formatString);
		}

		/// <summary>
		/// Save the settings.
		/// </summary>
		private void SaveChanges()
		{
			//test the changed flag first
			if (Changed)
			{
				//try and grab the change service for undo
				IComponentChangeService changeService = DesignerHost.GetService(typeof(IComponentChangeService)) as IComponentChangeService;

				//get the element
				IComponent element = BindableElement;

				//declare a holder for the property descriptor
				PropertyDescriptor property = null;

				//check for availability
				if (changeService != null && element != null)
				{
					//get the property descriptor we need for undo
					property = TypeDescriptor.GetProperties(element)["DataBindings"];

					// OnComponentChanging is raised only when the DataBindings descriptor exists;
					// the closing OnComponentChanged checks the same three conditions so the pair
					// stays balanced.
					if (property != null)
					{
						//let the designer know changes are coming =)
						changeService.OnComponentChanging(element, property);
					}
				}


				//remove all bindings from the element
				ElementBindingHelper.ClearElementBindings(Bindings);

				//add the new bindings
                TreeNode commonNode = this.propertiesTreeView.Nodes["NodeCommon"];
				// Bindings was emptied just above, so the collection is rebuilt entirely from the
				// tree: any node whose Binding is null ends up unbound.
				for (int i = 0; i < commonNode.Nodes.Count; i++)
				{
					BindingTreeNode node = commonNode.Nodes[i] as BindingTreeNode;

					if (node != null)
					{
						if (node.Binding != null)
						{
							ElementBindingHelper.AddElementBinding(Bindings, node.Binding);
						}
					}
                }

                // Same rebuild for the "All" group, so bindings on non-bindable properties are
                // kept too.
                TreeNode allNode = this.propertiesTreeView.Nodes["NodeAll"];
                for (int i = 0; i < allNode.Nodes.Count; i++)
                {
                    BindingTreeNode node = allNode.Nodes[i] as BindingTreeNode;

                    if (node != null)
                    {
                        if (node.Binding != null)
                        {
                            ElementBindingHelper.AddElementBinding(Bindings, node.Binding);
                        }
                    }
                }

				// Old and new values are passed as null; the notification covers the DataBindings
				// property as a whole.
				if (changeService != null && element != null && property != null)
				{
					//signal changes
					changeService.OnComponentChanged(element, property, null, null); 
				}
			}
		}
		#endregion


		#region Event Handlers

		#region Property Tree View

		/// <summary>
		/// Before selecting a node
		/// </summary>
		private void propertiesTreeView_BeforeSelect(object sender, TreeViewCancelEventArgs e)
		{
			//check if we have a node
			if (m_currentNode != null)
			{
				//update the binding
				UpdateBinding(m_currentNode);
			}
		}

		/// <summary>
		/// After selecting a node
		/// </summary>
		private void propertiesTreeView_AfterSelect(object sender, TreeViewEventArgs e)
		{
			// Set before any control is touched; the finally block clears it even if loading a
			// node throws.
			m_inAfterSelect = true;

			try
			{
				//get the new node
				BindingTreeNode newNode = e.Node as BindingTreeNode;

				//reset the controls if we don't have one
				if (newNode == null)
				{
					// A null node means a root group such as "Common" or "All" is selected, so
					// binding fields are blanked and disabled.
					this.bindingComboBox.Text = "(None)";

					this.bindingLabel.Enabled = this.bindingComboBox.Enabled = false;
					this.updateModeLabel.Enabled = this.updateModeComboBox.Enabled = false;

					this.formatGroupBox.Enabled = false;
				}
				else
				{
					//enable the dialog box elements for binding regardless
					this.bindingLabel.Enabled = this.bindingComboBox.Enabled = true;

					//only enable the update mode of the data isn't none
					this.updateModeLabel.Enabled = this.updateModeComboBox.Enabled = false;

					// The format panel stays disabled unless the node turns out to have a binding.
					this.formatGroupBox.Enabled = false;

					//store a copy of the original changed flag
					bool updateChanged = Changed;

					//get informatted defaults
					this.bindingComboBox.SelectedIndex = -1;
					// Neutral defaults before loading the node: index 0 is "No Formatting", the
					// custom text is empty, decimal places is 2 and the date pattern is the first
					// in the list.
					this.formatTypeList.SelectedIndex = 0;
					this.customFormatTextBox.Text = String.Empty;
					this.decimalPlacesNumeric.Value = 2;
					this.typeList.SelectedIndex = 0;

					//has this binding been set
					if (newNode.Binding != null)
					{
						this.formatGroupBox.Enabled = true;

						// Selecting the matching format entry fires
						// formatTypeList_SelectedIndexChanged, which shows that type's controls
						// and sample.
						FormatFormatType = newNode.FormatType;
					
						//set the binding member
						if (ElementBindingHelper.IsDataMemberDefault(newNode.BindingDataMember))
						{
							this.bindingComboBox.Text = "(Default)";
						}
						else
						{
							this.bindingComboBox.Text = newNode.BindingDataMember;
						}

						//update the formatting items for the bound property
						FormattingType format = formatTypeList.SelectedItem as FormattingType;
						if (format != null)
						{
							// Pushes the saved string into the selected type's control, e.g. "C3"
							// sets decimal places to 3 and "T" selects date pattern index 7.
							format.Format(newNode.BindingFormatString);
						}

						//update the null value string
						if (newNode.BindingNullValue != null)
						{
							// The FormatNullValue setter detaches the TextChanged handler, so
							// loading the null value does not mark the dialog dirty.
							FormatNullValue = newNode.BindingNullValue.ToString();
						}
						else
						{
							FormatNullValue = String.Empty;
						}

						//update the data source updatemode combobox
						this.updateModeComboBox.SelectedItem = newNode.BindingDataSourceUpdateMode;

						//only enable the update mode of the data isn't none
						this.updateModeLabel.Enabled = this.updateModeComboBox.Enabled = true;
					}
					else
					{
						this.bindingComboBox.Text = "(None)";

						// Unbound nodes show the collection's default update mode rather than a
						// per-binding one.
						this.updateModeComboBox.SelectedItem = DefaultDataSourceUpdateMode;

						FormatFormatType = newNode.FormatType;

						// Null here empties the text box.
						FormatNullValue = null;
					}

					// The resets above fire handlers that set Changed, so the flag saved before
					// them is restored; switching nodes alone never marks the dialog dirty.
					Changed = updateChanged;
				}

				// Remembered so the next BeforeSelect or OK commits the controls into this node.
				m_currentNode = newNode;
			}
			finally
			{
				m_inAfterSelect = false;
			}
		}
		#endregion

		private void updateModeComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Also fires during AfterSelect loading; that handler restores the earlier flag
			// afterwards.
			this.Changed = true;
		}

		private void bindingComboBox_TextChanged(object sender, System.EventArgs e)
		{
			// Typing a member name is handled the same way as picking one from the list.
			bindingComboBox_SelectedIndexChanged(sender, e);
		}

		private void bindingComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Ignores changes made while AfterSelect is loading a node, which manages the enabled
			// state itself.
			if (m_inAfterSelect)
			{
				return;
			}

			BindingTreeNode node = m_currentNode;

			if (node != null)
			{
				string bindingMember = bindingComboBox.Text;

				//check for the none setting for the combobox
				if (ElementBindingHelper.IsDataMemberNone(bindingMember))
				{
					// With "(None)" there is nothing to update or format, so those controls are
					// disabled.
					this.updateModeLabel.Enabled = this.updateModeComboBox.Enabled = false;
					this.formatGroupBox.Enabled = false;
				}
				else
				{
					this.updateModeLabel.Enabled = this.updateModeComboBox.Enabled = true;
					this.formatGroupBox.Enabled = true;
				}
			}

			// Marked dirty even when no property node is selected.
			this.Changed = true;
		}

		private void cancelButton_Click(object sender, System.EventArgs e)
		{
			// Clears the flag without saving; the button's DialogResult closes the dialog, so the
			// nodes' pending bindings are discarded.
			this.Changed = false;
		}

		private void okButton_Click(object sender, System.EventArgs e)
		{
			//update the current binding
			if (m_currentNode != null)
			{
				// BeforeSelect only commits when moving to another node, so the node still being
				// edited must be committed here before saving.
				UpdateBinding(m_currentNode);
			}

			//save the settings
			SaveChanges();
		}
		#endregion

		#region Format Controls

		/// <summary>
		/// Captured once when the class is first used and shared by every date sample and date list
		/// entry, so they all show the same moment.
		/// </summary>
		private static DateTime DateTimeValue = DateTime.Now;

		private void LoadFormatGroup()
		{
			//format type combo box

			//prevent the list box from updating
			this.formatTypeList.SelectedIndexChanged -= new EventHandler(formatTypeList_SelectedIndexChanged);

			//clear the items
			formatTypeList.Items.Clear();

			//add the formatting type items
			formatTypeList.Items.Add(new NoneFormattingType(this));
			// "No Formatting" must stay at index 0, because AfterSelect resets the list to index 0
			// as its default; the other entries are found by FormatType, not position.
			formatTypeList.Items.Add(new NumericFormatType(this));
			formatTypeList.Items.Add(new CurrencyFormatType(this));
			formatTypeList.Items.Add(new DateTimeFormatType(this));
			formatTypeList.Items.Add(new ScientificFormatType(this));
			formatTypeList.Items.Add(new CustomFormatType(this));

			//select the first item
			formatTypeList.SelectedIndex = 0;

			//restart the event handler
			this.formatTypeList.SelectedIndexChanged += new EventHandler(formatTypeList_SelectedIndexChanged);

			//date time combo box

			//prevent the list box from updating
			this.typeList.SelectedIndexChanged -= new EventHandler(typeList_SelectedIndexChanged);

			//clear the list box
			typeList.Items.Clear();

			//add all the date time items
			this.typeList.Items.Add(new DateTimeFormatItem(DateTimeValue, "d"));
			// The handlers are detached while filling so no sample update or dirty flag fires;
			// this order must match the indexes in DateTimeFormatType.Format, from "d" at 0 to "M"
			// at 8.
			this.typeList.Items.Add(new DateTimeFormatItem(DateTimeValue, "D"));
			this.typeList.Items.Add(new DateTimeFormatItem(DateTimeValue, "f"));
			this.typeList.Items.Add(new DateTimeFormatItem(DateTimeValue, "F"));
			this.typeList.Items.Add(new DateTimeFormatItem(DateTimeValue, "g"));
			this.typeList.Items.Add(new DateTimeFormatItem(DateTimeValue, "G"));
			this.typeList.Items.Add(new DateTimeFormatItem(DateTimeValue, "t"));
			this.typeList.Items.Add(new DateTimeFormatItem(DateTimeValue, "T"));
			// Last entry, index 8.
			this.typeList.Items.Add(new DateTimeFormatItem(DateTimeValue, "M"));

			//select the first item
			this.typeList.SelectedIndex = 0;

			//re add the event handler
			this.typeList.SelectedIndexChanged += new EventHandler(typeList_SelectedIndexChanged);

			//update the control visibility
			formatTypeList_SelectedIndexChanged(this, EventArgs.Empty);
		}

		/// <summary>
		/// Returns the trimmed text, with empty or all-blank text as null, e.g. "  n/a " gives
		/// "n/a" and "   " gives null.
		/// </summary>
		protected string FormatNullValue
		{
			get
			{
				String value = this.nullValueTextBox.Text.Trim();

				//set null to empty strings
				if (value.Length == 0)
				{
					value = null; 
				}

				return value;
			}
			// Detaching TextChanged around the assignment keeps loading a value from marking the
			// dialog dirty.
			set
			{
				//disable the event handler
				this.nullValueTextBox.TextChanged -= new EventHandler(nullValueTextBox_TextChanged);

				//store new value
				this.nullValueTextBox.Text = value;

				//re-enable event handler
				this.nullValueTextBox.TextChanged += new EventHandler(nullValueTextBox_TextChanged);
			}
		}

		/// <summary>
		/// Reports the selected entry's type, or None when nothing is selected.
		/// </summary>
		protected FormatType FormatFormatType
		{
			get
			{
				FormattingType item = this.formatTypeList.SelectedItem as FormattingType;

				if (item != null)
				{
					return item.FormatType;
				}

				return FormatType.None;
			}
			// Selects the first entry whose type matches; with no match the current selection is
			// left unchanged.
			set
			{
				//find the right item
				for (int i = 0; i < this.formatTypeList.Items.Count; i++)
				{
					FormattingType item = this.formatTypeList.Items[i] as FormattingType;

					if (item != null)
					{
						if (item.FormatType == value)
						{
							this.formatTypeList.SelectedIndex = i;
							break;
						}
					}
				}
			}
		}

		/// <summary>
		/// Null when nothing is selected; UpdateBinding treats null and empty alike as formatting
		/// off.
		/// </summary>
		protected String FormatFormatString
		{
			get
			{
				FormattingType item = this.formatTypeList.SelectedItem as FormattingType;

				if (item != null)
				{
					return item.FormatString;
				}

				return null;
			}
		}

		/// <summary>
		/// The decimal places, custom format and date type controls share one spot in the group
		/// box, so each type's flags decide which of them shows; null hides every detail control.
		/// </summary>
		private void UpdateControlVisibility(FormattingType formatType)
		{
			if (formatType == null)
			{
				//disable controls
				this.formatOverviewLabel.Visible = false;
				this.sampleGroupBox.Visible = false;
				this.nullValueLabel.Visible = false;
				this.nullValueTextBox.Visible = false;
				this.customFormatLabel.Visible = false;
				this.customFormatTextBox.Visible = false;
				this.decimalPlacesLabel.Visible = false;
				this.decimalPlacesNumeric.Visible = false;
				this.typeLabel.Visible = false;
				this.typeList.Visible = false;
			}
			else
			{
				// Suspending layout applies all the visibility changes in one layout pass.
				this.formatGroupBox.SuspendLayout();
				
				//always enable
				this.formatOverviewLabel.Visible = true;
				this.sampleGroupBox.Visible = true;
				this.nullValueLabel.Visible = true;
				this.nullValueTextBox.Visible = true;

				if (formatType.DecimalPlacesVisible)
				{
					this.decimalPlacesLabel.Visible = true;
					this.decimalPlacesNumeric.Visible = true;
				}
				else
				{
					this.decimalPlacesLabel.Visible = false;
					this.decimalPlacesNumeric.Visible = false;
				}

				if (formatType.TextBoxVisible)
				{
					this.customFormatLabel.Visible = true;
					this.customFormatTextBox.Visible = true;
				}
				else
				{
					this.customFormatLabel.Visible = false;
					this.customFormatTextBox.Visible = false;
				}

				if (formatType.ListBoxVisible)
				{
					this.typeLabel.Visible = true;
					this.typeList.Visible = true;
				}
				else
				{
					this.typeLabel.Visible = false;
					this.typeList.Visible = false;
				}

			
				this.formatGroupBox.ResumeLayout();
			}
		}

		private void formatTypeList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			FormattingType formatType = formatTypeList.SelectedItem as FormattingType;

			if (formatType != null)
			{
				UpdateControlVisibility(formatType);

				this.sampleLabel.Text = formatType.SampleString;
				this.formatOverviewLabel.Text = formatType.OverviewString;

				// Also fires when AfterSelect selects a node's format type; that handler restores
				// the earlier flag afterwards.
				this.Changed = true;
			}
		}

		private void typeList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The sample is taken from the selected format type, which reads the chosen date
			// pattern from typeList.
			FormattingType formatType = formatTypeList.SelectedItem as FormattingType;

			if (formatType != null)
			{
				this.sampleLabel.Text = formatType.SampleString;

				this.Changed = true;
			}
		}

		private void nullValueTextBox_TextChanged(object sender, System.EventArgs e)
		{
			this.Changed = true;
		}

		private void customFormatTextBox_TextChanged(object sender, System.EventArgs e)
		{
			// Only the Custom type reads this text box, so edits are ignored while another type is
			// selected.
			CustomFormatType formatType = formatTypeList.SelectedItem as CustomFormatType;

			if (formatType != null)
			{
				this.sampleLabel.Text = formatType.SampleString;

				this.Changed = true;
			}
		}

		private void decimalPlacesNumeric_ValueChanged(object sender, System.EventArgs e)
		{
			// Numeric, Currency and Scientific read this value in their FormatString, so the
			// sample is rebuilt from it.
			FormattingType formatType = formatTypeList.SelectedItem as FormattingType;

			if (formatType != null)
			{
				this.sampleLabel.Text = formatType.SampleString;

				this.Changed = true;
			}
		}
		#endregion

		#region Local Classes

		/// <summary>
		/// BindingTreeNode
		/// </summary>
		private class BindingTreeNode : TreeNode
		{
			/// <summary>
			/// Opaque binding object created by ElementBindingHelper; its details are read by
			/// property name through TypeDescriptor.
			/// </summary>
			private object m_binding = null;
			private FormatType m_format = FormatType.None;


			/// <summary>
			/// Constructor
			/// </summary>
			public BindingTreeNode(string name) : base(name)
			{
			}


			/// <summary>
			/// Binding
			/// </summary>
			public object Binding
			{
				get
				{
					return m_binding;
				}
				set
				{
					m_binding = value;

					// Index 0 is the unbound image and 1 the bound image, so the tree icon follows
					// whether a binding is pending.
					ImageIndex = m_binding == null ? 0 : 1;
					SelectedImageIndex = m_binding == null ? 0 : 1;
				}
			}

			/// <summary>
			/// BindingDataMember
			/// </summary>
			public string BindingDataMember
			{
				get
				{
					// Null when the binding exposes no DataMember property; AfterSelect calls this
					// only when Binding is set.
					PropertyDescriptor property = TypeDescriptor.GetProperties(this.Binding)["DataMember"];

					if (property != null)
					{
						return property.GetValue(this.Binding) as string;
					}

					return null;
				}
			}

			/// <summary>
			/// BindingFormatString
			/// </summary>
			public string BindingFormatString
			{
				get
				{
					// Feeds GetFormatTypeFromFormatString on load and the selected type's Format
					// on selection.
					PropertyDescriptor property = TypeDescriptor.GetProperties(this.Binding)["FormatString"];

					if (property != null)
					{
						return property.GetValue(this.Binding) as string;
					}

					return null;
				}
			}

			/// <summary>
			/// BindingDataSourceUpdateMode
			/// </summary>
			public DataSourceUpdateMode BindingDataSourceUpdateMode
			{
				get
				{
					PropertyDescriptor property = TypeDescriptor.GetProperties(this.Binding)["DataSourceUpdateMode"];

					if (property != null)
					{
						return (DataSourceUpdateMode)property.GetValue(this.Binding);
					}

					// Falls back to OnPropertyChanged when the binding has no such property.
					return DataSourceUpdateMode.OnPropertyChanged;
				}
			}

			/// <summary>
			/// BindingNullValue
			/// </summary>
			public object BindingNullValue
			{
				get
				{
					PropertyDescriptor property = TypeDescriptor.GetProperties(this.Binding)["NullValue"];

					if (property != null)
					{
						return property.GetValue(this.Binding);
					}

					// Null here leads AfterSelect to show an empty null value box.
					return null;
				}
			}

			/// <summary>
			/// FormatType
			/// </summary>
			public FormatType FormatType
			{
				get
				{
					return this.m_format;
				}
				set
				{
					this.m_format = value;
				}
			}

		}

		/// <summary>
		/// One value per FormattingType subclass; the value identifies which format entry to
		/// select.
		/// </summary>
		protected enum FormatType
		{
			None,
			Numeric,
			Currency,
			DateTime,
			Scientific,
			Custom
		}

		/// <summary>
		/// Each subclass is one entry in the format list: it builds a format string and a sample
		/// from the dialog's controls, loads a saved string back into them, and its flags pick
		/// which detail controls show.
		/// </summary>
		protected abstract class FormattingType
		{

			private BindingDialog m_owner;
			private FormatType m_formatType;
			private bool m_textBoxVisible;
			private bool m_decimalPlacesVisible;
			private bool m_listBoxVisible;

			public abstract string SampleString { get; }

			public abstract string OverviewString { get; }

			public abstract string FormatString { get; }

			public abstract void Format(string formatString);

			public FormattingType(BindingDialog owner, 
				                  FormatType formatType,
				                  bool textBoxVisible,
                                  bool decimalPlacesVisible,
                                  bool listBoxVisible)
			{
				// Owner gives subclasses access to the dialog's private controls.
				m_owner = owner;
				m_formatType = formatType;
				m_textBoxVisible = textBoxVisible;
				m_decimalPlacesVisible = decimalPlacesVisible;
				m_listBoxVisible = listBoxVisible;
			}

			public FormatType FormatType
			{
				get
				{
					return this.m_formatType;
				}
			}
			public bool TextBoxVisible
			{
				get
				{
					return this.m_textBoxVisible;
				}
			}
			public bool DecimalPlacesVisible
			{
				get
				{
					return this.m_decimalPlacesVisible;
				}
			}
			public bool ListBoxVisible
			{
				get
				{
					return this.m_listBoxVisible;
				}
			}

			public BindingDialog Owner
			{
				get
				{
					return this.m_owner;
				}
			}

			/// <summary>
			/// Tests run in a fixed order, with Custom as the catch-all, e.g. "N4" gives Numeric,
			/// "E7" gives Custom because only E0 to E6 are recognized, and null gives None.
			/// </summary>
			public static FormatType GetFormatTypeFromFormatString(String formatString)
			{
				if (NoneFormattingType.ParseStatic(formatString))
				{
					return FormatType.None;
				}
				else if (NumericFormatType.ParseStatic(formatString))
				{
					return FormatType.Numeric;
				}
				else if (CurrencyFormatType.ParseStatic(formatString))
				{
					return FormatType.Currency;
				}
				else if (DateTimeFormatType.ParseStatic(formatString))
				{
					return FormatType.DateTime;
				}
				else if (ScientificFormatType.ParseStatic(formatString))
				{
					return FormatType.Scientific;
				}
				else
				{
					return FormatType.Custom;
				}
			}
		}

		/// <summary>
		/// All three visibility flags are false, so only the overview, sample and null value show.
		/// </summary>
		protected class NoneFormattingType : FormattingType
		{
			public NoneFormattingType(BindingDialog owner)
				: base(owner, FormatType.None, false, false, false)
			{
			}

			public override string SampleString
			{
				get
				{
					// Fixed text, since no formatting is applied.
					return "-1234.5";
				}
			}

			public override string FormatString
			{
				get
				{
					// Empty, so UpdateBinding saves the binding with formatting turned off.
					return String.Empty;
				}
			}

			public override string OverviewString
			{
				get
				{
					return "Use no formatting to display the value from the source without adornment.";
				}
			}

			public override string ToString()
			{
				return "No Formatting";
			}

			/// <summary>
			/// No controls to load for this type.
			/// </summary>
			public override void Format(string formatString)
			{
			}

			public static bool ParseStatic(string formatString)
			{
				// Matches null or empty only, and GetFormatTypeFromFormatString tests it first.
				return String.IsNullOrEmpty(formatString);
			}
		}

		protected class NumericFormatType : FormattingType
		{
			/// <summary>
			/// Shows only the decimal places control.
			/// </summary>
			public NumericFormatType(BindingDialog owner)
				: base(owner, FormatType.Numeric, false, true, false)
			{
			}

			public override string SampleString
			{
				get
				{
					// With 2 decimal places the string is "N2", and in an en-US culture
					// -1234.56789 shows as "-1,234.57".
					return (-1234.56789).ToString(FormatString, CultureInfo.CurrentCulture);
				}
			}

			public override string FormatString
			{
				get
				{
					int decimalPlaces = (int)Owner.decimalPlacesNumeric.Value;

					// The NumericUpDown allows 0 to 6, so this range check normally passes.
					if (decimalPlaces >= 0 && decimalPlaces <= 6)
					{
						return String.Format("N{0}", decimalPlaces);
					}
					else
					{
						return String.Empty;
					}
				}
			}

			public override string OverviewString
			{
				get
				{
					return "Specify the format for numbers. Note that the Currency format type offers specialized formatting for monetary values.";
				}
			}

			public override string ToString()
			{
				return "Numeric";
			}

			public override void Format(string formatString)
			{
				// Defaults to 2 when the string has no "N" prefix; otherwise one character after
				// it is parsed, e.g. "N4" gives 4, and a non-digit gives 0 because TryParse zeroes
				// its out value on failure.
				decimal newValue = 2;

				if (formatString.StartsWith("N"))
				{
					decimal.TryParse(formatString.Substring(1,1), out newValue);
				}

				Owner.decimalPlacesNumeric.Value = newValue;
			}

			public static bool ParseStatic(string formatString)
			{
				if (String.IsNullOrEmpty(formatString))
				{
					return false;
				}

				// Exactly N0 through N6, case-sensitive; any other number string is classed later.
				if (formatString.Equals("N0"))
					return true;
				if (formatString.Equals("N1"))
					return true;
				if (formatString.Equals("N2"))
					return true;
				if (formatString.Equals("N3"))
					return true;
				if (formatString.Equals("N4"))
					return true;
				if (formatString.Equals("N5"))
					return true;
				if (formatString.Equals("N6"))
					return true;

				return false;
			}
		}

		protected class CurrencyFormatType : FormattingType
		{
			/// <summary>
			/// Shows only the decimal places control, like Numeric.
			/// </summary>
			public CurrencyFormatType(BindingDialog owner)
				: base(owner, FormatType.Currency, false, true, false)
			{
			}

			public override string SampleString
			{
				get
				{
					// Uses the "C" specifier, so the symbol and negative pattern follow the
					// current culture.
					return (-1234.56789).ToString(FormatString, CultureInfo.CurrentCulture);
				}
			}

			public override string FormatString
			{
				get
				{
					int decimalPlaces = (int)Owner.decimalPlacesNumeric.Value;

					if (decimalPlaces >= 0 && decimalPlaces <= 6)
					{
						// Same 0 to 6 range as Numeric, with the currency prefix "C".
						return String.Format("C{0}", decimalPlaces);
					}
					else
					{
						return String.Empty;
					}
				}
			}

			public override string OverviewString
			{
				get
				{
					return "Specify the format for monetary values.";
				}
			}

			public override string ToString()
			{
				return "Currency";
			}

			public override void Format(string formatString)
			{
				// Same parsing as Numeric with prefix "C", e.g. "C0" gives 0 decimal places.
				decimal newValue = 2;

				if (formatString.StartsWith("C"))
				{
					decimal.TryParse(formatString.Substring(1,1), out newValue);
				}

				Owner.decimalPlacesNumeric.Value = newValue;
			}

			public static bool ParseStatic(string formatString)
			{
				if (String.IsNullOrEmpty(formatString))
				{
					return false;
				}

				// Exactly C0 through C6.
				if (formatString.Equals("C0"))
					return true;
				if (formatString.Equals("C1"))
					return true;
				if (formatString.Equals("C2"))
					return true;
				if (formatString.Equals("C3"))
					return true;
				if (formatString.Equals("C4"))
					return true;
				if (formatString.Equals("C5"))
					return true;
				if (formatString.Equals("C6"))
					return true;

				return false;
			}
		}

		protected class DateTimeFormatType : FormattingType
		{
			/// <summary>
			/// Shows only the date pattern list.
			/// </summary>
			public DateTimeFormatType(BindingDialog owner)
				: base(owner, FormatType.DateTime, false, false, true)
			{
			}

			public override string SampleString
			{
				get
				{
					// Empty until a pattern is chosen.
					if (Owner.typeList.SelectedItem == null)
					{
						return String.Empty;
					}
					return DateTimeValue.ToString(FormatString, CultureInfo.CurrentCulture);
				}
			}

			public override string FormatString
			{
				get
				{
					DateTimeFormatItem item = Owner.typeList.SelectedItem as DateTimeFormatItem;

					// The chosen list entry's pattern is the saved format string.
					return item.FormatString;
				}
			}

			public override string OverviewString
			{
				get
				{
					return "Specify the format for date and time values.";
				}
			}

			public override string ToString()
			{
				return "Date Time";
			}

			public override void Format(string formatString)
			{
				// Indexes follow the typeList order built in LoadFormatGroup; an unknown string
				// leaves -1, which clears the selection.
				int index = -1;

				if (formatString.Equals("d"))
				{
					index = 0;
				}
				else if (formatString.Equals("D"))
				{
					index = 1;
				}
				else if (formatString.Equals("f"))
				{
					index = 2;
				}
				else if (formatString.Equals("F"))
				{
					index = 3;
				}
				else if (formatString.Equals("g"))
				{
					index = 4;
				}
				else if (formatString.Equals("G"))
				{
					index = 5;
				}
				else if (formatString.Equals("t"))
				{
					index = 6;
				}
				else if (formatString.Equals("T"))
				{
					index = 7;
				}
				else if (formatString.Equals("M"))
				{
					index = 8;
				}

				Owner.typeList.SelectedIndex = index;
			}

			public static bool ParseStatic(string formatString)
			{
				if (String.IsNullOrEmpty(formatString))
				{
					return false;
				}

				// Recognizes the same nine single-letter standard patterns offered in typeList,
				// case-sensitive.
				if (formatString.Equals("d"))
					return true;
				if (formatString.Equals("D"))
					return true;
				if (formatString.Equals("f"))
					return true;
				if (formatString.Equals("F"))
					return true;
				if (formatString.Equals("g"))
					return true;
				if (formatString.Equals("G"))
					return true;
				if (formatString.Equals("t"))
					return true;
				if (formatString.Equals("T"))
					return true;
				if (formatString.Equals("M"))
					return true;

				return false;
			}
		}

		protected class ScientificFormatType : FormattingType
		{
			/// <summary>
			/// Shows only the decimal places control.
			/// </summary>
			public ScientificFormatType(BindingDialog owner)
				: base(owner, FormatType.Scientific, false, true, false)
			{
			}

			public override string SampleString
			{
				get
				{
					// With 2 decimal places the string is "E2", and -1234.56789 shows as
					// "-1.23E+003" in an en-US culture.
					return (-1234.56789).ToString(FormatString, CultureInfo.CurrentCulture);
				}
			}

			public override string FormatString
			{
				get
				{
					int decimalPlaces = (int)Owner.decimalPlacesNumeric.Value;

					if (decimalPlaces >= 0 && decimalPlaces <= 6)
					{
						// Same 0 to 6 range, with the exponent prefix "E".
						return String.Format("E{0}", decimalPlaces);
					}
					else
					{
						return String.Empty;
					}
				}
			}

			public override string OverviewString
			{
				get
				{
					return "Specify the format for values that use scientific notation.";
				}
			}

			public override string ToString()
			{
				return "Scientific";
			}

			public override void Format(string formatString)
			{
				// Same parsing as Numeric with prefix "E", e.g. "E5" gives 5.
				decimal newValue = 2;

				if (formatString.StartsWith("E"))
				{
					decimal.TryParse(formatString.Substring(1,1), out newValue);
				}

				Owner.decimalPlacesNumeric.Value = newValue;
			}

			public static bool ParseStatic(string formatString)
			{
				if (String.IsNullOrEmpty(formatString))
				{
					return false;
				}

				// Exactly E0 through E6.
				if (formatString.Equals("E0"))
					return true;
				if (formatString.Equals("E1"))
					return true;
				if (formatString.Equals("E2"))
					return true;
				if (formatString.Equals("E3"))
					return true;
				if (formatString.Equals("E4"))
					return true;
				if (formatString.Equals("E5"))
					return true;
				if (formatString.Equals("E6"))
					return true;

				return false;
			}
		}

		protected class CustomFormatType : FormattingType
		{
			/// <summary>
			/// Shows only the custom format text box.
			/// </summary>
			public CustomFormatType(BindingDialog owner)
				: base(owner, FormatType.Custom, true, false, false)
			{
			}

			public override string SampleString
			{
				get
				{
					// Blank text gives an empty sample; otherwise the string is tried as a date
					// pattern, then on a double, an int and a date, falling back to "Invalid
					// format".
					string format = FormatString;
					if (String.IsNullOrEmpty(format))
					{
						return String.Empty;
					}

					string resultString = String.Empty;

					// Trying the standard date patterns first makes "F" or "G" show a date rather
					// than the fixed-point or general number those letters also produce.
					if (DateTimeFormatType.ParseStatic(format))
					{
						resultString = DateTimeValue.ToString(format, CultureInfo.CurrentCulture);
					}

					if (String.IsNullOrEmpty(resultString))
					{
						try
						{
							// Numeric patterns such as "0.0" land here, e.g. "0.0" gives
							// "-1234.6".
							resultString = (-1234.5678).ToString(format, CultureInfo.CurrentCulture);
						}
						catch (FormatException)
						{
							resultString = String.Empty;
						}
					}

					if (String.IsNullOrEmpty(resultString))
					{
						try
						{
							// Integer-only specifiers such as "D6" throw on a double, so they are
							// tried on an int, e.g. "D6" gives "-001234".
							resultString = ((int)(-1234)).ToString(format, CultureInfo.CurrentCulture);
						}
						catch (FormatException)
						{
							resultString = String.Empty;
						}
					}

					if (String.IsNullOrEmpty(resultString))
					{
						try
						{
							// Custom date patterns such as "yyyy-MM-dd" reach here when the
							// numeric tries gave nothing.
							resultString = DateTimeValue.ToString(format, CultureInfo.CurrentCulture);
						}
						catch (FormatException)
						{
							resultString = String.Empty;
						}
					}

					if (String.IsNullOrEmpty(resultString))
					{
						// Shown when no attempt produced any text.
						resultString = "Invalid format";
					}

					return resultString;
				}
			}

			public override string FormatString
			{
				get
				{
					// Raw, untrimmed text; empty text turns formatting off when the binding is
					// saved.
					return Owner.customFormatTextBox.Text;
				}
			}
			public override string OverviewString
			{
				get
				{
					return "Type a custom format string. A custom string may require extra handling unless " +
						   "it is a read-only value.";
				}
			}

			public override string ToString()
			{
				return "Custom";
			}

			public override void Format(string formatString)
			{
				// Loads the saved string as-is for editing.
				Owner.customFormatTextBox.Text = formatString;
			}

			public static bool ParseStatic(string formatString)
			{
				// Any non-empty string qualifies.
				return !String.IsNullOrEmpty(formatString);
			}
		}

		/// <summary>
		/// Entry in the date pattern list that displays the shared timestamp in its pattern while
		/// keeping the pattern itself as the value saved.
		/// </summary>
		protected class DateTimeFormatItem
		{
			private DateTime m_value;
			private string m_formatString;

			public DateTimeFormatItem(DateTime value, string formatString)
			{
				m_value = value;
				m_formatString = formatString;
			}

			public string FormatString
			{
				get
				{
					return m_formatString;
				}
			}

			public override string ToString()
			{
				// The list shows the formatted date, e.g. "d" shows the short date of
				// DateTimeValue.
				return m_value.ToString(FormatString, CultureInfo.CurrentCulture);
			}
		}

		#endregion


		#region Windows Form Designer generated code

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Managed components are released only on an explicit dispose, not from a finalizer.
			if (disposing)
			{
				if (this.components != null) 
				{
					this.components.Dispose();
				}
			}

			base.Dispose( disposing );
		}

		/// <summary>
		/// Initialize the component.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Windows.Forms.TreeNode treeNode1 = new System.Windows.Forms.TreeNode("Common", 1, 1);
			System.Windows.Forms.TreeNode treeNode2 = new System.Windows.Forms.TreeNode("All", 1, 1);
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BindingDialog));
			this.bindingLabel = new System.Windows.Forms.Label();
			this.infoLabel = new System.Windows.Forms.Label();
			this.propertyLabel = new System.Windows.Forms.Label();
			this.updateModeLabel = new System.Windows.Forms.Label();
			this.propertiesTreeView = new System.Windows.Forms.TreeView();
			this.propertiesImageList = new System.Windows.Forms.ImageList(this.components);
			this.bindingComboBox = new System.Windows.Forms.ComboBox();
			this.updateModeComboBox = new System.Windows.Forms.ComboBox();
			this.formatGroupBox = new System.Windows.Forms.GroupBox();
			this.typeList = new System.Windows.Forms.ListBox();
			this.typeLabel = new System.Windows.Forms.Label();
			this.customFormatTextBox = new System.Windows.Forms.TextBox();
			this.customFormatLabel = new System.Windows.Forms.Label();
			this.decimalPlacesNumeric = new System.Windows.Forms.NumericUpDown();
			this.nullValueTextBox = new System.Windows.Forms.TextBox();
			this.decimalPlacesLabel = new System.Windows.Forms.Label();
			this.nullValueLabel = new System.Windows.Forms.Label();
			this.sampleGroupBox = new System.Windows.Forms.GroupBox();
			this.sampleLabel = new System.Windows.Forms.Label();
			this.formatTypeList = new System.Windows.Forms.ListBox();
			this.formatTypeLabel = new System.Windows.Forms.Label();
			this.formatOverviewLabel = new System.Windows.Forms.Label();
			this.cancelButton = new System.Windows.Forms.Button();
			this.okButton = new System.Windows.Forms.Button();
			this.formatGroupBox.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.decimalPlacesNumeric)).BeginInit();
			this.sampleGroupBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// bindingLabel
			// 
			this.bindingLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.bindingLabel.AutoSize = true;
			this.bindingLabel.Location = new System.Drawing.Point(189, 40);
			this.bindingLabel.Name = "bindingLabel";
			this.bindingLabel.Size = new System.Drawing.Size(45, 13);
			this.bindingLabel.TabIndex = 8;
			this.bindingLabel.Text = "&Binding:";
			// 
			// infoLabel
			// 
			this.infoLabel.AutoSize = true;
			this.infoLabel.Location = new System.Drawing.Point(13, 13);
			this.infoLabel.Name = "infoLabel";
			this.infoLabel.Size = new System.Drawing.Size(323, 13);
			this.infoLabel.TabIndex = 6;
			this.infoLabel.Text = "Bind the properties of an element to a source, and format the result.";
			// 
			// propertyLabel
			// 
			this.propertyLabel.AutoSize = true;
			this.propertyLabel.Location = new System.Drawing.Point(13, 40);
			this.propertyLabel.Name = "propertyLabel";
			this.propertyLabel.Size = new System.Drawing.Size(49, 13);
			this.propertyLabel.TabIndex = 7;
			this.propertyLabel.Text = "&Property:";
			// 
			// updateModeLabel
			// 
			this.updateModeLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.updateModeLabel.AutoSize = true;
			this.updateModeLabel.Location = new System.Drawing.Point(407, 40);
			this.updateModeLabel.Name = "updateModeLabel";
			this.updateModeLabel.Size = new System.Drawing.Size(138, 13);
			this.updateModeLabel.TabIndex = 9;
			this.updateModeLabel.Text = "&Data Source Update Mode:";
			// 
			// propertiesTreeView
			// 
			this.propertiesTreeView.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.propertiesTreeView.HideSelection = false;
			this.propertiesTreeView.ImageIndex = 0;
			this.propertiesTreeView.ImageList = this.propertiesImageList;
			this.propertiesTreeView.Location = new System.Drawing.Point(16, 57);
			this.propertiesTreeView.Name = "propertiesTreeView";
			treeNode1.ImageIndex = 1;
			treeNode1.Name = "NodeCommon";
			treeNode1.SelectedImageIndex = 1;
			treeNode1.Text = "Common";
			treeNode2.ImageIndex = 1;
			treeNode2.Name = "NodeAll";
			treeNode2.SelectedImageIndex = 1;
			treeNode2.Text = "All";
			this.propertiesTreeView.Nodes.AddRange(new System.Windows.Forms.TreeNode[] {
            treeNode1,
            treeNode2});
			this.propertiesTreeView.SelectedImageIndex = 0;
			this.propertiesTreeView.Size = new System.Drawing.Size(170, 343);
			this.propertiesTreeView.TabIndex = 0;
			this.propertiesTreeView.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.propertiesTreeView_AfterSelect);
			this.propertiesTreeView.BeforeSelect += new System.Windows.Forms.TreeViewCancelEventHandler(this.propertiesTreeView_BeforeSelect);
			// 
			// propertiesImageList
			// 
			this.propertiesImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("propertiesImageList.ImageStream")));
			this.propertiesImageList.TransparentColor = System.Drawing.Color.Red;
			this.propertiesImageList.Images.SetKeyName(0, "BindingDialog.Unbound.bmp");
			this.propertiesImageList.Images.SetKeyName(1, "BindingDialog.Bound.bmp");
			// 
			// bindingComboBox
			// 
			this.bindingComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.bindingComboBox.Location = new System.Drawing.Point(192, 57);
			this.bindingComboBox.Name = "bindingComboBox";
			this.bindingComboBox.Size = new System.Drawing.Size(212, 21);
			this.bindingComboBox.TabIndex = 1;
			this.bindingComboBox.SelectedIndexChanged += new System.EventHandler(this.bindingComboBox_SelectedIndexChanged);
			this.bindingComboBox.TextChanged += new System.EventHandler(this.bindingComboBox_TextChanged);
			// 
			// updateModeComboBox
			// 
			this.updateModeComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.updateModeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.updateModeComboBox.FormattingEnabled = true;
			this.updateModeComboBox.Location = new System.Drawing.Point(410, 57);
			this.updateModeComboBox.Name = "updateModeComboBox";
			this.updateModeComboBox.Size = new System.Drawing.Size(162, 21);
			this.updateModeComboBox.TabIndex = 2;
			this.updateModeComboBox.SelectedIndexChanged += new System.EventHandler(this.updateModeComboBox_SelectedIndexChanged);
			// 
			// formatGroupBox
			// 
			this.formatGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.formatGroupBox.Controls.Add(this.typeList);
			this.formatGroupBox.Controls.Add(this.typeLabel);
			this.formatGroupBox.Controls.Add(this.customFormatTextBox);
			this.formatGroupBox.Controls.Add(this.customFormatLabel);
			this.formatGroupBox.Controls.Add(this.decimalPlacesNumeric);
			this.formatGroupBox.Controls.Add(this.nullValueTextBox);
			this.formatGroupBox.Controls.Add(this.decimalPlacesLabel);
			this.formatGroupBox.Controls.Add(this.nullValueLabel);
			this.formatGroupBox.Controls.Add(this.sampleGroupBox);
			this.formatGroupBox.Controls.Add(this.formatTypeList);
			this.formatGroupBox.Controls.Add(this.formatTypeLabel);
			this.formatGroupBox.Controls.Add(this.formatOverviewLabel);
			this.formatGroupBox.Location = new System.Drawing.Point(192, 85);
			this.formatGroupBox.Name = "formatGroupBox";
			this.formatGroupBox.Size = new System.Drawing.Size(380, 295);
			this.formatGroupBox.TabIndex = 3;
			this.formatGroupBox.TabStop = false;
			this.formatGroupBox.Text = "Format";
			// 
			// typeList
			// 
			this.typeList.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.typeList.FormattingEnabled = true;
			this.typeList.Location = new System.Drawing.Point(138, 194);
			this.typeList.Name = "typeList";
			this.typeList.Size = new System.Drawing.Size(236, 95);
			this.typeList.TabIndex = 4;
			this.typeList.SelectedIndexChanged += new System.EventHandler(this.typeList_SelectedIndexChanged);
			// 
			// typeLabel
			// 
			this.typeLabel.AutoSize = true;
			this.typeLabel.Location = new System.Drawing.Point(135, 177);
			this.typeLabel.Name = "typeLabel";
			this.typeLabel.Size = new System.Drawing.Size(34, 13);
			this.typeLabel.TabIndex = 11;
			this.typeLabel.Text = "&Type:";
			// 
			// customFormatTextBox
			// 
			this.customFormatTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.customFormatTextBox.Location = new System.Drawing.Point(234, 177);
			this.customFormatTextBox.Name = "customFormatTextBox";
			this.customFormatTextBox.Size = new System.Drawing.Size(140, 20);
			this.customFormatTextBox.TabIndex = 2;
			this.customFormatTextBox.TextChanged += new System.EventHandler(this.customFormatTextBox_TextChanged);
			// 
			// customFormatLabel
			// 
			this.customFormatLabel.AutoSize = true;
			this.customFormatLabel.Location = new System.Drawing.Point(135, 177);
			this.customFormatLabel.Name = "customFormatLabel";
			this.customFormatLabel.Size = new System.Drawing.Size(77, 13);
			this.customFormatLabel.TabIndex = 9;
			this.customFormatLabel.Text = "Custo&m format:";
			// 
			// decimalPlacesNumeric
			// 
			this.decimalPlacesNumeric.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.decimalPlacesNumeric.Location = new System.Drawing.Point(234, 177);
			this.decimalPlacesNumeric.Maximum = new decimal(new int[] {
            6,
            0,
            0,
            0});
			this.decimalPlacesNumeric.Name = "decimalPlacesNumeric";
			this.decimalPlacesNumeric.Size = new System.Drawing.Size(140, 20);
			this.decimalPlacesNumeric.TabIndex = 3;
			this.decimalPlacesNumeric.ValueChanged += new System.EventHandler(this.decimalPlacesNumeric_ValueChanged);
			// 
			// nullValueTextBox
			// 
			this.nullValueTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.nullValueTextBox.Location = new System.Drawing.Point(234, 153);
			this.nullValueTextBox.Name = "nullValueTextBox";
			this.nullValueTextBox.Size = new System.Drawing.Size(140, 20);
			this.nullValueTextBox.TabIndex = 1;
			this.nullValueTextBox.TextChanged += new System.EventHandler(this.nullValueTextBox_TextChanged);
			// 
			// decimalPlacesLabel
			// 
			this.decimalPlacesLabel.AutoSize = true;
			this.decimalPlacesLabel.Location = new System.Drawing.Point(135, 177);
			this.decimalPlacesLabel.Name = "decimalPlacesLabel";
			this.decimalPlacesLabel.Size = new System.Drawing.Size(82, 13);
			this.decimalPlacesLabel.TabIndex = 10;
			this.decimalPlacesLabel.Text = "&Decimal places:";
			// 
			// nullValueLabel
			// 
			this.nullValueLabel.AutoSize = true;
			this.nullValueLabel.Location = new System.Drawing.Point(135, 153);
			this.nullValueLabel.Name = "nullValueLabel";
			this.nullValueLabel.Size = new System.Drawing.Size(57, 13);
			this.nullValueLabel.TabIndex = 8;
			this.nullValueLabel.Text = "&Null value:";
			// 
			// sampleGroupBox
			// 
			this.sampleGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.sampleGroupBox.Controls.Add(this.sampleLabel);
			this.sampleGroupBox.Location = new System.Drawing.Point(135, 91);
			this.sampleGroupBox.Name = "sampleGroupBox";
			this.sampleGroupBox.Size = new System.Drawing.Size(239, 55);
			this.sampleGroupBox.TabIndex = 7;
			this.sampleGroupBox.TabStop = false;
			this.sampleGroupBox.Text = "Sample";
			// 
			// sampleLabel
			// 
			this.sampleLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.sampleLabel.Location = new System.Drawing.Point(7, 20);
			this.sampleLabel.Name = "sampleLabel";
			this.sampleLabel.Size = new System.Drawing.Size(226, 30);
			this.sampleLabel.TabIndex = 0;
			this.sampleLabel.Text = "sampleLabel\r\n";
			// 
			// formatTypeList
			// 
			this.formatTypeList.FormattingEnabled = true;
			this.formatTypeList.Location = new System.Drawing.Point(9, 91);
			this.formatTypeList.Name = "formatTypeList";
			this.formatTypeList.Size = new System.Drawing.Size(120, 199);
			this.formatTypeList.TabIndex = 0;
			this.formatTypeList.SelectedIndexChanged += new System.EventHandler(this.formatTypeList_SelectedIndexChanged);
			// 
			// formatTypeLabel
			// 
			this.formatTypeLabel.AutoSize = true;
			this.formatTypeLabel.Location = new System.Drawing.Point(9, 74);
			this.formatTypeLabel.Name = "formatTypeLabel";
			this.formatTypeLabel.Size = new System.Drawing.Size(65, 13);
			this.formatTypeLabel.TabIndex = 6;
			this.formatTypeLabel.Text = "&Format type:";
			// 
			// formatOverviewLabel
			// 
			this.formatOverviewLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.formatOverviewLabel.Location = new System.Drawing.Point(6, 20);
			this.formatOverviewLabel.Name = "formatOverviewLabel";
			this.formatOverviewLabel.Size = new System.Drawing.Size(374, 50);
			this.formatOverviewLabel.TabIndex = 5;
			this.formatOverviewLabel.Text = "formatOverviewLabel";
			// 
			// cancelButton
			// 
			this.cancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cancelButton.Location = new System.Drawing.Point(497, 386);
			this.cancelButton.Name = "cancelButton";
			this.cancelButton.Size = new System.Drawing.Size(75, 23);
			this.cancelButton.TabIndex = 5;
			this.cancelButton.Text = "Cancel";
			this.cancelButton.UseVisualStyleBackColor = true;
			this.cancelButton.Click += new System.EventHandler(this.cancelButton_Click);
			// 
			// okButton
			// 
			this.okButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.okButton.Location = new System.Drawing.Point(410, 386);
			this.okButton.Name = "okButton";
			this.okButton.Size = new System.Drawing.Size(75, 23);
			this.okButton.TabIndex = 4;
			this.okButton.Text = "OK";
			this.okButton.UseVisualStyleBackColor = true;
			this.okButton.Click += new System.EventHandler(this.okButton_Click);
			// 
			// BindingDialog
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.cancelButton;
			this.ClientSize = new System.Drawing.Size(584, 412);
			this.Controls.Add(this.okButton);
			this.Controls.Add(this.cancelButton);
			this.Controls.Add(this.formatGroupBox);
			this.Controls.Add(this.updateModeComboBox);
			this.Controls.Add(this.bindingComboBox);
			this.Controls.Add(this.propertiesTreeView);
			this.Controls.Add(this.updateModeLabel);
			this.Controls.Add(this.propertyLabel);
			this.Controls.Add(this.infoLabel);
			this.Controls.Add(this.bindingLabel);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(600, 450);
			this.Name = "BindingDialog";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Formatting and Advanced Binding";
			this.Load += new System.EventHandler(this.BindingDialog_Load);
			this.formatGroupBox.ResumeLayout(false);
			this.formatGroupBox.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.decimalPlacesNumeric)).EndInit();
			this.sampleGroupBox.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

	}
}
