/*
 * Turns the generic roller into a color picker. A ColorInterface in SimpleList mode, created when
 * the style is initialized, builds the item templates and answers selection and color queries
 * through the control's BindingManager. Properties such as SelectedColorValue, ColorBoxSize and
 * ShowColorName forward to that interface. Setters that change item size reset the auto-size value
 * first. The data source is limited to ColorList, and list-view members that do not apply to
 * colors are hidden from the designer.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Renvaren.UIElements.Themes;
using Rectangle = System.Drawing.Rectangle;
using Color = System.Drawing.Color;
using Graphics = System.Drawing.Graphics;
using Brush = System.Drawing.Brush;
using SolidBrush = System.Drawing.SolidBrush;
using Pen = System.Drawing.Pen;
using Font = System.Drawing.Font;
using FontStyle = System.Drawing.FontStyle;
using Image = System.Drawing.Image;
using Size = System.Drawing.Size;
using SizeF = System.Drawing.SizeF;
using Point = System.Drawing.Point;
using Renvaren.Drawing;
using Renvaren.UIElements.ObjectModel;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Use UIColorRoller control to display roller with UIColorBox controls as underlying data objects.
	/// </summary>
	public class UIColorRoller : UIRoller
	{
		/// <summary>
		/// Null until OnInitializeStyle runs; the color properties and ScaleElement dereference it
		/// without a null check, so they work only after style initialization.
		/// </summary>
		private ColorInterface m_colorInterface;

        /// <summary>
        /// Creates and initializes instance of UIColorRoller class.
        /// </summary>
        public UIColorRoller()
        {
            // A fresh BindingContext is assigned at construction, before any ColorInterface call
            // reads BindingManager.
            this.BindingContext = new BindingContext();
        }

        /// <exclude/>
        protected override void OnInitializeStyle(UIStyle style, string styleName)
        {
            // The interface is created before the base initialization runs;
            // CreateDefaultDataTemplate returns null while this field is unset.
            m_colorInterface = new ColorInterface(this, ColorPickerMode.SimpleList, ColorInterface.DefaultColorBoxSize);
            base.OnInitializeStyle(style, styleName);
            // Marks the layout as pending, so the next CalculateSize runs the layout update with
            // the color templates; UIRoller.Select also skips its scrolling while this flag is
            // set.
            SetFlags(ElementInternalFlags.LayoutUpdated, true);
        }

		internal ColorInterface Interface
		{ 
			get { return m_colorInterface; }
		}
		
		#region Color properties

		/// <summary>
		/// Gets or sets ColorObject representing the currently selected item.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public virtual ColorObject SelectedColorObject
		{
			/// <exclude/>
			get { return m_colorInterface.GetSelectedColorObject(BindingManager); }
			/// <exclude/>
			set { SelectColor(value.Color, true, 0); }
		}

		/// <summary>
		/// Gets or sets selected color value.
		/// </summary>
		[Description("Get or set selected color value.")]
		[Category("Appearance")]
		public virtual Color SelectedColorValue
		{
			/// <exclude/>
			get { return m_colorInterface.GetSelectedColor(BindingManager); }
			/// <exclude/>
			set {SelectColor(value, true, 0); }
		}
		
		/// <summary>
		/// Gets or sets color name of the currently selected item.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public virtual string SelectedColorName
		{
			/// <exclude/>
			get
			{
				// A null ColorName comes back as an empty string, not null.
				ColorObject selectedObj = SelectedColorObject;
				if (selectedObj.ColorName != null)
					return selectedObj.ColorName;
				return string.Empty;
			}
		}

		/// <summary>
		/// Select color box with a specified color value.
		/// </summary>
		/// <param name="value">Color to select.</param>
		/// <param name="ensureVisible">Flag indicating whether selected item should be ensured visibility.</param>
		/// <param name="animationDelay">Animation delay amount.</param>
		public void SelectColor(Color value, bool ensureVisible, int animationDelay)
		{
			// Selection, making the item visible and animation are all left to ColorInterface,
			// which gets BindingManager to work on the bound list; both Selected setters call this
			// with ensureVisible true and delay 0.
			m_colorInterface.SelectColor(BindingManager, value, ensureVisible, animationDelay);
		}
		
		/// <summary>
		/// Gets or sets color box size.
		/// </summary>
		[Description("Get or set color box size.")]
		[Category("Appearance")]
		public Size ColorBoxSize
		{
			/// <exclude/>
			get { return m_colorInterface.ColorBoxSize; }
			/// <exclude/>
			set 
			{
				// The auto-size value is reset before the new box size is stored; ShowColorName
				// uses the same order, since both change the measured item size.
				ResetAutoSizeValue();
				m_colorInterface.ColorBoxSize = value; 
			}
		}

		/// <exclude/>
		protected override UIControl CreateDefaultDataTemplate(TemplateType type)
		{
			// Before OnInitializeStyle has created the interface, no default template is produced
			// and null is returned.
			if (m_colorInterface != null)
			{
				UIControl c = null;

				// ItemTemplate gets the plain color box template; any other template type gets the
				// selected-item template.
				if (type == TemplateType.ItemTemplate)
					c = m_colorInterface.CreateDataTemplate();
				else
					c = m_colorInterface.CreateSelectedDataTemplate();

				c.SetFlags(ElementInternalFlags.TransparentMouse, true);
				return c;
			}

			return null;
		}

		/// <exclude/>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public override object DataSource
		{
			/// <exclude/>
			get	
			{ 
				return base.DataSource; 
			}

			/// <exclude/>
			set
			{
				// Anything other than a ColorList, including null, is rejected with
				// ArgumentException before the base property sees it.
				if(!(value is ColorList))
					throw new ArgumentException("Data source must be ColorList type");

				base.DataSource = value;
			}
		}

		/// <summary>
		/// Gets or sets a flag indicating whether color name should be displayed.
		/// </summary>
		[Description("Get or set flag indicating if color name should be displayed.")]
		[Category("Appearance")]
		public bool ShowColorName
		{
			/// <exclude/>
			get { return m_colorInterface.ShowColorName; }
			/// <exclude/>
			set 
			{ 
				ResetAutoSizeValue();
				m_colorInterface.ShowColorName = value;
			}
		}

		/// <exclude/>
		protected override internal Size DefaultSize
		{
			// Width is fixed at 150 and height follows the current theme's roller background;
			// UIRoller takes both from that background.
			get { return new Size(150, UIThemeManager.CurrentTheme.RollerBkgnd.Size.Height); }
		}

		/// <exclude/>
		protected override void ScaleElement(SizeF factor, System.Windows.Forms.BoundsSpecified specified)
		{
			// With BoundsSpecified.None only the base scaling runs. Otherwise the color box is
			// scaled first, truncating each dimension: a 30x20 box with factor 1.5x1.25 becomes
			// 45x25.
			if(specified != BoundsSpecified.None)
			{
				Size tempCBSize = m_colorInterface.ColorBoxSize;
				// The interface's field is written directly, not through either ColorBoxSize
				// setter.
				m_colorInterface.m_colorBoxSize = new Size((int)(tempCBSize.Width * factor.Width), (int)(tempCBSize.Height * factor.Height));
				SetFlags(ElementInternalFlags.LayoutUpdated, true);
			}

			base.ScaleElement(factor, specified);
		}

		/// <exclude/>
		protected override internal void OnClick(UIMouseEventArgs e)
		{
			// The index is recorded before the base handler runs, because that handler selects a
			// newly clicked item and raises SelectedIndexChanged itself.
			int oldSelectedIndex = SelectedIndex;

			base.OnClick(e);

			int currentSelectedIndex = SelectedIndex;

			// When the click left the selection unchanged, for example by clicking the current
			// item again, the item is repainted. SelectedIndexChanged is still raised, with the
			// same index as both new and old, so handlers are notified of such clicks too.
			if (oldSelectedIndex == currentSelectedIndex)
			{
				Invalidate(currentSelectedIndex);
				if (ElementContainer != null)
					ElementContainer.Update();
				OnSelectedIndexChanged(new SelectedIndexChangedEventArgs(currentSelectedIndex, oldSelectedIndex, m_selectionAction));
			}
		}

		/// <exclude/>
		internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
		{
			// The base defaults are applied first and then partly overridden: the normal text
			// becomes 12-point Tahoma in DimGray.
			base.SetDefaultAppearance(p, style);

			// set the default UIColorRoller normal state background
			UIText t = p.GetText(ElementState.Normal);
			t.Font = new Font("Tahoma", 12, FontStyle.Regular);
			t.ForeColor = System.Drawing.Color.DimGray;

			// set the default UIColorRoller styles
			if (style != null)
			{
				UIStyle m_style;
				// Both template styles get padding, left-center alignment and a ColorBoxSize entry
				// of 30x0; only their text color differs, black for the selected item and DimGray
				// for the others.
				if ((m_style = style.GetOrCreateElementStyle("SelectedDataTemplate")) != null)
				{
					// From here p refers to the sub-style's appearance, not the appearance passed
					// in.
					p = m_style.UIBaseAppearance;

					m_style.m_padding = new Thickness(1, 2);
					m_style.m_textAlignment = Renvaren.Drawing.Alignment.LeftCenter;
					m_style.Add("ColorBoxSize", new Size(30, 0));

					p.SetForeColor(ElementState.Normal, System.Drawing.Color.Black);
				}

				if ((m_style = style.GetOrCreateElementStyle("DataTemplate")) != null)
				{
					p = m_style.UIBaseAppearance;

					m_style.m_padding = new Thickness(1, 2);
					m_style.m_textAlignment = Renvaren.Drawing.Alignment.LeftCenter;
					m_style.Add("ColorBoxSize", new Size(30, 0));

					p.SetForeColor(ElementState.Normal, System.Drawing.Color.DimGray);
				}
			}
		}

		#endregion

		#region Hidden properties

		/// <exclude/>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new ElementBindingsCollection DataBindings
		{
			// The members in this region are redeclared only to hide them from the designer and
			// property grid; each one forwards to the base unchanged.
			get { return base.DataBindings; }
		}
		
		/// <exclude/>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public Renvaren.Controls.ImageListEx ImageList
		{
			get	{return base.ImageList;}
			set	{base.ImageList = value;	}
		}
		
		/// <exclude/>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string[] StringData
		{
			get	{return base.StringData;}
			set	{base.StringData = value;}
		}
		
		/// <exclude/>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override string DisplayMember
		{
			get	{return base.DisplayMember;}
			set	{base.DisplayMember = value;}
		}
		
		/// <exclude/>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override string ValueMember
		{
			get	{return base.ValueMember;}
			set	{base.ValueMember = value;}
		}
		
		/// <exclude/>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override string ImageMember
		{
			get	{return base.ImageMember;}
			set	{base.ImageMember = value;}
		}

		/// <exclude/>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override object SelectedValue
		{
			get {return base.SelectedValue;}
			set {base.SelectedValue = value;}
		}

		#endregion
	}
}
