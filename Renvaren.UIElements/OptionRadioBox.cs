using System.ComponentModel;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Represents an OptionItem that is similar to the <see cref="UIRadioButton"/> element. Used for the right control of an <see cref="OptionLabel"/> object. 
	/// </summary>
	public class OptionRadioBox : OptionCheckBox
	{
		/// <summary>
		/// Gets or sets a value indicating whether the <see cref="OptionView"/> element should autosetting the previous page.
		/// </summary>
		[DefaultValue(false)]
		[Category("Behavior")]
		[Description("Open previous page after click.")]
		public bool AutoBackOnPrevPage
		{
			// Each behaviour flag is one bit in the shared m_flags. The setter sets or clears only
			// its own bit and leaves the other flags untouched.
			get { return (m_flags & InternalOptionItemFlags.AutoBack) == InternalOptionItemFlags.AutoBack; }
			set 
			{
				if(value)
					m_flags |= InternalOptionItemFlags.AutoBack;
				else
					m_flags &= ~InternalOptionItemFlags.AutoBack;
			}
		}
		/// <summary>
		/// Gets or sets a value indicating whether the 'Label' element of the parent OptionSection should be set by the 'Text' property of this instance.
		/// </summary>
		[DefaultValue(false)]
		[Description("This 'Text' value will be set as parent's 'Label'.")]
		[Category("Behavior")]
		public bool ModifyParentsLabel
		{
			get { return (m_flags & InternalOptionItemFlags.AutoSetLabel) == InternalOptionItemFlags.AutoSetLabel; }
			set 
			{
				if(value)
					m_flags |= InternalOptionItemFlags.AutoSetLabel;
				else
					m_flags &= ~InternalOptionItemFlags.AutoSetLabel;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the 'Text' element of the parent OptionSection should be set by the 'Text' property of this instance.
		/// </summary>
		[DefaultValue(false)]
		[Category("Behavior")]
		[Description("This 'Text' value will be set as parent's 'Text'.")]
		public bool ModifyParentsText
		{
			get { return (m_flags & InternalOptionItemFlags.AutoSetText) == InternalOptionItemFlags.AutoSetText; }
			set 
			{
				if(value)
					m_flags |= InternalOptionItemFlags.AutoSetText;
				else
					m_flags &= ~InternalOptionItemFlags.AutoSetText;
			}
		}
		#region properties
		/// <summary>
		/// Gets or sets a value indicating if this OptionItem is checked.
		/// </summary>
		public override bool Checked 
		{ 
			get { return base.Checked; }
			set
			{
				// Inside a parent collection the whole group is updated at once. This item's
				// button is checked, and every other button that is pressed is unchecked.
				// base.Checked is used only when there is no parent collection.
				if(Checked != value)
				{
					if(ParentCollection != null)
					{
						for(int i = 0; i < ParentCollection.Count; i++)
						{
							OptionLabel label = ParentCollection[i];
							UIElement element = label.RightControl;
							// Only labels whose right control is a UIButton take part in the
							// group. Other labels are skipped.
							if(element != null && element is UIButton)
							{
								if(label != this)
								{
									if(((UIButton)element).IsPressed)
									{
										((UIButton)element).Check = false;
										label.Invalidate();
									}
								}
								else
								{
									((UIButton)element).Check = true;
									label.Invalidate();
								}
							}
						}
					}
					else
						base.Checked = value;

					// The item redraws after any change, grouped or not.
					Invalidate();
				}
			}
		}
		#endregion

		/// <summary>
		/// Creates a new instance of the <see cref="UIElement"/> class that represents the OptionItem.
		/// </summary>
		protected override UIElement OnCreateElement()
		{
			UIRadioButton rb = new UIRadioButton();
			rb.CheckAlign = Renvaren.Drawing.Alignment.Left;
			rb.IsFocusable = false;
            // The layout size comes from the checked image when one exists, otherwise from the
            // default size. This lets the radio button keep the image's proportions on the right
            // side of the row.
            System.Drawing.Size size = rb.CheckedButtonImage != null ? rb.CheckedButtonImage.Size : rb.DefaultSize;
			// Focus border is removed because the element is not focusable.
			rb.FocusedBackground.BorderThickness = 0;
			rb.Layout = new ElementLayout(HAlignment.Right, VAlignment.Center, Thickness.Empty, size);
			return rb;
		}
	}
}
