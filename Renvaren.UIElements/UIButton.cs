using System;
using System.Drawing;
using System.Resources;
using System.ComponentModel;
using System.Windows.Forms;
using Renvaren.Drawing;
using Renvaren.Controls.CommonControls;
using Renvaren.UIElements.Themes;

namespace Renvaren.UIElements
{
	/// <summary>
    /// UIButton is a user interface element that handles user input.
	/// </summary>
    public class UIButton : UILabel
	{
		/// <summary>
		/// Shared by every UIButton instance, so only one press can be tracked at a time; it holds
		/// the pressed state from mouse-down so a cancelled mouse-up can restore it.
		/// </summary>
		static bool bOldCheck;
		/// <summary>
		/// Content shift applied while pressed, scaled for the screen DPI.
		/// </summary>
		int m_pressedContentOffset = Constants.DPIScaleX(1);
		
        /// <summary>
        /// Initializes a new instance of the <see cref="UIButton"/> class.
        /// </summary>
		public UIButton() {
			// Buttons can be moved and resized by the layout.
			m_layoutRules = LayoutBehaviorRules.MoveableAndSizeable;
			// Turns on focus and content clipping and turns off transparent mouse handling and
			// auto-size mode in one call; the second argument is the mask of flags being set.
			this.SetFlags(ElementInternalFlags.IsFocusable | ElementInternalFlags.ClipContent,
				ElementInternalFlags.IsFocusable | ElementInternalFlags.ClipContent | ElementInternalFlags.TransparentMouse | ElementInternalFlags.AutoSizeMode);
		}
		/// <summary>
		/// Gets the default size of the element.
		/// </summary>
        protected internal override Size DefaultSize {
			get { return new Size(80,20); }
		}
        /// <summary>
        /// Gets a brush that defines style of button if pressed.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Category("Appearance - Focused/Disabled/Pressed"), Description("Define background brush for pressed button")]
        public UIBrush PressedBackground {
			get {
				// Creates a pressed brush when none exists or the appearance belongs to another
				// element, so edits made through this getter never change a shared appearance.
				UIBrush brush = this.m_baseAppearance.GetBackground( ElementState.Pressed );
				if( brush == null || m_baseAppearance.Owner != this ) {
					brush = this.SetBackground( ElementState.Pressed );
				}
				return brush;
			}
		}

		/// <summary>
		/// This method is called by Windows.Forms to see whether the PressedBackground property should be serialized.
		/// </summary>
		/// <returns>A value indicating whether PressedBackground property's value should be serialized.</returns>
		protected virtual bool ShouldSerializePressedBackground() {
			// The getter above never returns null, so this depends only on whether the pressed
			// brush holds any settings.
			return this.PressedBackground != null && !this.PressedBackground.IsEmpty;
		}

		/// <summary>
		/// Resets the PressedBackground value to its default state.
		/// </summary>
		public void ResetPressedBackground() {
			if( this.PressedBackground != null ) {
				// Clears the brush in place rather than removing it, so the appearance keeps its
				// pressed entry and listeners are notified.
				this.PressedBackground.MakeNULL();
			}
		}

