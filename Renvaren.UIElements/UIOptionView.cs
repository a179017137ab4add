using System.Windows.Forms;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.ComponentModel.Design;
using static Renvaren.UIElements.Internals.DrawObjects;
using Renvaren.UIElements.Effects;
using Renvaren.Drawing;
using Renvaren.UIElements.Controls;
using Renvaren.UIElements.Design;

namespace Renvaren.UIElements
{
    /// <summary>
    /// Represents control that displays options in form of select buttons.
    /// </summary>
    /// <remarks>
    /// UIOptionView control is designed to work with <see cref="UIStateButton"/>. The control can display
    /// several pages that user can navigate among. The sample below shows how to set up the UIOptionView
    /// to display two pages. The first one shows UIRadioButton options. The second page is displayed when
    /// user selects the page option from the first page. The second page is shows UICheckBoxes.
    ///	<code>
    ///	UIRadioButton r1 = new UIRadioButton();
    ///	r1.Text = &quot;Option 1&quot;;
    ///		
    ///	UIRadioButton r2 = new UIRadioButton();
    ///	r2.Text = &quot;Option 2&quot;;
    ///
    ///	UIOptionPage page = new UIOptionPage();
    ///	page.Text = &quot;Page Option 1&quot;;
    ///	UIOptionItem item = page.Sections.Add();
    ///	item.RightControl = r1;
    ///	item.OptionLabelType = UIOptionLabelType.OnlyText;
    ///
    ///	item = item.Page.Sections.Add();
    ///	item.RightControl = r2;
    ///	uioptionView1.Sections.Add(page);
    ///
    ///	UIRadioButton r3 = new UIRadioButton();
    ///	r3.Text = &quot;Option 3&quot;;
    ///	UIRadioButton r4 = new UIRadioButton();
    ///	r4.Text = &quot;Option 4&quot;;
    ///	UIOptionPage page2 = new UIOptionPage();
    ///	page2.Text = &quot;Page Option 2&quot;;
    ///	UIOptionItem item2 = page2.Sections.Add();
    ///	item2.RightControl = r3;
    ///	item2.OptionLabelType = UIOptionLabelType.TextAndSubtitle;
    ///	item2 = item2.Page.Sections.Add();
    ///	item2.RightControl = r4;
    ///	item2.OptionLabelType = UIOptionLabelType.TextAndSubtitle;
    ///
    ///	uioptionView1.Sections.Add(page2);
    ///	</code>
    /// </remarks>
    [
    DefaultEvent("ButtonStateChanged"),
    Designer(typeof(Renvaren.UIElements.Design.UIOptionViewDesigner), typeof(IDesigner))
    ]
    public class UIOptionView : UIScrollView
    {
        private UILabel m_header;
        private UIOptionRow m_rowTmp;
        private UIOptionRow m_selectedRowTmp;
        private FormLocationType m_formAreaType = FormLocationType.FitFormToAvailableArea;
        private OptionLabelType m_optionRowType = OptionLabelType.OnlyText;

        private int m_headerHeight;
        private int m_iconWidth;
        internal int m_rowWidth;
        private int m_animationDelay = 300;
        private int m_rowHeight = 37;
        private int m_iconAreaOffset = 37;

        private OptionLabel m_selectedItem; // selected item title (button + text)
        private UIBaseForm m_externForm;	// reference to external form 
        private UIElement m_selectedElement;

        private InternalOptionItemFlags m_optionTableFlags;
        private OptionBasePage m_currentPage;
        private OptionBasePage m_homePage;
        private OptionSectionCollection m_sections;

        /// <summary>
        /// Initializes a new instance of the UIOptionView class.
        /// </summary>
        public UIOptionView()
        {
            m_optionTableFlags = InternalOptionItemFlags.ShowIcon | InternalOptionItemFlags.ShowHeader;
        }

        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="UIOptionView"/> and its child templates and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // Only a disposing call releases the sections; the collection reference is dropped in
            // either case.
            if (disposing && m_sections != null)
            {
                // Sections are disposed from the last one to the first.
                for (int i = m_sections.Count - 1; i >= 0; --i)
                {
                    m_sections[i].Dispose();
                }
                m_sections.Clear();
            }
            m_sections = null;
            base.Dispose(disposing);
        }

        #region template properties

