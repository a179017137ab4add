/*
 * Base component for an item on a button bar, holding its enabled and checked state as bits in
 * m_flags, its text, and per-state images kept in a lazily created UIStateIcons. Most setters
 * compare against the current value and, on a real change, call OnPropertyChanged. That call asks
 * the owning bar to invalidate this item, but only once SetParent has given it an owner and m_size
 * is positive. The Image and ImageIndex setters instead change a UIIcon obtained through
 * GetUIIcon, which hands OnPropertyChanged to the icon set. Image getters report defaults without
 * allocating, and the ShouldSerialize and Reset methods give the designer per-property defaults.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Windows.Forms.Design;
using Renvaren.UIElements.Design;
using System.Drawing.Design;
using Renvaren.Controls;

namespace Renvaren.UIElements {

	#region Base Objects

	[ToolboxItem(false), DesignTimeVisible(false), Designer(typeof(UIBarItemDesigner), typeof(System.ComponentModel.Design.IDesigner))]
	public class UIBarItem : Component
	{
		/// <summary>
		/// Holds the Check and Disabled bits; an item is enabled when Disabled is clear, so a zero
		/// value means enabled and unchecked.
		/// </summary>
		internal UIBarItemFlags			m_flags;
		internal int					m_position;
		/// <summary>
		/// A non-positive m_size keeps OnPropertyChanged from invalidating the item.
		/// </summary>
		internal int					m_size;
		
		private string					m_text = String.Empty;
		/// <summary>
		/// Stays null until a setter stores an image value or a state-icon property is read.
		/// </summary>
		internal UIStateIcons			m_stateImages = null;
		private UIBaseButtonBar			m_parent;


		public UIBarItem()
		{
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool Check
		{
			get { return (m_flags & UIBarItemFlags.Check) != 0; } 
			set
			{
				// An equal value returns early so no invalidation fires; otherwise the Check bit
				// is flipped.
				if (Check == value)
					return; 
				if ((m_flags & UIBarItemFlags.Check) != 0)
					m_flags &= ~UIBarItemFlags.Check;
				else
					m_flags |= UIBarItemFlags.Check;
				OnPropertyChanged(this, EventArgs.Empty); 
			}
		}

		[DefaultValue(true), Category("Behavior")]
		[Description("Indicates whether the item is enabled.")]
		public bool Enabled
		{
			get { return (m_flags & UIBarItemFlags.Disabled) == 0; } 
			set
			{
				// The flag is stored inverted: enabling clears Disabled and disabling sets it.
				if (Enabled == value) 
					return;
				if ((m_flags & UIBarItemFlags.Disabled) == 0)
					m_flags |= UIBarItemFlags.Disabled;
				else
					m_flags &= ~UIBarItemFlags.Disabled;
				OnPropertyChanged(this, EventArgs.Empty); 
			}
		}


		#region Text

		[Category("Appearance"), DefaultValue("")]
		[Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(UITypeEditor))]
		[Bindable(true), Localizable(true)]
		public virtual string Text
		{
			get { return m_text; }
			set 
			{
				// Null-to-null and strings equal by string.Compare are ignored; a change between
				// null and a string in either direction counts as a change, so null can be stored
				// even though the field starts as String.Empty.
				if (m_text == null && value == null)
					return;
				if (m_text != null && value != null && string.Compare(m_text, value) == 0)
					return;

				m_text = value;
				OnPropertyChanged(this, EventArgs.Empty); 
			}
		}

		#endregion Text


		#region Image

		private UIStateIcons StateImages
		{
			get
			{
				if (m_stateImages == null)
					m_stateImages = new UIStateIcons();
				return m_stateImages;
			}
		}

		/// <summary>
		/// Creates the icon set if needed and asks it for the icon of the given state, passing
		/// OnPropertyChanged as the handler. DisabledImage and PressedImage read through here, so
		/// merely reading them allocates the icon set.
		/// </summary>
		private UIIcon GetUIIcon(ElementState state)
		{
			if (m_stateImages == null)
				m_stateImages = new UIStateIcons();
			return m_stateImages.GetValidStateIcon(state, new EventHandler(OnPropertyChanged));
		}

		
		/// <summary>Gets or sets an image displayed on the bar item.</summary>
		/// <remarks>You can use either this property or the ImageIndex property to select an image.</remarks>
		/// <seealso cref="ImageIndex"/><seealso cref="ImageList"/>
		/// <example>
		/// The following code example sets the image index on the CameraButton UIBarButton.
		/// <code lang="C#">
		///     CameraButton.ImageIndex = 0;
		/// </code>
		/// <code lang="VB">
		///     CameraButton.ImageIndex = 0
		/// </code>
		/// </example>
		[Category("Appearance"), Description("Gets or sets the image that is displayed on the bar item.")]
		public System.Drawing.Image Image
		{
			get
			{
				// Reading never allocates: with no icon set the image is null.
				if (m_stateImages == null)
					return null;
				return m_stateImages.GetStateImage(ElementState.Normal); 
			}
			set
			{
				// Compares by reference, so assigning the same Image object does nothing; a
				// different object is stored on the Normal-state icon, creating the icon set if
				// needed.
				if ((object)this.Image != (object)value)
					this.GetUIIcon(ElementState.Normal).Image = value;
			}
		}

		protected virtual bool ShouldSerializeImage()
		{
			if (m_stateImages == null)
				return false;
			return m_stateImages.ShouldSerializeImage(ElementState.Normal);
		}

		public virtual void ResetImage()
		{
			if(m_stateImages != null)
				m_stateImages.ResetImage(ElementState.Normal);
		}

		#endregion Image

		#region ImageTransparentColor

		/// <summary>Gets or sets the image transparent color of the bar item.</summary>
		[Category("Appearance")]
		[Description("Indicates whether specified color should be used as transparent.")]
		[DefaultValue(typeof(System.Drawing.Color), "Transparent")]
		public System.Drawing.Color ImageTransparentColor
		{
			get
			{
				// Reports Transparent when there is no icon set, matching the DefaultValue
				// attribute. Setting Transparent on a fresh item is then a no-op and allocates
				// nothing.
				if(m_stateImages == null)
					return System.Drawing.Color.Transparent;
				else
					return m_stateImages.ImageTransparentColor;
			}
			set
			{
				if(value != ImageTransparentColor)
				{
					this.StateImages.ImageTransparentColor = value;
					this.OnPropertyChanged(this,EventArgs.Empty);
				}
			}
		}

		#endregion ImageTransparentColor

		#region ImageList

		/// <summary>Gets or sets the ImageList that contains the Image displayed on the bar item.</summary>
		/// <seealso cref="System.Windows.Forms.ImageList"/>
		[Category("Appearance")]
		[Description("Gets or sets the ImageList that contains the Image displayed on the bar item.")]
		public Renvaren.Controls.ImageListEx ImageList
		{
			get
			{
				if(m_stateImages == null)
					return null;
				else
					return  m_stateImages.ImageList;
			}
			set
			{
				// Compares by reference; assigning null when there is no icon set returns early
				// because the getter already yields null.
				if((object)ImageList != (object)value)
				{
					this.StateImages.ImageList = value;
					this.OnPropertyChanged(this,EventArgs.Empty);
				}
			}
		}

		protected virtual bool ShouldSerializeImageList()
		{
			// A list with no images is not serialized.
			return (ImageList != null && ImageList.Images.Count > 0);
		}

		public virtual void ResetImageList()
		{
			// Goes through the setter, so clearing a non-null list also raises OnPropertyChanged.
			if(m_stateImages != null)
				this.ImageList = null;
		}
		#endregion ImageList

		#region ImageIndex
		
		/// <summary>Gets or sets the image list index value of the image displayed on the bar item.</summary>
		/// <remarks>You can use either this property or the Image property to select an image.</remarks>
		/// <seealso cref="Image"/>
		/// <example>
		/// The following code example sets the ImageIndex property on the CameraButton UIBarButton.
		/// <code lang="C#">
		///     CameraButton.ImageIndex = 0;
		/// </code>
		/// <code lang="VB">
		///     CameraButton.ImageIndex = 0
		/// </code>
		/// </example>
		[Category("Appearance"), Description("Gets or sets the image list index value of the image displayed on the bar item.")]
		public int ImageIndex
		{
			get 
			{
				// Reports 0 with no icon set, so assigning 0 to a fresh item stores nothing and
				// creates no icon set.
				if (m_stateImages == null)
					return 0;
				return m_stateImages.GetImageIndex(ElementState.Normal);
			}
			set 
			{
				if (ImageIndex != value)
					this.GetUIIcon(ElementState.Normal).ImageIndex = value;
			}
		}

		#endregion ImageIndex

		#region DisabledImage
		[Category("Appearance - State Image"), Description("Gets or sets the image that is displayed on the disabled bar item.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UIIcon DisabledImage
		{
			get 
			{
				return GetUIIcon(ElementState.Disabled);
			}
		}
		
		protected virtual bool ShouldSerializeDisabledImage()
		{
			if (m_stateImages == null)
				return false;
			return m_stateImages.ShouldSerializeImage(ElementState.Disabled);
		}

		public void ResetDisabledImage()
		{
			// Resets only the Disabled icon, handing OnPropertyChanged to the icon set as it does
			// so.
			if (m_stateImages != null)
				m_stateImages.ResetIcon(ElementState.Disabled, new EventHandler(this.OnPropertyChanged));
		}
		#endregion

		#region PressedImage
		[Category("Appearance - State Image"), Description("Gets or sets the image that is displayed on the pressed bar item.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UIIcon PressedImage
		{
			get 
			{
				return GetUIIcon(ElementState.Pressed);
			}
		}

		protected virtual bool ShouldSerializePressedImage()
		{
			if (m_stateImages == null)
				return false;
			return m_stateImages.ShouldSerializeImage(ElementState.Pressed);
		}

		public void ResetPressedImage()
		{
			if (m_stateImages != null)
				m_stateImages.ResetIcon(ElementState.Pressed, new EventHandler(this.OnPropertyChanged));
		}
		#endregion

		#region Internals

		internal void SetParent(UIBaseButtonBar p)
		{
			m_parent = p;
		}

		/// <summary>
		/// Only an item with an owner and a positive m_size asks the bar to repaint it; before
		/// that, changes are only stored.
		/// </summary>
		internal void OnPropertyChanged(object sender, EventArgs e)
		{
			if (m_parent != null && m_size > 0)
				m_parent.Invalidate(this);
		}

		#endregion Internals

	}

	#endregion Base Objects

}