        /// <summary>
        /// Gets or sets the <see cref="UIText"/> for the button when the button is in pressed state.
        /// </summary>
        /// <value>The <see cref="UIText"/> for the pressed button.</value>
        [Category("Appearance - Focused/Disabled/Pressed")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UIText PressedText {
			get {
				UIText text = this.m_baseAppearance.GetText(ElementState.Pressed); 
				// Same copy-on-read rule as PressedBackground: a foreign or missing pressed text
				// is replaced by a new one owned by this element.
				if( text == null || m_baseAppearance.Owner != this) {
					text = this.SetUIText(ElementState.Pressed, new UIText());
				}
				return text;
			}
			set {
				this.SetUIText(ElementState.Pressed, value);
				this.Invalidate();
			}
		}

		/// <summary>
		/// This method is called by Windows.Forms to see whether the PressedText property should be serialized.
		/// </summary>
		/// <returns>A value indicating whether PressedText property's value should be serialized.</returns>
		protected virtual bool ShouldSerializePressedText() {
			return this.PressedText != null && !this.PressedText.IsEmpty;
		}

		/// <summary>
		/// Resets the PressedText value to its default state.
		/// </summary>
		public void ResetPressedText() {
			if( this.PressedText != null ) {
				this.PressedText.Reset();
			}
		}

        /// <summary>
        /// Gets the image that is displayed on the pressed button element.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Category("Appearance - Focused/Disabled/Pressed"), Description("Gets or sets the image that is displayed on the pressed button element.")]
		public UIIcon PressedImage {
			get {
				return this.GetUIIcon(ElementState.Pressed);
			}
		}	

		/// <summary>
		/// This method is called by Windows.Forms to see whether the PressedImage property should be serialized.
		/// </summary>
		/// <returns>A value indicating whether PressedImage property's value should be serialized.</returns>
		protected virtual bool ShouldSerializePressedImage() {
			// No state images means no pressed image to persist.
			if( m_stateImages == null ) {
				return false;
			}
			return this.m_stateImages.ShouldSerializeImage(ElementState.Pressed);
		}

		/// <summary>
		/// Resets the PressedImage value to its default state.
		/// </summary>
		public void ResetPressedImage() {
			if( m_stateImages != null ) {
				// The handler is passed so the icon collection can detach the change callback it
				// registered for the pressed icon.
				m_stateImages.ResetIcon(ElementState.Pressed, new EventHandler(this.OnStateIconPropertyChanged));
			}
		}

		/// <summary>
		/// Gets a value indicating whether the button is in a pressed state.
		/// </summary>
		/// <value>true if the button is pressed; otherwise, false.</value>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsPressed {
			get { 
				return HasFlags(ElementInternalFlags.Pressed);
			}
		}

		/// <summary>
        /// Sets a value indicating whether the button is in a 'checked' state.
		/// </summary>
		/// <value>true if the button is 'checked'; otherwise, false.</value>
		public bool Check {
			set { 
				// SetFlags returns true only when the flag actually changed, so redraw happens
				// only on a real state change.
				if (this.SetFlags(ElementInternalFlags.Pressed, value)) {
					ResetActualDrawObjects(Renvaren.UIElements.Internals.DrawObjects.Flags.DrawChanged);
					Invalidate();
				}
			}
		}

        /// <summary>
        /// Gets or sets a value indicating whether the button is in a 'checked' state automatically.
        /// </summary>
        /// <value>true if the button changes its checked state when clicked; otherwise, false.</value>
        [Category("Behavior"), Description("Causes the check box to automatically change state when clicked.")]
        public bool AutoCheck {
			get { 
				return HasFlags(ElementInternalFlags.AutoCheck);
			}
			set {
				if (this.SetFlags(ElementInternalFlags.AutoCheck, value)) {
					this.Invalidate();
				}
			}
		}

        /// <summary>
        /// Gets or sets the <see cref="PressedContentOffset "/> value.
        /// </summary>
        /// <value>The <see cref="PressedContentOffset "/> value.</value>
        [Description("Causes the button moves its content on pressed state."), Category("Behavior")]
        public int PressedContentOffset {
			get { return m_pressedContentOffset; }
			set { 
				m_pressedContentOffset = value;
			}
		}

		/// <summary>
		/// Called internaly to fireup IsPressed property.
		/// </summary>
		/// <returns>True of the PresedButton Property chnge.</returns>
		protected virtual bool PerformCheck() {
			// Toggles the pressed flag and returns the new state.
			this.Check = !IsPressed;
			return IsPressed;
		}

		/// <summary>
		/// Generates a click call for the UIButton.
		/// </summary>
		public virtual void PerformClick() {
			// Hidden or disabled buttons ignore programmatic clicks.
			if (this.Visible && Enabled){
				if( ElementContainer != null ){
					UIControl focusedControl = ElementContainer.FocusedElement as UIControl;
					// If the focused control fails validation, the click is dropped so focus
					// cannot leave an invalid field through this button.
					if( focusedControl != null && !focusedControl.DoValidation() ){
						return;
					}
				}
				this.OnClick(new UIMouseEventArgs(this));
			}
		}
	