        /// <summary>
        /// Gets or sets the label template used to draw section headers.
        /// </summary>
        [Category("Templates"), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UILabel HeaderTemplate
        {
            get
            {
                // The template is created lazily through the setter so it is registered with this
                // view at once.
                if (m_header == null)
                {
                    HeaderTemplate = new UILabel() { Padding = new Thickness(0, 5, 0, 0), Font = new Font("Tahoma", 9f, FontStyle.Regular) };
                }
                return m_header;
            }
            set
            {
                if (m_header != value)
                {
                    m_header = value;
                    // Registering as template ties the label to this view before any layout uses
                    // it.
                    m_header.RegisterAsTemplate(this);
                    // While a layout pass or scaling has LayoutUpdated set, a template change
                    // starts no nested relayout.
                    if (!HasFlags(ElementInternalFlags.LayoutUpdated))
                    {
                        UpdateLayout();
                    }
                }
            }
        }
        /// <summary>
        /// Gets or sets the font of the section header label.
        /// </summary>
        [Description("The font used to display section header.")]
        [AmbientValue(null)]
        [Category("Appearance - Section")]
        [Localizable(true)]
        public Font HeaderFont
        {
            get { return HeaderTemplate.Font; }
            set { HeaderTemplate.Font = value; UpdateLayout(); }
        }
        /// <summary>
        /// Determines whether the <see cref="HeaderFont"/> property should be serialized by the Forms Designer.
        /// </summary>
        /// <returns> true, if the property value has changed and should be persisted, otherwise false.</returns>
        protected virtual bool ShouldSerializeHeaderFont()
        {
            return HeaderTemplate.m_baseAppearance.NormalStyle.Text.Font != null;
        }
        /// <summary>
        /// Resets the <see cref="HeaderFont"/> property to its default value.
        /// </summary>
        public virtual void ResetHeaderFont()
        {
            HeaderTemplate.ResetFont();
            UpdateLayout();
        }
        /// <summary>
        /// Gets or sets the foreground color of the section header label.
        /// </summary>
        [Category("Appearance - Section")]
        [AmbientValue(typeof(System.Drawing.Color), "Empty")]
        [Description("The color used to display section header.")]
        public Color HeaderForeColor
        {
            get { return HeaderTemplate.ForeColor; }
            set { HeaderTemplate.ForeColor = value; Invalidate(); }
        }
        /// <summary>
        /// Determines whether the <see cref="HeaderForeColor"/> property should be serialized by the Forms Designer.
        /// </summary>
        /// <returns> true, if the property value has changed and should be persisted, otherwise false.</returns>
        protected virtual bool ShouldSerializeHeaderColor()
        {
            return !HeaderTemplate.m_baseAppearance.NormalStyle.Text.TransparentForeColor;
        }
        /// <summary>
        /// Resets the <see cref="HeaderForeColor"/> property to its default value.
        /// </summary>
        public virtual void ResetHeaderColor()
        {
            HeaderTemplate.ResetForeColor();
            Invalidate();
        }

        /// <summary>
        /// Gets or sets the row template used to draw option rows.
        /// </summary>
        [Browsable(false), Category("Templates"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UIOptionRow RowTemplate
        {
            get
            {
                if (m_rowTmp == null)
                {
                    // Goes through the setter so the new row is registered as a template of this
                    // view.
                    RowTemplate = new UIOptionRow();
                }
                return m_rowTmp;
            }
            set
            {
                if (m_rowTmp != value)
                {
                    m_rowTmp = value;
                    m_rowTmp.RegisterAsTemplate(this);
                    if (!HasFlags(ElementInternalFlags.LayoutUpdated))
                    {
                        UpdateLayout();
                    }
                }
            }
        }
        /// <summary>
        /// Gets or sets the row template used to draw the selected option row.
        /// </summary>
        [Category("Templates"), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UIOptionRow SelectedRowTemplate
        {
            get
            {
                if (m_selectedRowTmp == null)
                {
                    // Goes through the setter so the new row is registered as a template of this
                    // view.
                    SelectedRowTemplate = new UIOptionRow();
                }
                return m_selectedRowTmp;
            }
            set
            {
                if (m_selectedRowTmp != value)
                {
                    m_selectedRowTmp = value;
                    m_selectedRowTmp.RegisterAsTemplate(this);
                    if (!HasFlags(ElementInternalFlags.LayoutUpdated))
                    {
                        UpdateLayout();
                    }
                }
            }
        }
        /// <summary>
        /// Gets or sets the foreground color of the section selected row title.
        /// </summary>
        [AmbientValue(typeof(System.Drawing.Color), "Empty")]
        [Description("The color used to display row title when the row is selected.")]
        [Category("Appearance - Section")]
        public Color SelectedForeColor
        {
            get { return SelectedRowTemplate.ForeColor; }
            set { SelectedRowTemplate.ForeColor = value; Invalidate(); }
        }
        /// <summary>
        /// Determines whether the <see cref="SelectedForeColor"/> property should be serialized by the Forms Designer.
        /// </summary>
        /// <returns> true, if the property value has changed and should be persisted, otherwise false.</returns>
        protected virtual bool ShouldSerializeSelectedForeColor()
        {
            return !SelectedRowTemplate.m_baseAppearance.NormalStyle.Text.TransparentForeColor;
        }
        /// <summary>
        /// Resets the <see cref="SelectedForeColor"/> property to its default value.
        /// </summary>
        public virtual void ResetSelectedForeColor()
        {
            SelectedRowTemplate.ResetForeColor();
            Invalidate();
        }
        /// <summary>
        /// Gets or sets the font of the section row label (right).
        /// </summary>
        [Category("Appearance - Section")]
        [AmbientValue(null)]
        [Localizable(true)]
        [Description("The font used to display row description.")]
        public Font LabelFont
        {
            get { return RowTemplate.LabelFont; }
            // The label font goes to both the normal and the selected row template so a row does
            // not change text metrics when it is selected.
            set { RowTemplate.LabelFont = value; SelectedRowTemplate.LabelFont = value; UpdateLayout(); }
        }
        /// <summary>
        /// Determines whether the <see cref="LabelFont"/> property should be serialized by the Forms Designer.
        /// </summary>
        /// <returns> true, if the property value has changed and should be persisted, otherwise false.</returns>
        protected virtual bool ShouldSerializeLabelFont()
        {
            return RowTemplate.ShouldSerializeLabelFont();
        }
        /// <summary>
        /// Resets the <see cref="LabelFont"/> property to its default value.
        /// </summary>
        public virtual void ResetLabelFont()
        {
            RowTemplate.ResetLabelFont();
            SelectedRowTemplate.ResetLabelFont();
            UpdateLayout();
        }
        /// <summary>
        /// Gets or sets the foreground color of the row label (right).
        /// </summary>
        [Category("Appearance - Section")]
        [AmbientValue(typeof(System.Drawing.Color), "Empty")]
        [Description("The color used to display row description.")]
        public Color LabelForeColor
        {
            get { return RowTemplate.LabelForeColor; }
            // Only the unselected row template gets this colour; SelectedLabelForeColor covers the
            // selected row.
            set { RowTemplate.LabelForeColor = value;Invalidate();}
        }
        /// <summary>
        /// Determines whether the <see cref="LabelForeColor"/> property should be serialized by the Forms Designer.
        /// </summary>
        /// <returns> true, if the property value has changed and should be persisted, otherwise false.</returns>
        protected virtual bool ShouldSerializeLabelForeColor()
        {
            return RowTemplate.ShouldSerializeLabelForeColor();
        }
        /// <summary>
        /// Resets the <see cref="LabelForeColor"/> property to its default value.
        /// </summary>
        public virtual void ResetLabelForeColor()
        {
            RowTemplate.ResetLabelForeColor();
            Invalidate();
        }
        /// <summary>
        /// Gets or sets the foreground color of the selected row label (right).
        /// </summary>
        [Description("The color used to display row description when the row is selected.")]
        [AmbientValue(typeof(System.Drawing.Color), "Empty")]
        [Category("Appearance - Section")]
        public Color SelectedLabelForeColor
        {
            get { return SelectedRowTemplate.LabelForeColor; }
            set { SelectedRowTemplate.LabelForeColor = value; Invalidate(); }
        }
        /// <summary>
        /// Determines whether the <see cref="SelectedLabelForeColor"/> property should be serialized by the Forms Designer.
        /// </summary>
        /// <returns> true, if the property value has changed and should be persisted, otherwise false.</returns>
        protected virtual bool ShouldSerializeSelectedLabelForeColor()
        {
            return SelectedRowTemplate.ShouldSerializeLabelForeColor();
        }
        /// <summary>
        /// Resets the <see cref="SelectedLabelForeColor"/> property to its default value.
        /// </summary>
        public virtual void ResetSelectedLabelForeColor()
        {
            SelectedRowTemplate.ResetLabelForeColor();
        }
        #endregion

        #region appearance

        /// <summary>
        /// Gets or sets place where option view displays form.
        /// </summary>
        /// <remarks>
        /// If the form location is FitFormToAvailableArea, then form is displayed 
        /// inside the UIOptionView area. If the from location is FitFormToParentsArea,
        /// then form is displayed in the parent's area. If the option view has more
        /// that two pages, no change is made even if the form is FitFormToParentsArea
        /// </remarks>
        [Category("Behavior")]
        public FormLocationType FormLocationType
        {
            get { return m_formAreaType; }
            set { m_formAreaType = value; }
        }

        /// <summary>
        /// Gets or sets border thickness for section header and selected options.
        /// </summary>
        [Category("Appearance - Section")]
        public int SectionBorderThickness
        {
            get { return RowTemplate.BorderThickness; }
            set
            {
                if (RowTemplate.BorderThickness != value)
                {
                    RowTemplate.BorderThickness = value;
                    Invalidate();
                }
            }
        }
        /// <summary>
        /// Gets or sets border color for section header and selected options.
        /// </summary>
        [Category("Appearance - Section")]
        public Color SectionBorderColor
        {
            get { return RowTemplate.BorderColor; }
            set
            {
                // An empty colour is stored as Transparent.
                if (value.IsEmpty)
                {
                    value = Color.Transparent;
                }
                if (RowTemplate.BorderColor != value)
                {
                    RowTemplate.BorderColor = value;
                    Invalidate();
                }
            }
        }
        /// <summary>
        /// Gets or sets the background color of the odd rows.
        /// </summary>
        [Category("Appearance - Section")]
        public Color OddRowColor
        {
            get
            {
                return RowTemplate.OddRowColor;
            }
            set
            {
                RowTemplate.OddRowColor = value;
                this.Invalidate();
            }
        }
        /// <summary>
        /// Determines whether the <see cref="OddRowColor"/> property should be serialized by the Forms Designer.
        /// </summary>
        /// <returns> true, if the property value has changed and should be persisted, otherwise false.</returns>
        protected virtual bool ShouldSerializeOddRowColor()
        {
            return RowTemplate.OddRowColor != Color.Transparent;
        }
        /// <summary>
        /// Resets the <see cref="OddRowColor"/> property to its default value.
        /// </summary>
        public void ResetOddRowColor()
        {
            OddRowColor = Color.Transparent;
        }
        /// <summary>
        /// Gets or sets the background color of the normal and odd rows.
        /// </summary>
        [Category("Appearance - Section")]
        public Color RowColor
        {
            get { return RowTemplate.BackColor; }
            set { RowTemplate.BackColor = value; Invalidate(); }
        }
        /// <summary>
        /// Gets or sets the background color of the selected rows and pages.
        /// </summary>
        [Category("Appearance - Section")]
        public Color SelectedRowColor
        {
            get { return SelectedRowTemplate.BackColor; }
            set { SelectedRowTemplate.BackColor = value; Invalidate(); }
        }
        /// <summary>
        /// Gets or sets radius of the rounded corners for header and first and last row in every section of type UIOptionRowStyle.Rounded.
        /// </summary>
        [Category("Appearance - Section")]
        public int SectionRoundedCornerRadius
        {
            get { return RowTemplate.RoundedCornerRadius; }
            set
            {
                RowTemplate.RoundedCornerRadius = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets how to draw the row in case that it is not explicitly specified.
        /// </summary>
        /// <remarks>
        /// The property is ignored if the UIOptionViewRow.OptionRowType property is set. By default this property does not cause relayout. 
        /// Setting the property to UIOptionLabelType.TextAndSubtitleAndPreview does cause relayout. 
        /// </remarks>
        [Category("Appearance - Section")]
        public OptionLabelType DefaultRowType
        {
            get { return m_optionRowType; }
            set
            {
                // Unspecified is not allowed as the view-wide default and is mapped to OnlyText.
                if (value == OptionLabelType.Unspecified)
                {
                    value = OptionLabelType.OnlyText;
                }
                if (m_optionRowType != value)
                {
                    m_optionRowType = value;
                    // Clearing the cached row width forces every row to be measured again for the
                    // new label type.
                    m_rowWidth = 0;
                    UpdateLayout();
                }
            }
        }
        /// <summary>
        /// Determines whether the <see cref="DefaultRowType"/> property should be serialized by the Forms Designer.
        /// </summary>
        /// <returns> true, if the property value has changed and should be persisted, otherwise false.</returns>
        protected virtual bool ShouldSerializeDefaultRowType()
        {
            return m_optionRowType != OptionLabelType.OnlyText;
        }
        /// <summary>
        /// Resets the <see cref="DefaultRowType"/> property to its default value.
        /// </summary>
        public virtual void ResetDefaultRowType()
        {
            DefaultRowType = OptionLabelType.OnlyText;
        }
        
        /// <summary>
        /// Gets or sets whether section titles are displayed on the main option page.
        /// </summary>
        /// <remarks>
        /// If UIOptionItemFlags.ShowHeader is set to false, section titles are not displayed, 
        /// but titles for nested option pages are still displayed.
        /// </remarks>
        [Category("Behavior")]
        public bool ShowSectionTitles
        {
            get { return (m_optionTableFlags & InternalOptionItemFlags.ShowHeader) != 0; }
            set
            {
                if (ShowSectionTitles != value)
                {
                    if (value)
                    {
                        m_optionTableFlags |= InternalOptionItemFlags.ShowHeader;
                    }
                    else
                    {
                        m_optionTableFlags &= ~InternalOptionItemFlags.ShowHeader;
                    }
                    if (!HasFlags(ElementInternalFlags.LayoutUpdated))
                    {
                        UpdateLayout();
                    }
                }
            }
        }
        /// <summary>
        /// Gets or sets whether the icon area is displayed in front of the rows.
        /// </summary>
        [Category("Behavior")]
        public bool ShowIcons
        {
            get { return (m_optionTableFlags & InternalOptionItemFlags.ShowIcon) != 0; }
            set
            {
                bool bShow = (m_optionTableFlags & InternalOptionItemFlags.ShowIcon) != 0;
                if (bShow != value)
                {
                    if (value)
                    {
                        m_optionTableFlags |= InternalOptionItemFlags.ShowIcon;
                    }
                    else
                    {
                        m_optionTableFlags &= ~InternalOptionItemFlags.ShowIcon;
                    }
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Gets or sets delay in milliseconds for fade/slide animation between option pages.
        /// </summary>
        /// <remarks>Setting this value to zero disables animation.</remarks>
        [Category("Behavior")]
        public int PageAnimationDelay
        {
            get { return m_animationDelay; }
            set { m_animationDelay = value; }
        }
        /// <summary>
        /// Gets or sets height of a single option row.
        /// </summary>
        /// <remarks>The RowHeight property takes precedence over the AutoHeight property of the UIOptionLabel object.</remarks>
        [Category("Appearance - Section")]
        public int RowHeight
        {
            get
            {
                return m_rowHeight;
            }
            set
            {
                if (m_rowHeight != value)
                {
                    m_rowHeight = value;
                    if (!HasFlags(ElementInternalFlags.LayoutUpdated))
                    {
                        UpdateLayout();
                    }
                }
            }
        }
        /// <summary>
        /// Gets or sets the width of the row icon area.
        /// </summary>
        [Category("Appearance - Section")]
        public int IconAreaWidth
        {
            get { return m_iconAreaOffset; }
            set
            {
                if (m_iconAreaOffset != value)
                {
                    m_iconAreaOffset = value;
                    // The icon area is drawn only when icons are shown, so only then is a repaint
                    // needed.
                    if (ShowIcons)
                    {
                        Invalidate();
                    }
                }
            }
        }

        /// <summary>
        /// Returns the default size of the control.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        protected internal override Size DefaultSize
        {
            // The default height shows three rows; with the default RowHeight of 37 that is 220 x
            // 111.
            get { return new Size(220, 3 * m_rowHeight); }
        }

        #endregion

        /// <summary>
        /// Scales label widths and right-hand controls in every section, recursing into nested
        /// pages so pages not yet shown are scaled too.
        /// </summary>
        private void ScaleSection(OptionSectionCollection sections, SizeF factor)
        {
            if (sections.Count > 0)
            {
                OptionSection section;
                UIElement elt;

                foreach (object o in sections)
                {
                    section = (OptionSection)o;
                    // The label width is truncated, so with a factor of 1.5 a width of 75 becomes
                    // 112.
                    section.m_LabelWidth = (int)((float)section.m_LabelWidth * factor.Width);

                    foreach (OptionLabel choice in section.Items)
                    {
                        elt = choice.RightControl;
                        if (elt != null)
                        {
                            // Template invalidation is suppressed while the control is scaled so
                            // the resize does not invalidate the row; the previous flag value is
                            // then restored.
                            bool bMod = elt.HasFlags(ElementInternalFlags.CanInvalidateTemplate);
                            elt.SetFlags(ElementInternalFlags.CanInvalidateTemplate, false);
                            elt.Scale(factor);
                            elt.SetFlags(ElementInternalFlags.CanInvalidateTemplate, bMod);
                        }
                        if (choice is OptionPage)
                        {
                            ScaleSection(((OptionPage)choice).Sections, factor);
                        }
                    }
                }
            }
        }

        internal override void Scale(SizeF factor, BoundsSpecified specified)
        {
            if (specified != BoundsSpecified.None)
            {
                // Row height and icon width are scaled by the vertical factor only, so both keep
                // their ratio to the row.
                m_rowHeight = (int)((float)m_rowHeight * factor.Height);
                // An icon area of zero or less stays unscaled.
                if (m_iconAreaOffset > 0)
                {
                    m_iconAreaOffset = (int)((float)m_iconAreaOffset * factor.Height);
                }
                // Setting LayoutUpdated here keeps the template setters and the Scale calls below
                // from each starting a relayout; one relayout runs at the end.
                SetFlags(ElementInternalFlags.LayoutUpdated, true);
                HeaderTemplate.Scale(factor, specified);
                RowTemplate.Scale(factor, specified);
                SelectedRowTemplate.Scale(factor, specified);

                ScaleSection(Sections, factor);
            }
            base.Scale(factor, specified);
            // The flag is set only when bounds were scaled, so only then does the single deferred
            // relayout run.
            if (HasFlags(ElementInternalFlags.LayoutUpdated))
            {
                UpdateLayout();
            }
        }

        /// <summary>
        /// Processes the control resizing event.
        /// </summary>
        /// <param name="newCtrlSize">New size of the option view</param>
        protected override void OnResize(Size newCtrlSize)
        {
            base.OnResize(newCtrlSize);
            UpdateLayout();
        }

        /// <summary>
        /// Is called after the option view layout is updated and recalculates the size of the header.
        /// </summary>
        protected internal override void OnLayoutUpdated()
        {
            OptionSectionCollection sections = this.Sections;
            // With a pending bounds recalculation the layout size is the previous size, since Size
            // may not reflect it yet.
            Size oldSize = HasFlags(ElementInternalFlags.RecalculateBounds) ? Layout.Size : Size;
            Size mySize = Size.Empty;

            int clientWidth = ContentRectangle.Width;

            bool bAutoSizeMode = HasFlags(ElementInternalFlags.AutoSizeMode);

            this.m_headerHeight = 0;
            this.m_iconWidth = 0;
            if (sections.Count > 0)
            {
                // The LayoutUpdated flag is set while templates are read so their property setters
                // do not start a nested layout.
                SetFlags(ElementInternalFlags.LayoutUpdated, true);
                UIOptionRow tmpRow = RowTemplate;
                UILabel tmpHeader = HeaderTemplate;
                foreach (OptionSection section in sections)
                {
                    // Header height is computed once, from the first section that has a title, and
                    // applies to every section.
                    if (this.m_headerHeight == 0 && !string.IsNullOrEmpty(section.DisplayText))
                    {
                        VAlignment vAlign = tmpHeader.VerticalAlignment;
                        // The header height is padding plus the border on both sides plus either
                        // one text line or the template's own height.
                        this.m_headerHeight = tmpHeader.Padding.Vertical + 2 * tmpHeader.BorderOffset;
                        if (vAlign == VAlignment.Stretch || vAlign == VAlignment.Center)
                        {
                            // A single tall glyph is measured to get one line of text height for
                            // stretched or centred headers.
                            this.m_headerHeight += tmpHeader.MeasureString("Q").Height;
                        }
                        else
                        {
                            this.m_headerHeight += tmpHeader.Height;
                        }
                    }
                    if (this.m_iconWidth == 0)
                    {
                        foreach (OptionLabel item in section.Items)
                        {
                            if (item.HasIcon)
                            {
                                // The icon column is a little narrower than a row so the icon
                                // stays square with a margin; it is set when any row in any
                                // section has an icon.
                                this.m_iconWidth = m_rowHeight - Constants.DPIScaleX(5);
                                break;
                            }
                        }
                    }
                }
                // Cleared before measuring so Measure does not run the layout update again.
                SetFlags(ElementInternalFlags.LayoutUpdated, false);
                mySize = DesiredContentSize;
                // In auto-size mode the layout is replaced with the measured content size plus
                // padding, and bounds are marked for recalculation.
                if (bAutoSizeMode)
                {
                    m_layout = new ElementLayout(this.HorizontalAlignment, VAlignment.Top, Margin, AddPadding(mySize));
                    SetFlags(ElementInternalFlags.RecalculateBounds, true);
                }
            }
            SetDocument(mySize);
            // Touch scrolling is on only when the content is taller than the control.
            TouchScrollDirection = mySize.Height > Height ? ScrollDirection.Vertical : ScrollDirection.None;

            // An auto-sized view whose size changed asks its parent panel to rearrange its
            // children.
            if (bAutoSizeMode && Parent != null && oldSize != Size && Parent is UIPanel)
            {
                ((UIPanel)Parent).Rearrange(false);
            }
        }
        /// <summary>
        /// Gets size required by the option view.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Browsable(false)]
        public override Size DesiredSize
        {
            get { return this.AddPadding(DesiredContentSize); }
        }
        /// <summary>
        /// Gets size required by the option view's content.
        /// </summary>
        private Size DesiredContentSize
        {
            get
            {
                Size mySize = Size.Empty;
                int dw = 0;

                if (Parent != null)
                {
                    // A stretched view uses the parent's content width less its margin; an
                    // auto-sized one uses the full parent content width.
                    if (HorizontalAlignment == HAlignment.Stretch)
                    {
                        Size sz = Parent.ContentSize;
                        dw = sz.Width - Margin.Horizontal;
                    }
                    else if (HasFlags(ElementInternalFlags.AutoSizeMode))
                    {
                        dw = Parent.ContentSize.Width;
                    }
                }
                // Falls back to the control's own width unless it is in auto-size mode without a
                // valid auto-size yet.
                if (dw == 0 && GetFlags(ElementInternalFlags.AutoSizeMode | ElementInternalFlags.ValidAutoSize) != ElementInternalFlags.AutoSizeMode)
                {
                    dw = Width;
                }

                // Padding and borders on both sides are taken off so rows are measured against the
                // inner width.
                dw -= Padding.Horizontal + 2 * BorderOffset;

                using (Graphics gx = this.CreateGraphics())
                {
                    mySize = Measure(gx, new Size(dw, 0));
                }
                return mySize;
            }
        }
        /// <summary>
        /// Re-measures one item after it changes and returns true only when its height changed and
        /// a full relayout was started.
        /// </summary>
        internal bool RecalculateAutoSizes(OptionLabel changedItem)
        {
            UIOptionRow tmpRow = RowTemplate;
            Size preferredSize = new Size(this.m_rowWidth, this.m_rowHeight);
            int itemHeight = m_rowHeight;
            bool bShowIcon = this.ShowIcons && this.m_iconWidth > 0;
            if (changedItem.AutoHeight)
            {
                using (Graphics gx = this.ElementContainer.CreateGraphics())
                {
                    OptionLabelType olType = changedItem.OptionLabelType == OptionLabelType.Unspecified ? m_optionRowType : changedItem.OptionLabelType;

                    changedItem.m_textHeight = changedItem.m_labelWidth = changedItem.m_labelHeight = 0;
                    itemHeight = tmpRow.MeasureAutoHeight(gx, changedItem, preferredSize, olType, bShowIcon);
                    // Auto heights have RowHeight as a floor, the same as in Measure.
                    if (itemHeight < m_rowHeight)
                    {
                        itemHeight = m_rowHeight;
                    }
                }
            }
            else
            {
                itemHeight = (changedItem.m_flags & InternalOptionItemFlags.FixedHeight) != 0 ? changedItem.m_height : m_rowHeight;
            }
            // Same height: only this row is repainted and no relayout is needed.
            if (changedItem.m_height - itemHeight == 0)
            {
                this.Invalidate((OptionItem)changedItem);
            }
            else
            {
                // Cached sizes are cleared so the next layout pass measures this item again.
                changedItem.m_height = changedItem.m_textHeight = changedItem.m_labelWidth = changedItem.m_labelHeight = 0;
                DoLayoutUpdate();
                InvalidateContent();
                return true;

            }
            return false;
        }
        /// <summary>
        /// Measures the size required by the option rows for the specified width.
        /// </summary>
        protected internal override Size Measure(System.Drawing.Graphics gx, System.Drawing.Size sz)
        {
            bool bShowIcon = this.ShowIcons && this.m_iconWidth > 0;
            OptionSectionCollection sections = this.Sections;
            UIOptionRow tmpRow = this.RowTemplate;
            Size preferredSize = new Size(sz.Width, m_rowHeight);
            sz.Height = 0;


            if (sections.Count > 0)
            {
                // A pending layout pass computes header height and icon width first, since the row
                // measurements below depend on them.
                if (HasFlags(ElementInternalFlags.LayoutUpdated))
                {
                    DoLayoutUpdate();
                }
                // When section titles are hidden, headers take no vertical space in layout,
                // matching the paint code.
                int headerHeight = this.ShowSectionTitles ? this.m_headerHeight : 0;
                int borderHalfOffset = this.RowTemplate.BorderOffset;
                int itemHeight;
                OptionLabelType olType;

                foreach (OptionSection section in sections)
                {
                    olType = section.OptionLabelType;
                    if (olType == OptionLabelType.Unspecified)
                    {
                        olType = m_optionRowType;
                    }
                    int itemPos = 0;
                    // A section's position is where its header starts; its height here covers the
                    // header only, with rows added after it.
                    section.m_position = sz.Height;
                    section.m_height = headerHeight;
                    sz.Height += headerHeight;
                    foreach (OptionLabel item in section.Items)
                    {
                        // Each row after the first is pulled up by the row border width so
                        // adjacent rows share one border line instead of drawing two.
                        if (itemPos++ > 0)
                        {
                            sz.Height -= borderHalfOffset;
                        }
                        // A new layout width, or a row that was never measured, clears the cached
                        // sizes so word-wrapped text is measured again for the current width.
                        if (m_rowWidth != sz.Width || item.m_labelHeight == 0)
                        {
                            item.m_height = item.m_textHeight = item.m_labelWidth = item.m_labelHeight = 0;
                        }

                        if ((item.m_flags & InternalOptionItemFlags.AutoHeight) != 0)
                        {
                            if (item.m_height == 0)
                            {
                                int extHeight;
                                OptionLabelType currentType = item.OptionLabelType;
                                //ensure desired label size
                                if ((extHeight = tmpRow.MeasureAutoHeight(gx, item, preferredSize, (currentType == OptionLabelType.Unspecified ? olType : currentType), bShowIcon)) < m_rowHeight)
                                {
                                    extHeight = m_rowHeight;
                                }
                                itemHeight = extHeight;
                            }
                            else
                            {
                                itemHeight = item.m_height;
                            }
                        }
                        else
                        {
                            // Rows marked FixedHeight keep the height already stored on them; all
                            // other non-auto rows use RowHeight.
                            itemHeight = (item.m_flags & InternalOptionItemFlags.FixedHeight) != 0 ? item.m_height : m_rowHeight;
                        }

                        item.m_flags |= InternalOptionItemFlags.Initialized;
                        item.m_position = sz.Height;
                        item.m_height = itemHeight;
                        sz.Height += itemHeight;
                    }
                }
            }
            // The width that was measured is remembered so a later call with the same width can
            // reuse cached row heights.
            m_rowWidth = sz.Width;
            return sz;
        }

        /// <summary>
        /// Gets the bounds of the option row specified on the content rectangle.
        /// </summary>
        public Rectangle ItemBounds(OptionItem item)
        {
            // Bounds are in content coordinates and span the full measured row width.
            return new Rectangle(0, item.m_position, m_rowWidth, item.m_height);
        }


        internal override void ResetChildrenDrawObject(Flags flags)
        {
            if (m_rowTmp != null)
            {
                m_rowTmp.ResetActualDrawObjects(flags);
            }
            if (m_selectedRowTmp != null)
            {
                m_selectedRowTmp.ResetActualDrawObjects(flags);
            }
            if (m_header != null)
            {
                m_header.ResetActualDrawObjects(flags);
            }
            base.ResetChildrenDrawObject(flags);
        }

        protected internal override void OnFontChanged(UIElement fontOwner, Font font)
        {
            base.OnFontChanged(fontOwner, font);
            // The cached row width is cleared so all text is measured again with the new font.
            m_rowWidth = 0;
            UpdateLayout();
        }
        /// <summary>
        /// Draws the control with help of paint event args
        /// </summary>
        /// <param name="e">The paint events that must draw the element</param>
        /// <param name="pos">Position of the element on the draw surface</param>
        internal override void DrawElement(UIPaintEventArgs e, Point pos)
        {
            // While a page shows a hosted form, that form draws in place of the option rows.
            if (m_externForm != null)
            {
                m_externForm.DrawElement(e, pos);
            }
            else
            {
                base.DrawElement(e, pos);
            }
        }

        protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
        {
            OptionSectionCollection sections = this.Sections;
            if (sections.Count == 0)
            {
                return;
            }
            UIOptionRow tmpRow = RowTemplate;
            UILabel tmpHeader = this.HeaderTemplate;

            //the first and last rows in the table always have round corner style
            // inner rows of sections are always one of UIOptionButtonStyle.None
            // removing and save must modify RoundedCornerStyles for corner rows
            RoundedCornerStyles saveRoundedCornerStyles = tmpRow.RoundedCornerStyles;
            // Only the top corner bits of the template's style go to the first row of a section
            // and only the bottom bits to the last, so inner rows draw square; the saved value is
            // put back after the loop because the shared template is changed per row.
            RoundedCornerStyles firstRowRoundedCornerStyles = saveRoundedCornerStyles & RoundedCornerStyles.Top;
            RoundedCornerStyles secondRowRoundedCornerStyles = saveRoundedCornerStyles & RoundedCornerStyles.Bottom;

            Point pt = rect.Location;
            int screenRowY;
            int yPos = rect.Top;

            int clip_top = e.Clip.Rectangle.Top;
            int clip_bottom = e.Clip.Rectangle.Bottom;

            int headerHeight = this.ShowSectionTitles ? this.m_headerHeight : 0;
            int iconWidth = this.ShowIcons ? this.m_iconWidth : 0;
            if (tmpRow != null)
            {
                tmpRow.Enabled = Enabled;
                tmpRow.m_iconAreaSize = new Size(this.m_iconAreaOffset, m_rowHeight);
            }
            // Item positions are content coordinates; subtracting the scroll offset turns them
            // into screen rows.
            yPos -= this.ScrollPosition.Y;


            UIOptionRow row;
            Point rowPoint = new Point(rect.X, yPos);
            Size rowSize = new Size(this.m_rowWidth, 0);
            bool bEnabled = Enabled;

            foreach (OptionSection section in sections)
            {
                OptionLabelType olType = section.OptionLabelType;
                int idx = 0;
                int itemCount = section.Items.Count;
                if (olType == OptionLabelType.Unspecified)
                {
                    olType = m_optionRowType;
                }
                pt.Y = yPos + section.m_position;
                // Sections are laid out top-down, so once one starts below the clip, no later
                // section can be visible.
                if (pt.Y > clip_bottom)
                {
                    break;
                }

                if (headerHeight > 0 && clip_top < pt.Y + headerHeight && !string.IsNullOrEmpty(section.DisplayText))
                {
                    rowSize.Height = section.m_height;
                    tmpHeader.Text = section.DisplayText;
                    tmpHeader.DrawElement(e, pt, rowSize);
                }
                UIOptionRow selectedRow = null;
                foreach (OptionLabel item in section.Items)
                {
                    screenRowY = yPos + item.m_position;

                    // Rows inside a section are ordered by position, so the first row below the
                    // clip ends the section.
                    if (screenRowY > clip_bottom)
                    {
                        break;
                    }
                    rowSize.Height = item.m_height;
                    if (clip_top < screenRowY + item.m_height)
                    {
                        row = tmpRow;

                        // The first row of each section (index 0) is even, so odd colouring
                        // restarts in every section.
                        bool bOdd = (idx % 2 == 0 ? false : true);

                        if (item == m_selectedItem)
                        {
                            row = SelectedRowTemplate;
                            row.m_iconAreaSize = new Size(this.m_iconAreaOffset, m_rowHeight);
                            selectedRow = row;
                            selectedRow.RoundedCornerRadius = tmpRow.RoundedCornerRadius;
                        }

                        //first row in a section has rounded corners
                        //last row in a section depends on the number of rows
                        if (itemCount > 1)
                        {
                            if (idx == 0)
                            {
                                row.RoundedCornerStyles = firstRowRoundedCornerStyles;
                            }
                            else if (idx == itemCount - 1)
                            {
                                row.RoundedCornerStyles = secondRowRoundedCornerStyles;
                            }
                            else
                            {
                                row.RoundedCornerStyles = RoundedCornerStyles.None;
                            }
                        }
                        else
                        {
                            // A section with a single row takes both the top and bottom corners.
                            row.RoundedCornerStyles = (firstRowRoundedCornerStyles | secondRowRoundedCornerStyles);
                        }

                        // The selected item is skipped here and drawn once the section loop ends.
                        if (item != m_selectedItem)
                        {
                            row.Enabled = !item.Enabled ? false : bEnabled;
                            row.DrawRow(e, item, olType, rowPoint, rowSize, iconWidth > 0, bOdd);
                        }
                    }
                    ++idx;
                }
                // The selected row is drawn after the rest of its section so its background and
                // border paint over the neighbouring rows where they overlap.
                if (selectedRow != null)
                {
                    //row changes visual states to selected - draws row background with selected color
                    if (this.Focused)
                    {
                        selectedRow.CreateActualDrawObjects(ElementState.Focused);
                    }
                    else
                    {
                        selectedRow.CreateActualDrawObjects(Enabled ? ElementState.Normal : ElementState.Disabled);
                    }

                    //draws row
                    rowSize.Height = this.m_selectedItem.m_height;
                    selectedRow.Enabled = !this.m_selectedItem.Enabled ? false : bEnabled;
                    // Selected rows are never drawn with the odd-row colour.
                    selectedRow.DrawRow(e, this.m_selectedItem, olType, rowPoint, rowSize, iconWidth > 0, false);
                }
            }
            // Restores the corner style on the shared row template, which the loop rewrote for
            // each row it drew.
            tmpRow.RoundedCornerStyles = saveRoundedCornerStyles;
        }


        /// <summary>
        /// Returns item on absolute position <c>p</c> and index of section
        /// </summary>
        /// <param name="p">The absolute position of item</param>
        /// <param name="section">On output contains section of the item.</param>
        protected OptionLabel ItemOnPosition(Point p, out OptionSection section)
        {
            OptionSectionCollection sections = this.Sections;
            int locItemPos = p.Y;
            section = null;
            foreach (OptionSection sec in sections)
            {
                int itemCount = sec.Items.Count;

                // Sections are in position order, so a section starting below the point means no
                // item is there.
                if (sec.m_position > locItemPos)
                {
                    return null;
                }
                else if (itemCount > 0 && sec.Items[itemCount - 1].Bottom >= locItemPos)
                {
                    foreach (OptionLabel item in sec.Items)
                    {
                        if (locItemPos <= item.Bottom && locItemPos >= item.m_position)
                        {
                            section = sec;
                            // A point outside the measured row width hits no item even when its
                            // height matches a row.
                            return (p.X >= 0 && p.X < m_rowWidth ? item : null);
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Invalidates the option row <c>item</c> and causes repaint of the row.
        /// </summary>
        public void Invalidate(OptionItem item)
        {
            if (item != null)
            {
                this.InvalidateContent(this.ItemBounds(item));
            }
        }
        /// <summary>
        /// Invalidates the option section <c>section</c> and causes repaint of the section.
        /// </summary>
        public void Invalidate(OptionSection section)
        {
            if (section != null)
            {
                this.InvalidateContent(this.ItemBounds(section));
            }
        }
        /// <summary>
        /// Selects an option row
        /// </summary>
        /// <param name="item">option item that should be selected</param>
        /// <remarks>The selected item is always invalidated.</remarks>
        public bool Select(OptionLabel item)
        {
            // Re-selecting the current item selects it again only when its right control can take
            // focus but does not have it yet.
            if (this.m_selectedItem == item)
            {
                if (this.m_selectedItem != null)
                {
                    UIElement elt = this.m_selectedItem.RightControl;
                    if (elt != null && elt.IsFocusable)
                    {
                        if (!elt.Focused && this.m_selectedItem.Enabled)
                        {
                            m_selectedItem.OnSelectionChanged(true);
                        }
                    }
                }
                return true;
            }
            UIOptionViewSelectionEventArgs e = new UIOptionViewSelectionEventArgs(this.m_selectedItem, item);
            // SelectionChanging is raised only when something was already selected, so the first
            // selection cannot be cancelled.
            if (this.m_selectedItem != null)
            {
                this.OnSelectionChanging(e);
            }
            if (!e.Cancel)
            {
                // The element that receives focus after a touch scroll is cleared with every
                // selection change.
                m_selectedElement = null;
                if (this.m_selectedItem != null)
                {
                    // The old item is notified and repainted before the new one is stored, so both
                    // rows repaint.
                    this.m_selectedItem.OnSelectionChanged(false);
                    this.Invalidate((OptionItem)this.m_selectedItem);
                }
                this.m_selectedItem = item;
                if (this.m_selectedItem != null)
                {
                    this.Invalidate((OptionItem)this.m_selectedItem);
                    this.m_selectedItem.OnSelectionChanged(true);
                }

                e.m_oldItem = this.m_selectedItem;
                this.OnSelectionChanged(EventArgs.Empty);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Gets or sets selected option table item.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public OptionLabel SelectedItem
        {
            get { return m_selectedItem; }
            set { this.Select(value); }
        }

        /// <summary>
        /// Ensures that the specified child element is visible.
        /// </summary>
        /// <param name="optionControl">The element to ensure is visible.</param>
        /// <remarks>
        /// If the option item's right control is the specified element, the element is ensured visible.
        /// If there is no item with the specified element, the method returns false.
        /// </remarks>
        /// <returns>true if whole rectangle is displayed; otherwise false.</returns>
        public bool EnsureVisible(UIElement optionControl)
        {
            OptionLabel item = FindControl(optionControl);
            if (item == null)
            {
                return false;
            }
            return this.EnsureVisible(item);
        }
        /// <summary>
        /// Ensures that the specified option item is visible.
        /// </summary>
        /// <param name="item">The option item to ensure is visible.</param>
        /// <returns>Returns true if whole rectangle is displayed; otherwise false.</returns>
        public bool EnsureVisible(OptionLabel item)
        {
            if (item != null)
            {
                // A pending layout is done first so the item bounds below are current.
                if (HasFlags(ElementInternalFlags.LayoutUpdated))
                {
                    DoLayoutUpdate();
                    SetFlags(ElementInternalFlags.LayoutUpdated, false);
                }

                Rectangle bounds = ItemBounds(item);
                // A view that does not scroll itself asks its parent scroll view, with the item
                // bounds moved into the parent's content coordinates.
                if (TouchScrollDirection == ScrollDirection.None && Parent != null && Parent is UIScrollView)
                {
                    //if there is no self touch scrolling

                    Point loc = this.Location;
                    Point pt = ContentRectangle.Location;
                    bounds.Offset(loc.X + pt.X, loc.Y + pt.Y);
                    return ((UIScrollView)Parent).EnsureVisible(bounds);
                }
                return this.EnsureVisible(bounds);
            }
            // A null item counts as visible.
            return true;
        }
        protected internal override void OnTouchScroll(UIScrollEventArgs e)
        {
            base.OnTouchScroll(e);
            // Focus moves to the chosen control only when a touch scroll ends, so scrolling is not
            // interrupted.
            if (e.Type == ScrollType.End)
            {
                if (m_selectedElement != null)
                {
                    m_selectedElement.Focus();
                }
            }
        }
        /// <summary>
        /// Handles mouse down event.
        /// </summary>
        /// <param name="e">Mouse event data.</param>
        protected internal override void OnMouseDown(UIMouseEventArgs e)
        {
            // While a hosted form is shown, all mouse input goes to the form.
            if (m_externForm != null)
            {
                e.Set(m_externForm, true);
                this.m_externForm.OnMouseDown(e);
                return;
            }

            UIElement elt = ElementOnPos(e.ContentLocation);

            // A press away from the focused row control first clears the selection; if that is
            // cancelled, the matching mouse-up is cancelled too.
            if ((m_selectedElement != elt) && m_selectedElement != null && m_selectedElement.Focused)
            {
                if (!this.Select(null))
                {
                    e.UpEventCanceled = true;
                    return;
                }
            }

            if (elt != null)
            {
                e.Set(elt, true);
                elt.OnMouseDown(e);
            }
            else
            {
                base.OnMouseDown(e);
            }
        }
        /// <summary>
        /// Converts option item to index number.
        /// </summary>
        /// <param name="findItem">Option item that should be converted.</param>
        /// <param name="sectionIndex">Index of the section that contains <c>findItem</c>.</param>
        /// <returns>Index if the converted item; or -1 if <c>findItem</c> is not part of any section.</returns>
        protected int ItemToIndex(OptionLabel findItem, out int sectionIndex)
        {
            OptionSectionCollection sections = this.Sections;
            sectionIndex = -1;
            for (int i = 0; i < sections.Count; ++i)
            {
                OptionSection sec = sections[i];
                int cnt = sec.Items.Count;
                if (cnt > 0)
                {
                    for (int k = 0; k < cnt; ++k)
                    {
                        if (findItem == sec.Items[k])
                        {
                            sectionIndex = i;
                            return k;
                        }
                    }
                }
            }
            return -1;
        }

        /// <summary>
        /// Finds the option item whose right control is the specified element.
        /// </summary>
        /// <returns>The option item hosting <c>ctrl</c>; or null if there is none.</returns>
        public OptionLabel FindControl(UIElement ctrl)
        {
            OptionSectionCollection sections = this.Sections;
            for (int i = 0; i < sections.Count; ++i)
            {
                OptionSection sec = sections[i];
                int cnt = sec.Items.Count;
                if (cnt > 0)
                {
                    for (int k = 0; k < cnt; ++k)
                    {
                        if (sec.Items[k].RightControl == ctrl)
                        {
                            return sec.Items[k];
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Moves the selection by moveOffset rows, crossing into the next or previous section at
        /// either end; returns false past the first or last row.
        /// </summary>
        private bool SelectNextRow(int moveOffset)
        {
            int idx = -1;
            int sectionIndex = -1;
            if (this.m_selectedItem != null)
            {
                idx = this.ItemToIndex(this.m_selectedItem, out sectionIndex);
            }
            OptionSectionCollection sections = this.Sections;

            if (moveOffset < 0)
            {
                // From no selection, idx is -1, so moving up goes into section -2 and returns
                // false.
                idx += moveOffset;
                if (idx < 0)
                {
                    sectionIndex--;
                    if (sectionIndex < 0)
                    {
                        return false;
                    }
                    // Moving up from the first row of a section lands on the last row of the
                    // previous section; an empty section gives idx -1 and no selection.
                    idx = sections[sectionIndex].Items.Count - 1;
                }
            }
            else
            {
                // Moving down with nothing selected starts at the first row of the first section.
                if (idx < 0)
                {
                    idx = 0;
                    sectionIndex = 0;
                    if (sections.Count == 0)
                    {
                        return false;
                    }
                }
                else
                {
                    idx += moveOffset;
                }
                // Past the last row of a section goes to the first row of the next one.
                if (idx >= 0 && idx >= sections[sectionIndex].Items.Count)
                {
                    idx = 0;
                    sectionIndex++;
                    if (sectionIndex >= sections.Count)
                    {
                        return false;
                    }
                }
            }
            if (idx >= 0)
            {
                // The view scrolls to the new row only when the selection change was not
                // cancelled, yet the move still counts as handled.
                if (this.Select(sections[sectionIndex].Items[idx]))
                {
                    this.EnsureVisible(m_selectedItem);
                }
                return true;
            }
            return false;
        }
        /// <summary>
        /// Handles key down event.
        /// </summary>
        /// <param name="e">KeyEventArgs that contains the event data.</param>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (m_externForm != null)
            {
                m_externForm.ProcessKeyDown(e);
                return;
            }

            // A focused row control gets the key first; the view handles it only when the control
            // leaves it unhandled.
            if (m_selectedElement != null && m_selectedElement.Focused)
            {
                m_selectedElement.ProcessKeyDown(e);
                if (e.Handled)
                {
                    return;
                }
            }

            switch (e.KeyCode)
            {
                case Keys.Up:
                    if (SelectNextRow(-1))
                    {
                        e.Handled = true;
                    }
                    break;
                case Keys.Down:
                    if (SelectNextRow(+1))
                    {
                        e.Handled = true;
                    }
                    break;
                case Keys.Right:
                    if (m_selectedItem != null && m_selectedItem is OptionBasePage && m_selectedItem.Enabled)
                    {
                        ShowPage((OptionBasePage)m_selectedItem);
                        e.Handled = true;
                    }
                    break;
                case Keys.Back:
                case Keys.Left:
                case Keys.Escape:
                    // Back keys leave the page only when the selected row has no visible focusable
                    // control, so those keys still reach an editor in the row.
                    if (m_selectedItem == null || !m_selectedItem.HasVisibleFocusableControl)
                    {
                        BackToPreviousPage();
                        e.Handled = true;
                    }
                    break;
                case Keys.Return:
                    if (this.m_selectedItem != null && this.m_selectedItem.Enabled)
                    {
                        if (this.m_selectedItem is OptionBasePage)
                        {
                            this.ShowPage((OptionBasePage)this.m_selectedItem);
                            e.Handled = true;
                        }
                        else if (this.m_selectedItem is OptionCheckBox)
                        {
                            // An OptionRadioBox is handled as an OptionCheckBox here, and can then
                            // go back to the previous page on its own.
                            CheckButton((OptionCheckBox)m_selectedItem, !((OptionCheckBox)m_selectedItem).Checked);
                            this.Invalidate((OptionItem)this.m_selectedItem);
                            if (m_selectedItem is OptionRadioBox)
                            {
                                if (((OptionRadioBox)m_selectedItem).AutoBackOnPrevPage
                                && !this.HomePageSelected
                                )
                                {
                                    BackToPreviousPage();
                                }
                            }
                            e.Handled = true;
                        }
                    }
                    break;
            }
            if (!e.Handled)
            {
                base.OnKeyDown(e);
            }
        }
        /// <summary>
        /// Handles key press.
        /// </summary>
        /// <param name="e">KeyPressEventArgs that contains the event data.</param>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            if (m_externForm != null)
            {
                m_externForm.ProcessKeyPress(e);
                return;
            }
            if (m_selectedElement != null && m_selectedElement.Focused)
            {
                m_selectedElement.ProcessKeyPress(e);
                return;
            }
            base.OnKeyPress(e);
        }
        /// <summary>
        /// Replaces the SelectNextControl behavior.
        /// </summary>
        /// <param name="ctl">The source control for the focus change, typically the control that currently has focus.</param>
        /// <param name="forward">true to move forward in the tab order; false to move backwards in the tab order.</param>
        /// <param name="tabStopOnly">true to allow only controls with ElementState.IsTabStop set to true; otherwise, false.</param>
        /// <param name="nested">true to allow controls nested inside of the current SelectableElementContainer element to be returned; otherwise, false.</param>
        /// <param name="wrap">true to allow wrapping through ordering.; otherwise, false.</param>
        /// <param name="allowOutsideControls">true to allow the selection to move to controls outside of this element; otherwise, false.</param>
        public override bool SelectNextControl(UIElement ctl, bool forward, bool tabStopOnly, bool nested, bool wrap, bool allowOutsideControls)
        {
            // Tab moves through rows first; the standard focus move happens only past the first or
            // last row.
            if (this.SelectNextRow(forward ? +1 : -1))
            {
                return true;
            }
            return base.SelectNextControl(ctl, forward, tabStopOnly, nested, wrap, allowOutsideControls);
        }
        private UIElement ElementOnPos(Point p)
        {
            if (m_selectedItem != null && m_selectedItem.HasVisibleFocusableControl)
            {
                UIElement elt = m_selectedItem.RightControl;
                Rectangle rc = elt.Bounds;
                // The control's bounds are relative to the row, so the row template padding is
                // added to reach content coordinates.
                Thickness selectedPadding = m_rowTmp.Padding;

                rc.Offset(selectedPadding.Left, m_rowTmp.Padding.Top);

                if (rc.Contains(p))
                {
                    return elt;
                }
            }
            return null;
        }

        /// <summary>
        /// Gets the rectangle in detail elements where the specified control can be hosted.
        /// </summary>
        protected internal override Rectangle GetElementArea(UIElement ctrl)
        {
            // Only a template right control that is allowed to invalidate marks its row
            // invalidated and maps to that row's bounds.
            if (ctrl.IsTemplate && ctrl.HasFlags(ElementInternalFlags.CanInvalidateTemplate))
            {
                OptionLabel item = this.FindControl(ctrl);
                if (item != null)
                {
                    item.m_flags |= InternalOptionItemFlags.Invalidated;
                    return this.ItemBounds(item);
                }
            }
            return base.GetElementArea(ctrl);
        }
        /// <summary>
        /// Handles mouse click events.
        /// </summary>
        /// <param name="e">Event data.</param>
        protected internal override void OnClick(UIMouseEventArgs e)
        {
            // call base to handle elements that are containers and can fire child click events
            base.OnClick(e);

            Point location = e.ContentLocation;

            OptionSection section;
            OptionLabel item = ItemOnPosition(location, out section);


            if (item != null)
            {
                if (!item.Enabled)
                {
                    return;
                }
                // A cancelled selection also stops the check toggle and page change.
                if (!this.Select(item))
                {
                    return;
                }
                if ((item.m_flags & InternalOptionItemFlags.DisplayCheckBox) != 0)
                {
                    UIElement elt = item.RightControl;
                    if (elt != null)
                    {
                        Thickness delta = this.m_rowTmp.Padding;
                        Rectangle eltBounds = elt.Bounds;
                        // The hit area of the check control is widened by a DPI-scaled margin on
                        // each side.
                        int border = Constants.DPIScaleX(5);

                        int leftpos = delta.Left + eltBounds.Left - border;
                        int rightpos = delta.Left + eltBounds.Right + border;

                        //check mouse location
                        if (leftpos < location.X && rightpos > location.X)
                        {
                            CheckButton((OptionCheckBox)item, !((OptionCheckBox)item).Checked);
                        }
                    }
                }
                else if (item is OptionCheckBox)
                {
                    CheckButton((OptionCheckBox)item, !((OptionCheckBox)item).Checked);
                }
                else if (item is OptionBasePage)
                {
                    // Opening a page leaves at once, before the click-time focus and section
                    // handlers below.
                    this.ShowPage((OptionBasePage)item);
                    return;
                }

                if (m_selectedItem.HasVisibleFocusableControl)
                {
                    m_selectedElement = m_selectedItem.RightControl;
                }
                else
                {
                    m_selectedElement = ElementOnPos(location);
                }
                // The section is notified only after the selection and any check change are
                // applied.
                section.OnItemClick(item);

                if (item is OptionRadioBox)
                {
                    // On the home page a radio box does not go back, as there is no previous page.
                    if (((OptionRadioBox)item).AutoBackOnPrevPage && !this.HomePageSelected)
                    {
                        BackToPreviousPage();
                    }
                }
            }
            else
            {
                // A click that hits no row clears the selection.
                Select(null);
            }
        }


        #region events
        /// <summary>
        /// An event that clients can use to be notified whenever UIOptionView is going to change page.
        /// </summary>
        public event UIOptionActionEventArgsHandler OptionPageChanging;
        /// <summary>
        /// An event that clients can use to be notified whenever UIOptionView has changed page.
        /// </summary>
        public event UIOptionActionEventArgsHandler OptionPageChanged;
        /// <summary>
        /// Raises the <see cref="OptionPageChanging"/> event.
        /// </summary>
        /// <param name="e">A <see cref="UIOptionActionEventArgs"/> that contains the event data.</param>
        protected virtual void OnOptionPageChanging(UIOptionActionEventArgs e)
        {
            if (OptionPageChanging != null)
            {
                OptionPageChanging(this, e);
            }
        }
        /// <summary>
        /// Raises the <see cref="OptionPageChanged"/> event.
        /// </summary>
        /// <param name="e">A <see cref="UIOptionActionEventArgs"/> that contains the event data.</param>
        protected virtual void OnOptionPageChanged(UIOptionActionEventArgs e)
        {
            if (OptionPageChanged != null)
            {
                OptionPageChanged(this, e);
            }
        }

        /// <summary>
        /// An event that clients can use to be notified whenever UIOptionView selection is going to change.
        /// </summary>
        public event UIOptionViewSelectionEventHandler SelectionChanging;
        /// <summary>
        /// An event that clients can use to be notified whenever UIOptionView selection has changed.
        /// </summary>
        public event EventHandler SelectionChanged;
        /// <summary>
        /// Raises the <see cref="SelectionChanging"/> event.
        /// </summary>
        /// <param name="e">A <see cref="UIOptionViewSelectionEventArgs"/> that contains the event data.</param>
        protected virtual void OnSelectionChanging(UIOptionViewSelectionEventArgs e)
        {
            if (SelectionChanging != null)
            {
                SelectionChanging(this, e);
            }
            // Unless a handler cancelled, the newly selected row's control must also pass
            // validation before the selection changes.
            if (!e.Cancel)
            {
                OptionLabel item = e.NewSelection;
                if (item != null)
                {
                    UIElement elt = item.RightControl;
                    if (elt != null && (elt is UIControl) && !((UIControl)elt).DoValidation())
                        e.Cancel = true;
                }
            }
        }
        /// <summary>
        /// Raises the <see cref="SelectionChanged"/> event.
        /// </summary>
        /// <param name="e">A <see cref="System.EventArgs"/> that contains the event data.</param>
        protected virtual void OnSelectionChanged(EventArgs e)
        {
            if (SelectionChanged != null)
            {
                SelectionChanged(this, e);
            }
        }

        /// <summary>
        /// An event that clients can use to be notified whenever UIOptionView active button is going to change state.
        /// </summary>
        public event UIOptionActionEventArgsHandler ButtonStateChanging;
        /// <summary>
        /// An event that clients can use to be notified whenever UIOptionView active button has changed state.
        /// </summary>
        public event UIOptionActionEventArgsHandler ButtonStateChanged;
        /// <summary>
        /// Raises the <see cref="ButtonStateChanging"/> event.
        /// </summary>
        /// <param name="e">A <see cref="UIOptionActionEventArgs"/> that contains the event data.</param>
        protected virtual void OnButtonStateChanging(UIOptionActionEventArgs e)
        {
            if (ButtonStateChanging != null)
            {
                ButtonStateChanging(this, e);
            }
        }
        /// <summary>
        /// Raises the <see cref="ButtonStateChanged"/> event.
        /// </summary>
        /// <param name="e">A <see cref="UIOptionActionEventArgs"/> that contains the event data.</param>
        protected virtual void OnButtonStateChanged(UIOptionActionEventArgs e)
        {
            if (ButtonStateChanged != null)
            {
                ButtonStateChanged(this, e);
            }
        }

        #endregion

        /// <summary>
        /// Gets whether current page is home page.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool HomePageSelected
        {
            // A null current page means the home page.
            get { return m_currentPage == null; }
        }
        /// <summary>
        /// Changes checked state of the option item .
        /// </summary>
        public bool CheckButton(OptionCheckBox item, bool bCheck)
        {
            // Setting the same state does nothing and raises no events.
            if (item.Checked != bCheck)
            {
                UIOptionActionEventArgs e = new UIOptionActionEventArgs(item);

                OnButtonStateChanging(e);
                if (!e.Cancel)
                {
                    item.Checked = bCheck;
                    OnButtonStateChanged(e);
                    this.Invalidate((OptionItem)item);
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Shows option page item.
        /// </summary>
        public bool ShowPage(OptionBasePage item)
        {
            // The home page is passed as the old page when the home page is the one showing.
            return OnPageChanged(item, m_currentPage == null ? m_homePage : m_currentPage, false);
        }
        /// <summary>
        /// Goes to home page.
        /// </summary>
        public bool BackToHomePage()
        {
            // Leaving a page needs the selection cleared first; a cancelled clear stays on the
            // page.
            if (m_currentPage != null && Select(null))
            {
                return OnPageChanged(m_homePage, m_currentPage, true);
            }
            return false;
        }
        /// <summary>
        /// Goes to previous page.
        /// </summary>
        public bool BackToPreviousPage()
        {
            // The selection is kept before it is cleared so a radio choice can be copied to the
            // page row's label or text.
            OptionLabel selectedItem = m_selectedItem;
            if (m_currentPage != null && Select(null))
            {
                // A page without a recorded parent goes back to the home page.
                OptionBasePage newPage = (m_currentPage.m_parent != null) ? m_currentPage.m_parent : m_homePage;

                if (selectedItem != null)
                {
                    if (selectedItem is OptionRadioBox)
                    {
                        if (((OptionRadioBox)selectedItem).ModifyParentsLabel)
                        {
                            m_currentPage.Label = selectedItem.Text;
                        }
                        else if (((OptionRadioBox)selectedItem).ModifyParentsText)
                        {
                            m_currentPage.Text = selectedItem.Text;
                        }
                    }
                }

                return OnPageChanged(newPage, m_currentPage, true);
            }
            return false;
        }
        /// <summary>
        /// Handles page changed events, and page changing event.
        /// </summary>
        protected bool OnPageChanged(OptionBasePage newPage, OptionBasePage oldPage, bool bBackDirection)
        {
            UIOptionActionEventArgs e = new UIOptionActionEventArgs(newPage);
            OnOptionPageChanging(e);
            if (!e.Cancel)
            {
                UIBaseForm oldForm = m_externForm;

                // Going forward selects the page row first; a cancelled selection stops the page
                // change.
                if (!bBackDirection && !Select(newPage))
                {
                    return false;
                }
                if (oldForm != null)
                {
                    //stop scrolling
                    oldForm.StopScroll();
                }
                this.HideAutoScrollers();
                ElementContainer.Update();
                // The new page may host a form; the form is fetched before the animation choice
                // because it decides which animation runs.
                m_externForm = (newPage != null ? newPage.GetForm(this) : null);

                // A delay of zero changes the page at once with no animation.
                if (this.m_animationDelay > 0)
                {
                    // Plain pages slide inside this view; any change that shows or hides a hosted
                    // form animates the parent area instead.
                    if (m_externForm == null && oldForm == null)
                    {
                        AnimateOptionPage(newPage, oldPage, bBackDirection);
                    }
                    else
                    {
                        AnimateForm(oldForm, newPage, oldPage, bBackDirection);
                    }
                }
                else
                {
                    DoPageChange(newPage, oldPage, bBackDirection);
                    if (oldForm != null)
                    {
                        oldForm.Visible = false;
                    }
                    Invalidate();
                }

                OnOptionPageChanged(e);
                return true;
            }
            return false;
        }

        private void AnimateForm(UIBaseForm oldForm, OptionBasePage newPage, OptionBasePage oldPage, bool bBackDirection)
        {
            Renvaren.UIElements.Controls.UIElementControl container = this.ElementContainer;
            UIControl parent = this.Parent;
            bool bFullForm = false;

            Rectangle screenRect = container.ElementBounds(this);

            if (parent != null)
            {
                // FitFormToAvailableArea uses the parent's whole area only when this view does not
                // scroll itself.
                if (m_formAreaType == FormLocationType.FitFormToAvailableArea)
                {
                    bFullForm = this.TouchScrollDirection == ScrollDirection.None;
                }
                else
                {
                    bFullForm = m_formAreaType == FormLocationType.FitFormToParentsArea;
                }
                if (bFullForm)
                {
                    screenRect = container.ElementContent(parent);
                }
                else
                {
                    Size sz = screenRect.Size;
                    Size szParent = parent.ContentSize;
                    // In partial mode the form area is clamped to the parent's content size.
                    if (sz.Width > szParent.Width || sz.Height > szParent.Height)
                    {
                        if (sz.Width > szParent.Width)
                        {
                            screenRect.Width = szParent.Width;
                        }
                        if (sz.Height > szParent.Height)
                        {
                            screenRect.Height = szParent.Height;
                        }
                    }
                }
            }
            // Negative offsets are clamped to zero so the animation area starts inside the
            // container.
            if (screenRect.Y < 0)
            {
                screenRect.Y = 0;
            }
            if (screenRect.X < 0)
            {
                screenRect.X = 0;
            }
            Rectangle frmrc = parent != null ? parent.ContentFromContainer(screenRect) : screenRect;

            using (ElementAnimationHelper h = (parent != null) ? new ElementAnimationHelper(parent, frmrc) : new ElementAnimationHelper(this))
            {
                // The old scene is captured before any page data changes; painting is locked while
                // the views are swapped so no in-between frame is drawn.
                h.SaveBufferAsSourceScene();
                //update parent content
                DoPageChange(newPage, oldPage, bBackDirection);

                container.PaintLocked = true;
                if (m_externForm != null)
                {
                    if (parent != null && parent is UIPanel)
                    {
                        UIPanel pn = (UIPanel)parent;
                        int idx = pn.Children.IndexOf(m_externForm);
                        if (idx < 0)
                        {
                            pn.Children.Add(m_externForm);
                        }
                    }
                    // The option view is hidden while its hosted form is shown in its place.
                    this.Visible = false;
                    this.ResetScrollPosition();

                    if (m_externForm.ElementContainer == null)
                    {
                        m_externForm.SetContainer(container, null);
                    }
                    //set layout properties relative to owner
                    if (bFullForm)
                    {
                        //home pos with no layout in container without client devided form
                        m_externForm.Layout = ElementLayout.Empty;
                        // A full form takes the whole parent grid, 0,0 to 100,100.
                        m_externForm.GridLocation = new GridLocation(0, 0, 100, 100);
                    }
                    else
                    {
                        m_externForm.Layout = Layout;
                        m_externForm.GridLocation = GridLocation;
                    }

                    m_externForm.Visible = true;
                    m_externForm.Focus();
                }
                // Going back from a form removes it from the parent and shows the option view
                // again.
                if (oldForm != null)
                {
                    if (parent != null && parent is UIPanel)
                    {
                        UIPanel pn = (UIPanel)parent;
                        pn.Children.Remove(oldForm);
                    }
                    oldForm.Visible = false;
                    this.Visible = true;
                }

                container.PaintLocked = false;

                // The back buffer is rebuilt after unlocking so the destination scene shows the
                // new state.
                container.UpdateBackBuffer(parent != null ? parent : (UIElement)this);

                h.SaveBufferAsDestinationScene();

                // Going back slides right and going forward slides left.
                if (!h.DoAnimation(bBackDirection ?
                        (IAnimationEffect)new MoveRightAnimationEffect() :
                        (IAnimationEffect)new MoveLeftAnimationEffect(),
                        (uint)this.m_animationDelay, new PositiveCubicFunc()))
                {
                    // If the animation does not run, the view is repainted so the new page still
                    // shows.
                    this.Invalidate();
                }
            }
        }
        private void AnimateOptionPage(OptionBasePage newPage, OptionBasePage oldPage, bool bBackDirection)
        {
            using (ElementAnimationHelper h = new ElementAnimationHelper(this))
            {
                h.SaveBufferAsSourceScene();
                // update page data
                DoPageChange(newPage, oldPage, bBackDirection);

                ElementContainer.UpdateBackBuffer(this);
                h.SaveBufferAsDestinationScene();

                if (!h.DoAnimation(bBackDirection ?
                        (IAnimationEffect)new MoveRightAnimationEffect() :
                        (IAnimationEffect)new MoveLeftAnimationEffect(),
                        (uint)this.m_animationDelay, new PositiveCubicFunc()))
                {
                    this.Invalidate();
                }
            }
        }
        private void DoPageChange(OptionBasePage newPage, OptionBasePage oldPage, bool bBackDirection)
        {
            // The scroll position is kept on whichever view does the scrolling: this one, or the
            // parent scroll view when this one does not scroll.
            UIScrollView scrollParent = this;
            if (this.TouchScrollDirection == ScrollDirection.None)
            {
                scrollParent = this.Parent != null && this.Parent is UIScrollView ? (UIScrollView)this.Parent : null;
            }
            this.ElementContainer.PaintLocked = true;
            // The home page is stored as null so HomePageSelected and Sections treat it as home.
            this.m_currentPage = (newPage == m_homePage) ? null : newPage;
            if (scrollParent != null)
            {
                // The old page remembers its scroll position so going back can restore it.
                oldPage.m_lastScrollPos = scrollParent.ScrollPosition;
            }
            this.DoLayoutUpdate();
            if (bBackDirection && scrollParent != null)
            {
                // Going back selects the page row that was left and restores the earlier scroll
                // position.
                this.m_selectedItem = oldPage;
                scrollParent.ScrollPosition = newPage.m_lastScrollPos;
            }
            else if (!bBackDirection && this.m_currentPage != null)
            {
                this.m_selectedItem = null;
                // Going forward records the old page as parent, which BackToPreviousPage uses, and
                // starts the new page scrolled to the top.
                this.m_currentPage.m_parent = oldPage;
                if (scrollParent != null)
                {
                    scrollParent.ResetScrollPosition();
                }
            }
            this.ElementContainer.PaintLocked = false;
        }
        /// <summary>
        /// Gets sections in the current UIOptionView page.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Category("Sections")]
        public OptionSectionCollection Sections
        {
            get
            {
                if (this.m_sections == null)
                {
                    // The home page wraps the top-level sections so it can be passed to page
                    // changes like any other page.
                    this.m_sections = new OptionSectionCollection(this);
                    this.m_homePage = new OptionPage(this.m_sections);
                }
                // Sections returns the current page's sections, so every layout, paint and hit
                // test acts on the page being shown.
                if (this.m_currentPage == null || !(this.m_currentPage is OptionPage))
                {
                    return this.m_sections;
                }
                return ((OptionPage)this.m_currentPage).Sections;
            }
        }

        internal bool IsValid
        {
            get { return Sections.Count > 0; }
        }

        /// <summary>
        /// Notifies option table that item was added.
        /// </summary>
        protected internal virtual void OnItemAdded(UIOptionItemEventArgs e)
        {
            UpdateLayout();
        }
        /// <summary>
        /// Notifies option table that item was removed.
        /// </summary>
        protected internal virtual void OnItemRemoved(UIOptionItemEventArgs e)
        {
            UpdateLayout();
        }
        /// <summary>
        /// Notifies option table that section was added.
        /// </summary>
        protected internal virtual void OnSectionAdded(UIOptionSectionEventArgs e)
        {
            UpdateLayout();
        }
        /// <summary>
        /// Notifies option table that section was removed.
        /// </summary>
        protected internal virtual void OnSectionRemoved(UIOptionSectionEventArgs e)
        {
            UpdateLayout();
        }

        internal override void SetAppearanceStyle(UIElementAppearance appearance, UIThemeStyle colors)
        {
            UILabel tmp = HeaderTemplate;
            // Styles are cloned before colours are set so changes do not affect shared theme
            // objects.
            tmp.CloneElementStyle();
            tmp.SetAppearanceStyle(tmp.m_baseAppearance, colors);

            UIOptionRow row;

            row = RowTemplate;
            row.CloneElementStyle();
            UIBrush b;
            UIText t;

            b = row.m_baseAppearance.ValidBackground(ElementState.Normal);
            b.BackColor = colors.Control;
            b.BorderColor = colors.Border;
            t = row.m_baseAppearance.ValidText(ElementState.Normal);
            t.ForeColor = colors.Text;
            row.m_baseAppearance.AppearanceStyle = colors.Style;

            row = SelectedRowTemplate;
            row.CloneElementStyle();
            b = row.m_baseAppearance.ValidBackground(ElementState.Normal);
            // Selected row colours are derived from the theme with offsets -48 for normal, -80 for
            // focused and 80 for text.
            b.BackColor = colors.GetColor(-48);

            b = row.m_baseAppearance.ValidBackground(ElementState.Focused);
            b.BackColor = colors.GetColor(-80);

            t = row.m_baseAppearance.ValidText(ElementState.Normal);
            t.ForeColor = colors.GetColor(80);
            row.m_baseAppearance.AppearanceStyle = colors.Style;

            appearance.ValidText(ElementState.Normal).ForeColor = colors.Text;

        }

        private void DefineRowTemplate(Renvaren.UIElements.Themes.UIStyle element, Color bkgnd, Color border, Color textColor, Color subtitleText)
        {
            UIElementAppearance appearance = element.UIBaseAppearance;

            // Row templates get a horizontal padding of 5, middle-left text and a corner radius of
            // 8.
            element.m_padding = new Thickness(5, 0);
            element.m_textAlignment = Renvaren.Drawing.Alignment.MiddleLeft;
            element.m_roundedCornerRadius = 8;

            Renvaren.UIElements.Themes.UIBrushStyle vst = element.AddBrushStyle("NormalBackground");
            vst.Brush.SetBrush(bkgnd, border, 1, false);

            Renvaren.UIElements.Themes.UITextStyle txt = element.AddTextStyle("NormalText");
            txt.Text.ForeColor = textColor;

            txt = element.AddTextStyle("DisabledText");
            txt.Text.ForeColor = element.Colors.DisabledText;

            txt = element.AddTextStyle("LabelText");
            txt.Text.Font = new Font("Tahoma", 9f, FontStyle.Regular);
            txt.Text.ForeColor = subtitleText;
        }
        internal override void SetDefaultAppearance(UIElementAppearance p, Renvaren.UIElements.Themes.UIStyle style)
        {
            UIThemeStyle c = style.Colors;

            UIText t = p.ValidText(ElementState.Normal);

            t.Font = new Font("Tahoma", 12f, FontStyle.Regular);
            t.ForeColor = c.Text;
            p.SetForeColor(ElementState.Disabled, c.DisabledText);

            if (style != null)
            {
                Renvaren.UIElements.Themes.UIStyle element;
                Color bkgnd = c.Control;

                if ((element = style.AddElementStyle("RowTemplate")) != null)
                {

                    DefineRowTemplate(element, bkgnd, UIThemeStyle.GetColor(-80, bkgnd), Color.Transparent, UIThemeStyle.GetColor(64, c.Text));
                }
                if ((element = style.AddElementStyle("SelectedRowTemplate")) != null)
                {
                    Color focBkgnd, focBorder, selectedText, subtitleText;
                    bkgnd = c.FocusedBkgnd;
                    // A theme whose focused background is fully transparent gets selected colours
                    // derived from the control colour.
                    if (bkgnd.A == 0)
                    {
                        bkgnd = c.Control;
                        focBkgnd = UIThemeStyle.GetColor(-80, bkgnd);
                        selectedText = UIThemeStyle.GetColor(80, bkgnd);
                        focBorder = UIThemeStyle.GetColor(-32, bkgnd);
                        subtitleText = UIThemeStyle.GetColor(64, selectedText);

                        DefineRowTemplate(element, focBkgnd, focBorder, selectedText, subtitleText);

                    }
                    else
                    {
                        DefineRowTemplate(element, bkgnd, c.FocusedBorder, c.FocusedText, UIThemeStyle.GetColor(64, c.Text));
                    }
                }

            }
        }

    }
}