		/// <summary>
		/// Paints the UIButton on the specified display surface.
		/// </summary>
		/// <param name="e">UIPaintEventArgs which provides painting routines.</param>
		/// <param name="rect">A Rectangle specifying the area to paint.</param>
		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect) {
			if (IsPressed) {
				// Moves content down and right by the offset to show the pressed look; with the
				// default offset of 1 the content moves to (x+1, y+1).
				rect.X += m_pressedContentOffset;
				rect.Y += m_pressedContentOffset;
			}
			this.OnDrawImageAndText(e, rect, this.DisplayText, this.ImageToDraw);
		}

		/// <summary>
		/// Raises the MouseDown event.
		/// </summary>
		/// <param name="e">A MouseArgs that contains the event data.</param>
		protected internal override void OnMouseDown(UIMouseEventArgs e) {
			// Records the state before the press so OnMouseUp can undo it if the release is
			// cancelled.
			bOldCheck = IsPressed;
			// Non-auto-check buttons show pressed only while held; auto-check buttons change state
			// on release.
			if (!this.AutoCheck)
				this.Check = true;
			// Forces an immediate repaint so the pressed look appears before the base handlers
			// run.
			Update();
			
			base.OnMouseDown(e);
		}

	    /// <summary>
		/// Raises the MouseUp event.
		/// </summary>
        /// <param name="e">A <see cref="UIMouseEventArgs"/> that contains the event data.</param>
		protected internal override void OnMouseUp(UIMouseEventArgs e) {
			if (e.UpEventCanceled) {
				// A cancelled release, for example when the pointer moves off the button, restores
				// the state from before the press.
				this.Check = bOldCheck;
			} else if (!AutoCheck) {
				this.Check = false;
			} else {
				// Auto-check buttons toggle on release, so a click switches them between checked
				// and unchecked.
				this.PerformCheck();	
			}
			Update();
			base.OnMouseUp(e);
		}

		/// <summary>
		/// Raises the UIControl.KeyDown event.
		/// </summary>
		/// <param name="e">A KeyEventArgs that contains the event data.</param>
		protected override void OnKeyDown(KeyEventArgs e) {
			base.OnKeyDown(e);
			// Does nothing if a base handler or subscriber has already consumed the key.
			if (e.Handled)
				return;
			switch (e.KeyCode) {
				case Keys.Return:
				case Keys.Space:
					if (!this.AutoCheck) {
						this.Check = true;
					}
					// Marks Return and Space handled on key-down so other handlers don't act on
					// them too; the click fires on key-up.
					e.Handled = true;
					break;
				default:
					break;
			}
		}

		/// <summary>
		/// Raises the UIControl.KeyUp event.
		/// </summary>
		/// <param name="e">A KeyEventArgs that contains the event data.</param>
		protected override void OnKeyUp(KeyEventArgs e) {
			base.OnKeyUp(e);
			if (e.Handled)
				return;
			switch (e.KeyCode) {
				case Keys.Return:
				case Keys.Space:
					if (!this.AutoCheck) {
						this.Check = false;
					} else {
						// Mirrors the mouse release: momentary buttons pop back up, auto-check
						// buttons toggle.
						this.PerformCheck();
					}
					// Keyboard activation still goes through the visibility, enabled and
					// validation checks in PerformClick.
					this.PerformClick();
					e.Handled = true;
					break;
				default:
					break;
			}
		}

		internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors) {
			// The default appearance style is left alone; only a non-default style applies the
			// button colours.
			if (p.AppearanceStyle != AppearanceStyle.Default) {
				p.SetButtonApparence(colors, -1);
			}
		}
		internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style) {
			// ---- preset default properties for the button ----
			p.SetButtonApparence(style.Colors, 1);
			// A negative radius in the style means the current corner radius is kept.
			if (style.Colors.RoundCornerRadius >= 0) {
				m_roundedCornerRadius = (short)style.Colors.RoundCornerRadius;
			}
			TextAlignment = Renvaren.Drawing.Alignment.Default;
			// ----- end ----
		}
	}// class
}
