using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Collections.Generic;

using Renvaren.Drawing;

namespace Renvaren.UIElements
{

	public class UIBaseElementCollection : System.Collections.CollectionBase
	{
		internal UIControl m_owner;

		#region FUNCTION NAME - ElementCollection
		public UIBaseElementCollection(UIControl owner)
		{
			this.m_owner = owner;
		}
		#endregion


		#region FUNCTION NAME - GetChildIndex
		public int GetChildIndex(UIElement child)
		{
			return List.IndexOf(child);
		}
		#endregion


		#region FUNCTION NAME - IndexOf
		public int IndexOf(UIElement value)
		{
			return List.IndexOf(value);
		}
		#endregion


		#region FUNCTION NAME - Contains
		public bool Contains(UIElement value)
		{
			return List.Contains(value);
		}
		#endregion


		#region FUNCTION NAME - OnInsertComplete
		/// <summary>
		/// Performs additional custom processes after inserting a new element into the <see cref="System.Collections.CollectionBase"/> instance.
		/// </summary>
		/// <param name="index">The zero-based index at which to insert <paramref name="value"/>.</param>
		/// <param name="value">The new value of the element at <paramref name="index"/>.</param>
		/// <since>2.2 SP5</since>
		protected override void OnInsertComplete(int index, object value)
		{
			UIElement element = value as UIElement;
			if (element != null)
			{
				// Uses m_owner before the null check just below, so a collection built with a null
				// owner throws here.
				element.SetContainer(m_owner.ElementContainer, m_owner);
				if (m_owner != null)
					OnElementAdded(element);
			}
			base.OnInsertComplete(index, value);
		}
		#endregion

		#region FUNCTION NAME - OnRemoveComplete
		/// <summary>
		/// Performs additional custom processes when removing a value from the <see cref="System.Collections.CollectionBase"/> instance.
		/// </summary>
		/// <param name="index">The zero-based index at which <paramref name="value"/> can be found.</param>
		/// <param name="value">The value of the element to remove from <paramref name="index"/>.</param>
		/// <since>2.2 SP5</since>
		protected override void OnRemoveComplete(int index, object value)
		{
			UIElement element = value as UIElement;
			if (element != null)
			{
				element.SetContainer(null, null);
				if (m_owner != null)
					OnElementRemoved(element);
			}
			base.OnRemoveComplete(index, value);
		}
		#endregion

		internal virtual void OnElementRemoved(UIElement e)
		{
		}
		internal virtual void OnElementAdded(UIElement e)
		{
		}

		#region FUNCTION NAME - OnClear
		/// <summary>
		/// Performs additional custom processes before clearing the contents of the <see cref="System.Collections.CollectionBase"/> instance.
		/// </summary>
		/// <since>2.2 SP5</since>
		protected override void OnClear()
		{
			// CollectionBase.OnClear runs before the list is emptied, so each element is detached
			// here through the same path as a single removal.
			for (int i = 0; i < Count; i++)
				if (InnerList[i] != null)
					OnRemoveComplete(i, InnerList[i]);
			base.OnClear();
		}
		#endregion


		#region FUNCTION NAME - Copy
		internal static void Copy(UIBaseElementCollection sourceList, int sourceIndex, UIBaseElementCollection destinationList, int destinationIndex, int length)
		{
			// Copies back to front when the destination starts after the source, so overlapping
			// ranges in the same list are not overwritten before they are read. For example,
			// source 2 and destination 3 with length 4 writes index 6 from 5, then 5 from 4, and
			// so on down to 3 from 2.
			if (sourceIndex < destinationIndex)
			{
				sourceIndex += length;
				destinationIndex += length;

				while (length > 0)
				{
					destinationList.InnerList[--destinationIndex] = sourceList.InnerList[--sourceIndex];
					--length;
				}
			}
			else
			{

				// Front-to-back copy covers the case where the destination is at or before the
				// source, which is also safe for overlapping ranges in one list.
				while (length > 0)
				{
					destinationList.InnerList[destinationIndex++] = sourceList.InnerList[sourceIndex++];
					--length;
				}
			}
		}
		#endregion

		#region FUNCTION NAME - DisposeAndClear
		internal void DisposeAndClear()
		{
			// Disposes from the end down, then clears the list, which also detaches each element.
			for (int i = Count - 1; i >= 0; i--)
				((UIElement)InnerList[i]).Dispose();

			Clear();
		}
		#endregion

		#region FUNCTION NAME - SetFlags
		internal void SetFlags(ElementInternalFlags flags, ElementInternalFlags mask)
		{
			for (int i = 0; i < Count; i++)
				((UIElement)InnerList[i]).SetFlags(flags, mask);
		}
		#endregion

		#region FUNCTION NAME - ElementCollection.Draw()
		internal void Draw(UIPaintEventArgs e, Rectangle clientArea)
		{
			Rectangle clip = e.Clip.Rectangle;
			Point pt = clientArea.Location;
			clip.Intersect(clientArea);

			// For a scroll view, children are placed relative to the scroll position moved by the
			// view origin. For example, scroll (0,40) with origin (0,10) moves children up by 50
			// pixels.
			if (m_owner is UIScrollView)
			{
				Point sc = ((UIScrollView)m_owner).ScrollPosition;
				Point vo = ((UIScrollView)m_owner).ViewOrigin;
				sc.Offset(vo.X, vo.Y);
				pt.Offset(-sc.X, -sc.Y);
			}

			for (int i = 0; i < Count; i++)
			{
				UIElement ctrl = (UIElement)InnerList[i];
				if (!ctrl.ElementIsVisible)
					continue;

				Rectangle r = ctrl.Bounds;
				r.Offset(pt.X, pt.Y);
				// Skips children outside the clipped client area so only damaged regions are
				// drawn.
				if (!r.IntersectsWith(clip))
					continue;
				ctrl.DrawElement(e, r.Location);
			}
		}
		#endregion

		#region FUNCTION NAME - OnLayoutUpdated
		internal void OnLayoutUpdated()
		{
			// When the owner is flagged LayoutUpdated, the flag is passed down to every child
			// before it updates.
			bool updateChildToo = m_owner.HasFlags(ElementInternalFlags.LayoutUpdated);
			for (int i = 0; i < Count; i++)
			{
				UIElement child = (UIElement)InnerList[i];
				if (updateChildToo)
					child.SetFlags(ElementInternalFlags.LayoutUpdated, true);

				child.OnLayoutUpdated();
			}
		}
		#endregion



		#region FUNCTION NAME - ElementCollection.GetChildAtPoint()
		internal UIElement GetChildAtPoint(Point pt, GetElementAtPointSkip skipValue)
		{
			// Searches from the end down so the element drawn last, which is on top, is hit first.
			for (int i = Count - 1; i >= 0; i--)
			{
				UIElement ctrl = (UIElement)InnerList[i];
				if (!ctrl.Bounds.Contains(pt.X, pt.Y))
					continue;

				if ((skipValue == GetElementAtPointSkip.Invisible) && !ctrl.ElementIsVisible)
					continue;
				// Disabled skip passes over controls for which IsEnabledVisible is false.
				if ((skipValue == GetElementAtPointSkip.Disabled) && !ctrl.IsEnabledVisible)
					continue;
				if ((skipValue == GetElementAtPointSkip.Transparent) && UIBrush.IsTransparentBrush(ctrl.m_baseAppearance.GetBackground(ElementState.Normal)))
					continue;

				return ctrl;
			}

			return null;
		}
		#endregion

		#region ELEMENT NAME - Scale
		internal void Scale(SizeF factor, BoundsSpecified specified)
		{
			for (int i = 0; i < Count; i++)
			{
				UIElement ctrl = (UIElement)InnerList[i];
				ctrl.Scale(factor, specified);
			}
		}
		#endregion

		#region ELEMENT NAME - ResetForeColor
		internal void ResetForeColor()
		{
			for (int i = 0; i < Count; i++)
			{
				UIElement ctrl = (UIElement)InnerList[i];
				if (ctrl is UIControl)
				{
					ctrl.ResetActualDrawObjects(Internals.DrawObjects.Flags.FontChanged);
					((UIControl)ctrl).ResetForeColor();
				}
			}
		}
		#endregion

		#region ELEMENT NAME - SetContainer
		internal void SetContainer(Renvaren.UIElements.Controls.UIElementControl control, UIControl parent)
		{
			for (int i = 0; i < Count; i++)
				((UIElement)InnerList[i]).SetContainer(control, parent);
		}
		#endregion

		/// <summary>
		/// Non-control elements are skipped. Only children without their own font get the font
		/// change passed down, which carries it recursively through inherited fonts.
		/// </summary>
		internal void OnFontChanged(UIElement fontOwner, Font font)
		{
			for (int i = 0; i < Count; i++)
			{
				UIElement ctrl = (UIElement)InnerList[i];
				if (!(ctrl is UIControl))
					continue;

				ctrl.ResetActualDrawObjects(Internals.DrawObjects.Flags.FontChanged);
				if (ctrl.AutoSize)
					ctrl.ResetAutoSizeValue();
				if (!((UIControl)ctrl).HasOwnFont)
					((UIControl)ctrl).OnFontChanged(fontOwner, font);
			}
		}

		#region SetAppearanceStyle
		public void SetAppearanceStyle(AppearanceStyle style, Color baseColor)
		{
			// Painting is locked while each child restyles so the container does not repaint after
			// every single change.
			Renvaren.UIElements.Controls.UIElementControl container = m_owner.ElementContainer;
			if (container != null)
				container.PaintLocked = true;

			for (int i = 0; i < Count; i++)
				((UIElement)InnerList[i]).SetAppearanceStyle(style, baseColor);

			if (container != null)
				container.PaintLocked = false;
		}
		#endregion

	}



	#region ELEMENT NAME - UIControl
	[Designer(typeof(Renvaren.UIElements.Design.UIControlDesigner), typeof(IDesigner))]
	public class UIControl : UIElement, IBindableElement
	{
		internal string m_displayText;
		private string m_text = string.Empty;

		public UIControl()
		{
		}

		#region ELEMENT NAME - Control.Dispose()
		/// <summary>
		/// Performs application-defined tasks associated with freeing, releasing, or
		/// resetting unmanaged resources.
		/// </summary>
		/// <param name="disposing"><c>true</c> if called by the <see cref="M:IDisposable.Dispose"/> 
		/// method; otherwise, <c>false</c>.</param>
		/// <remarks>
		///	When overriding in a derived class, call the 
		/// <see cref="M:Renvaren.UIElements.UIControl.Dispose"/> method of the base class in
		/// order to ensure that the object is correctly released.  
		/// </remarks>
		protected override void Dispose(bool disposing)
		{
			if (disposing && m_elementBindings != null)
				m_elementBindings.CollectionChanged -= new CollectionChangeEventHandler(OnElementBindingsCollectionChanged);

			m_elementBindings = null;
			m_dataContext = null;
			m_bindingContext = null;
			base.Dispose(disposing);
		}
		#endregion

		#region Text
		[Category("Appearance"), DefaultValue(""), Localizable(true)]
		[System.ComponentModel.Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
		[Bindable(true)]
		public virtual string Text
		{
			get
			{
				return m_text;
			}
			set
			{
				// null and empty strings are treated as different values, so switching between
				// them still raises TextChanged.
				if (m_text == null && value == null)
					return;
				if (m_text != null && value != null && string.Compare(m_text, value) == 0)
					return;

				// Cleared so the displayed text is worked out again from the new value.
				m_displayText = null;
				m_text = value;

				ResetAutoSizeValue();
				OnTextChanged(EventArgs.Empty);
				Invalidate();
			}
		}

		public event EventHandler TextChanged;

		protected virtual void OnTextChanged(EventArgs e)
		{
			if (TextChanged != null)
				TextChanged(this, e);
		}
		#endregion

		#region ELEMENT NAME - DefaultForeBrush
		private static Brush m_defaultForeBrush;

		/// <summary>
		/// Represents the default system brush of the control's foreground.
		/// </summary>
		/// <since>2.2</since>
		public static Brush DefaultForeBrush
		{
			get
			{
				if (m_defaultForeBrush == null)
					m_defaultForeBrush = new SolidBrush(SystemColors.ControlText);
				return m_defaultForeBrush;
			}
		}
		#endregion

		#region ELEMENT NAME - DefaultFont
		// Defaults
		public static Font m_defaultFont;
		public static int m_defaultFontHeight;

		public static Font DefaultFont
		{
			get
			{
				if (m_defaultFont == null)
					m_defaultFont = new Font("Tahoma", 9, FontStyle.Regular);
				return m_defaultFont;
			}
		}
		#endregion

		internal bool HasOwnForeColor
		{
			get
			{
				UIText ownedCollection = m_baseAppearance.NormalStyle.Text;
				if (ownedCollection != null)
					return (ownedCollection.ForeColor.A != 0);
				return false;
			}
		}
		internal bool HasOwnFont
		{
			get
			{
				UIText ownedCollection = m_baseAppearance.NormalStyle.Text;
				// A font that is the same object as the shared default counts as not owned, so it
				// still follows the parent's font.
				return (ownedCollection != null
					&& ownedCollection.Font != null
					&& ownedCollection.Font != m_defaultFont);
			}
		}

		#region Text ForeColor
		[Category("Appearance"), AmbientValue(typeof(Color), "Transparent")]
		public Color ForeColor
		{
			get
			{
				// A transparent colour means inherit: the parent's colour first, then the
				// container's.
				if (m_baseAppearance.NormalStyle.Text.TransparentForeColor)
				{
					if (Parent != null)
						return Parent.ForeColor;
					if (ElementContainer != null)
						return ElementContainer.ForeColor;
				}

				return m_baseAppearance.NormalStyle.Text.ForeColor;
			}
			set
			{
				// Empty is stored as Transparent, the value that marks the colour as inherited.
				if (value.IsEmpty)
					value = Color.Transparent;

				if (m_baseAppearance.NormalStyle.Text.ForeColor != value)
				{
					ResetActualDrawObjects(Internals.DrawObjects.Flags.FontChanged);
					// Copies the shared style before changing it so other elements using the same
					// style are not affected.
					CloneElementStyle();
					m_baseAppearance.NormalStyle.Text.ForeColor = value;
					OnForeColorChanged();
					Invalidate();
				}
			}
		}

		protected virtual void OnForeColorChanged()
		{
		}

		protected virtual bool ShouldSerializeForeColor()
		{
			return !m_baseAppearance.NormalStyle.Text.TransparentForeColor;
		}

		public virtual void ResetForeColor()
		{
			ForeColor = Color.Transparent;
		}

		#endregion

		#region ELEMENT NAME - ForeShadow
		/// <summary>
		/// Represents the foreground shadow color of the control.
		/// </summary>
		/// <since>4.0</since>
		[Category("Appearance"), AmbientValue(typeof(Color), "Empty")]
		public Color ForeShadow
		{
			get
			{
				return m_baseAppearance.NormalStyle.Text.ForeShadow;
			}
			set
			{
				if (value.IsEmpty)
					value = Color.Transparent;

				if (m_baseAppearance.NormalStyle.Text.ForeShadow != value)
				{
					ResetActualDrawObjects(Internals.DrawObjects.Flags.FontChanged);
					CloneElementStyle();
					m_baseAppearance.NormalStyle.Text.ForeShadow = value;
					OnForeColorChanged(); ;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Returns true if the <see cref="ForeShadow"/> property value changed.
		/// </summary>
		/// <returns>
		/// <c>true</c> if foreground shadow color has been changed; otherwise <c>false</c>.
		/// </returns>
		/// <since>2.3</since>
		protected virtual bool ShouldSerializeForeShadow()
		{
			return (m_baseAppearance.NormalStyle.Text.ForeShadow.A != 0);
		}

		/// <summary>
		/// Resets the foreground shadow color to the default value of <see cref="Color.Transparent"/>.
		/// </summary>
		/// <since>2.3</since>
		public virtual void ResetForeShadow()
		{
			ForeShadow = Color.Transparent;
		}
		#endregion


		#region ELEMENT NAME - Font
		/// <summary>
		/// Gets or sets the font of the text displayed by the element.
		/// </summary>
		/// <value>The <see cref="System.Drawing.Font"/> of the text displayed by the element. The 
		/// default is the value of the <see cref="P:System.Windows.Forms.Control.DefaultFont"/> 
		/// property .</value>
		/// <since>2.2</since>
		[Category("Appearance"), AmbientValue((string)null)]
		[Localizable(true)]
		[Description("The font used to display text in the element.")]
		public virtual Font Font
		{
			get
			{
				Font font = null;

				if (m_baseAppearance.NormalStyle.Text.Font == null)
				{
					// Returns right away with the parent's cached height, so the staleness check
					// below is skipped for inherited fonts.
					if (this.Parent != null)
					{
						font = this.Parent.Font;
						m_fontHeight = Parent.FontHeight;
						return font;
					}
					else if (this.ElementContainer != null)
						font = this.ElementContainer.Font;
					if (font == null)
						font = DefaultFont;
				}
				else
				{
					font = m_baseAppearance.NormalStyle.Text.Font;
				}

				// check only after trying to get font so that parent's heights are already calculated
				if (m_fontHeight != 0)
				{
					if (m_fontHeightLast == null || !m_fontHeightLast.IsAlive || m_fontHeightLast.Target != font)
					{
						// font has changed recalculate height
						m_fontHeight = 0;
					}
				}
				return font;
			}
			set
			{
				ResetActualDrawObjects(Internals.DrawObjects.Flags.FontChanged);
				// Draw objects are reset even when the font is unchanged; the change event and the
				// height-cache reset happen only on a real change.
				if (!EqualFonts(m_baseAppearance.NormalStyle.Text.Font, value))
				{
					CloneElementStyle();
					m_baseAppearance.NormalStyle.Text.Font = value;
					m_fontHeight = 0;
					m_fontHeightLast = null;
					OnFontChanged(this, value);
					Invalidate();
				}
			}
		}

		internal static bool EqualFonts(Font a, Font b)
		{
			if (a == null && b == null || a == b)
				return true;

			if (a != null && b != null && a.Equals(b))
				return true;

			return false;
		}

		protected internal virtual void OnFontChanged(UIElement fontOwner, Font font)
		{
			ResetAutoSizeValue();
		}

		protected virtual bool ShouldSerializeFont()
		{
			return (m_baseAppearance.NormalStyle.Text.Font != null);
		}

		/// <summary>
		/// Resets the <see cref="Font"/> property to its default value.
		/// </summary>
		public virtual void ResetFont()
		{
			Font = null;
			m_fontHeight = 0;
			m_fontHeightLast = null;
		}
		#endregion



		#region ELEMENT NAME - UseParentsTextAppearance
		/// <summary>
		/// Specifies that the control uses his parent's text appearance.
		/// </summary>
		/// <since>2.3</since>
		public void UseParentsTextAppearance()
		{
			CloneElementStyle();

			// Resets the text style for states 0 to 3 of ElementState so the control falls back to
			// inherited text appearance.
			for (int state = 0; state < 4; state++)
			{
				UIText collection = m_baseAppearance.GetText((ElementState)state);
				if (collection != null)
					collection.Reset();
			}
			if(Parent != null)
				TextAlignment = Parent.TextAlignment;
			ResetActualDrawObjects(Internals.DrawObjects.Flags.FontChanged);
		}
		#endregion


		protected internal Color DrawForeColor
		{
			get { return ActualDrawObjects.ForeColor; }
		}
		protected internal SolidBrush DrawForeBrush
		{
			get { return ActualDrawObjects.ForeBrush; }
		}
		protected internal Font DrawFont
		{
			get { return ActualDrawObjects.Font; }
		}



		#region ELEMENT NAME - Text alignment
		/// <summary>
		/// Gets or sets the alignment of the text displayed by the element.
		/// </summary>
		/// <value>A <see cref="Alignment"/> that specifies the alignment of the text 
		/// displayed by the element.</value>
		/// <since>4.0</since>
		[Category("Appearance")]
		public virtual Alignment TextAlignment
		{
			get { return m_textAlignment; }
			set
			{
				if (m_textAlignment != value)
				{
					m_textAlignment = value;
					// Repaint is skipped while a style is set up or applied, since style
					// application repaints on its own.
					if (!HasFlags(ElementInternalFlags.StyleInitialized | ElementInternalFlags.StyleApplying))
						Invalidate();
				}

			}
		}

		protected virtual bool ShouldSerializeTextAlignment()
		{
			return (TextAlignment != (Alignment.Leading | Alignment.Middle));
		}
		public virtual void ResetTextAlignment()
		{
			TextAlignment = Alignment.Leading | Alignment.Middle;
		}
		#endregion

		internal Alignment m_textAlignment = Alignment.Leading | Alignment.Middle;


		#region ELEMENT NAME - FontHeight
		private int m_fontHeight;
		private System.WeakReference m_fontHeightLast;
		/// <summary>
		/// Height of the Font.
		/// </summary>
		/// <since>2.2</since>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int FontHeight
		{
			get
			{
				// Zero means not measured yet. The style's own height is used first; otherwise the
				// height of "Q" in the resolved font is measured. The font is held by a
				// WeakReference so the cache does not keep it alive.
				if (m_fontHeight == 0)
				{
					if ((m_fontHeight = m_baseAppearance.NormalStyle.Text.FontHeight(ElementContainer)) > 0)
						m_fontHeightLast = new WeakReference(m_baseAppearance.NormalStyle.Text.Font);
					else
					{
						Font font = Font;
						if (font == null)
							font = DefaultFont;
						m_fontHeightLast = new WeakReference(font);
						m_fontHeight = MeasureString("Q", font).Height;
					}
				}
				return m_fontHeight;
			}
		}
		#endregion

		#region ELEMENT NAME - MeasureString(string str)
		/// <summary>
		/// Gets length of text.
		/// </summary>
		/// <param name="str">String.</param>
		/// <returns></returns>
		/// <since>2.2</since>
		public Size MeasureString(string str)
		{
			Font font = Font;
			return MeasureString(str, font != null ? font : DefaultFont);
		}

		private Size MeasureString(string str, Font font)
		{
			UIElement element;
			Renvaren.UIElements.Controls.UIElementControl control = ElementContainer;
			if (control == null)
			{
				// Walks up the parents until one has an ElementContainer, to measure with that
				// window's Graphics.
				for (element = this.Parent; control == null && element != null; control = element.ElementContainer, element = element.Parent);
			}

			if (control != null && !control.IsDisposed)
			{
				using (Graphics gr = control.CreateGraphics())
				{
					return GraphicsEx.MeasureString(gr, str, font, false);
				}
			}
			else
			{
				// With no live container, screen graphics are used instead; Size.Empty is returned
				// when those are unavailable as well.
				using (ScreenGraphics sg = new ScreenGraphics())
				{
					if (sg != null && sg.Graphics != null)
						return GraphicsEx.MeasureString(sg.Graphics, str, font, false);
				}
				return Size.Empty;

			}
		}

		#endregion

		#region ELEMENT NAME - MeasureString(Graphics gr, string str, int maxWidth)
		/// <summary>
		/// Gets length of text.
		/// </summary>
		/// <param name="gr">Graphics.</param>
		/// <param name="str">String.</param>
		/// <param name="maxWidth">Max width of the text.</param>
		/// <returns></returns>
		/// <since>2.2</since>
		public Size MeasureString(Graphics gr, string str, int maxWidth)
		{
			Font font = Font;
			return GraphicsEx.MeasureString(gr, str, font != null ? font : DefaultFont, maxWidth);
		}
		#endregion

		#region ELEMENT NAME - MeasureString(Graphics gr, string str)
		/// <summary>
		/// Gets length of text.
		/// </summary>
		/// <param name="gr">Graphics.</param>
		/// <param name="str">String.</param>
		/// <returns></returns>
		/// <since>2.2</since>
		public Size MeasureString(Graphics gr, string str)
		{
			Font font = Font;
			return GraphicsEx.MeasureString(gr, str, font != null ? font : DefaultFont, false);
		}
		#endregion

		#region ELEMENT NAME - DrawString
		protected void DrawString(Graphics gx, string txt, Rectangle rect, Brush foreBrush)
		{
			ActualDrawObjects.DrawString(this, gx, txt, rect, foreBrush, m_textAlignment);
		}
		protected void DrawString(Graphics gx, string txt, Rectangle rect, DrawStringOptions drawOptions)
		{
			ActualDrawObjects.DrawString(this, gx, txt, rect, m_textAlignment, drawOptions);
		}
		protected void DrawString(Graphics gx, string txt, Rectangle rect)
		{
			ActualDrawObjects.DrawString(this, gx, txt, rect, m_textAlignment, 0);
		}
		#endregion

		#region Text Appearance
		internal UIText SetUIText(ElementState state, UIText newTxt)
		{
			CloneElementStyle();
			UIText oldTxt;
			// The old text style is disposed before it is replaced. The handler is attached only
			// once per UIText.
			if ((oldTxt = m_baseAppearance.GetText(state)) != null)
				oldTxt.Dispose();
			m_baseAppearance.SetText(state, newTxt);
			if (!newTxt.HasPropertyChangedEvent)
				newTxt.PropertyChanged += new UITextEventHandler(OnForegroundChanged);
			return newTxt;
		}

		/// <summary>
		/// Perform the change of text color.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// <since>2.2</since>
		protected virtual void OnForegroundChanged(object sender, UITextEventArgs e)
		{
			ResetActualDrawObjects(Internals.DrawObjects.Flags.FontChanged);
			Invalidate();
		}
		#endregion

		#region Disabled Focused Text Appearance and Color

		/// <summary>
		///  Gets or sets the text color of the control when it has focus.
		/// </summary>
		/// <value>A <see cref="Color"/> that represents the color of text.</value>
		/// <since>2.3</since>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Color FocusedForeColor
		{
			get
			{
				UIText collection = m_baseAppearance.GetText(ElementState.Focused);
				if (collection == null)
					return ForeColor;
				return collection.ForeColor;
			}
			set
			{
				if (FocusedForeColor != value)
					FocusedText.ForeColor = value;
			}
		}

		/// <summary>
		///  Contain text appearance properties of the control when it has focus.
		/// </summary>
		/// <value>An <see cref="UIText"/> that holds text appearance properties.</value>
		/// <since>4.0</since>
		[Category("Appearance - Focused/Disabled/Pressed")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UIText FocusedText
		{
			get
			{
				UIText collection = m_baseAppearance.GetText(ElementState.Focused);
				// A new UIText is created when there is none or when the appearance belongs to
				// another element, so edits never change a shared style.
				if (collection == null || m_baseAppearance.Owner != this)
					collection = SetUIText(ElementState.Focused, new UIText());
				return collection;
			}
			set
			{
				SetUIText(ElementState.Focused, value);
				Invalidate();
			}
		}

		/// <summary>
		/// Returns true if the <see cref="FocusedText"/> property should be persisted.
		/// </summary>
		/// <returns>
		/// <c>true</c> if the <see cref="FocusedText"/> property should be persisted; otherwise,
		/// <c>false</c>.
		/// </returns>
		protected virtual bool ShouldSerializeFocusedText()
		{
			return FocusedText != null && !FocusedText.IsEmpty;
		}

		/// <summary>
		/// Resets the <see cref="FocusedText"/> property to its default value.
		/// </summary>
		/// <since>4.0</since>
		public void ResetFocusedText()
		{
			if (FocusedText != null)
				FocusedText.Reset();
		}

		/// <summary>
		///  Contain text appearance properties of the disabled control.
		/// </summary>
		/// <value>An <see cref="UIText"/> that holds text appearance properties.</value>
		/// <since>4.0</since>
		[Category("Appearance - Focused/Disabled/Pressed")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UIText DisabledText
		{
			get
			{
				UIText collection = m_baseAppearance.GetText(ElementState.Disabled);
				if (collection == null || m_baseAppearance.Owner != this)
					collection = SetUIText(ElementState.Disabled, new UIText());
				return collection;
			}
			set
			{
				SetUIText(ElementState.Disabled, value);
				Invalidate();
			}
		}


		/// <summary>
		/// Returns true if the <see cref="DisabledText"/> property should be persisted.
		/// </summary>
		/// <returns>
		/// <c>true</c> if the <see cref="DisabledText"/> property should be persisted; otherwise,
		/// <c>false</c>.
		/// </returns>
		protected virtual bool ShouldSerializeDisabledText()
		{
			return DisabledText != null && !DisabledText.IsEmpty;
		}
		/// <summary>
		/// Resets the <see cref="DisabledText"/> property to its default value.
		/// </summary>
		/// <since>4.0</since>
		public void ResetDisabledText()
		{
			if (DisabledText != null)
				DisabledText.Reset();
		}


		/// <summary>
		/// Gets or sets the text color of the disabled control.
		/// </summary>
		/// <value>A <see cref="Color"/> that holds text color.</value>
		/// <since>2.3</since>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Color DisabledForeColor
		{
			get
			{
				UIText collection = m_baseAppearance.GetText(ElementState.Disabled);
				if (collection == null)
					return ForeColor;
				return collection.ForeColor;
			}
			set
			{
				if (DisabledForeColor != value)
					DisabledText.ForeColor = value;
			}
		}
		#endregion


		protected internal override void OnApplyStyle(Themes.UIStyle style)
		{
			TextAlignment = style.m_textAlignment;
			base.OnApplyStyle(style);
		}

		#region Data
		// Data variables
		private object m_dataContext;
		private ElementBindingsCollection m_elementBindings;
		private BindingContext m_bindingContext;
		private bool m_bBindingContextChanging;

		/// <summary>
		///  Gets or sets the object whose members the control's <see cref="UIControl.DataBindings"/> binds to.
		/// </summary>
		/// <value>The object to bind to.</value>
		[Category("Data")]
		[Editor("System.Windows.Forms.Design.DataSourceListEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(UITypeEditor))]
		[Description("Indicates the source of data for the element.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public virtual object DataContext
		{
			get
			{
				if (m_dataContext != null)
					return m_dataContext;
				else if (Parent != null)
					return Parent.GetDataContext();
				return null;
			}
			set
			{
				SetDataContext(value, false);
			}
		}

		/// <summary>
		/// Returns true if the <see cref="DataContext"/> property should be persisted.
		/// </summary>
		/// <returns>
		/// <c>true</c> if the <see cref="DataContext"/> property should be persisted; otherwise,
		/// <c>false</c>.
		/// </returns>
		protected virtual bool ShouldSerializeDataContext()
		{
			return (m_dataContext != null);
		}

		/// <summary>
		/// Resets the <see cref="DataContext"/> property to its default value.
		/// </summary>
		public virtual void ResetDataContext()
		{
			DataContext = null;
		}

		protected virtual object GetDataContext()
		{
			return DataContext;
		}

		/// <summary>
		/// force lets the BindingContext change path rerun the update with the same object. Change
		/// notification and repaint happen only once a BindingContext can be resolved.
		/// </summary>
		private void SetDataContext(object value, bool force)
		{
			if (m_dataContext != value || force)
			{
				m_dataContext = value;

				ResetAutoSizeValue();
				SetFlags(ElementInternalFlags.LayoutUpdated, true);

				if (this.BindingContext != null)
				{
					OnDataContextChanged(EventArgs.Empty);
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets the collection of data-binding objects for this element.
		/// </summary>
		/// <value>An <see cref="ElementBindingsCollection"/> that contains
		/// all of <see cref="ElementBinding"/> objects for the <see cref="UIControl"/>.</value>
		[Category("Data")]
		[ParenthesizePropertyName(true)]
		[Description("This collection holds all the bindings of properties of this element to data sources.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[RefreshProperties(RefreshProperties.All)]
		public ElementBindingsCollection DataBindings
		{
			get
			{
				if (m_elementBindings == null)
				{
					m_elementBindings = new ElementBindingsCollection(this);
					m_elementBindings.CollectionChanged += new CollectionChangeEventHandler(OnElementBindingsCollectionChanged);
				}
				return m_elementBindings;
			}
		}

		/// <summary>
		/// Returns true if the <see cref="DataBindings"/> property should be persisted.
		/// </summary>
		/// <returns>
		/// <c>true</c> if the <see cref="DataBindings"/> property should be persisted; otherwise,
		/// <c>false</c>.
		/// </returns>
		protected virtual bool ShouldSerializeDataBindings()
		{
			return (m_elementBindings != null && m_elementBindings.Count > 0);
		}

		/// <summary>
		/// Gets or sets the <see cref="System.Windows.Forms.BindingContext"/>.
		/// </summary>
		/// <value>A <see cref="System.Windows.Forms.BindingContext"/> that specifies the 
		/// <b>BindingContext</b> of the element.</value>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual BindingContext BindingContext
		{
			// Resolution order is this control's own context, then the parent's when both share
			// the same template state, then the container's for non-templates.
			get
			{
				if (m_bindingContext != null)
					return m_bindingContext;

				if (this.Parent != null)
				{
					// When template state differs from the parent's, the parent's context is not
					// shared; a new one is created and stored on this control.
					if (this.IsTemplate == Parent.IsTemplate)
						return Parent.BindingContext;
					else if (m_bindingContext == null)
					{
						BindingContext new_bc = new BindingContext();
						this.BindingContext = new_bc;
					}
				}

				if (!this.IsTemplate && ElementContainer != null)
					return ElementContainer.BindingContext;

				return m_bindingContext;
			}
			set
			{
				if (m_bindingContext != value)
				{
					m_bindingContext = value;
					OnBindingContextChanged(EventArgs.Empty);
				}
			}
		}

		protected internal virtual Rectangle GetElementArea(UIElement element)
		{
			Rectangle area = ContentRectangle;
			return new Rectangle(0, 0, area.Width, area.Height);
		}

		/// <summary>
		/// Called then the <see cref="UIControl.DataContext"/> was changed.
		/// </summary>
		/// <param name="e"></param>
		/// <since>2.2</since>
		protected virtual void OnDataContextChanged(EventArgs e)
		{
			UpdateBindings();

			// Panels pass the change on to the children that share this data context.
			if (this is UIPanel)
			{
				// Fire to all controls sharing same DataContext/default
				object dataContext = DataContext;
				UIPanel panel = (UIPanel)this;
				UIElementCollection children = panel.Children;
				if (children != null)
				{
					for (int i = 0; i < children.Count; i++)
					{
						UIControl child = children[i] as UIControl;
						if (child != null && child.DataContext == dataContext)
							child.OnDataContextChanged(e);
					}
				}
			}
		}

		public event EventHandler BindingContextChanged;

		protected internal virtual void OnBindingContextChanged(EventArgs e)
		{
			// Guard against re-entry: SetDataContext and the child notifications below can lead
			// back to this method for the same control.
			if (m_bBindingContextChanging)
				return;

			m_bBindingContextChanging = true;

			// Forces a refresh of the data context so bindings resolve against the new
			// BindingContext even when the context object itself is unchanged.
			if (m_dataContext != null)
				SetDataContext(m_dataContext, true);

			UpdateBindings();

			if (BindingContextChanged != null)
				BindingContextChanged(this, e);

			if (this is UIPanel)
			{
				UIPanel panel = (UIPanel)this;
				UIElementCollection children = panel.Children;
				if (children != null)
				{
					for (int i = 0; i < children.Count; i++)
					{
						UIControl child = children[i] as UIControl;
						if (child != null)
							child.OnParentBindingContextChanged(e);
					}
				}
			}
			// The flag is not reset if a handler throws, which leaves later binding-context
			// changes ignored for this control.
			m_bBindingContextChanging = false;
		}

		/// <summary>
		/// Children with their own BindingContext keep it; only those that inherit one are
		/// refreshed.
		/// </summary>
		protected internal virtual void OnParentBindingContextChanged(EventArgs e)
		{
			if (m_bindingContext == null)
				OnBindingContextChanged(e);
		}

		private void OnElementBindingsCollectionChanged(object sender, CollectionChangeEventArgs e)
		{
			// Only new bindings are attached at once, and only when a DataContext can already be
			// resolved; the rest bind when the context changes.
			object dataContext = DataContext;
			if (dataContext != null
				&& e.Action == CollectionChangeAction.Add
				&& e.Element is ElementBinding)
			{
				((ElementBinding)e.Element).BindTo(dataContext);
			}
		}

		protected override void OnParentChanged(EventArgs e)
		{
			// Without a container the binding context cannot be resolved yet, so it is not
			// refreshed.
			if (ElementContainer != null)
				OnParentBindingContextChanged(e);
			base.OnParentChanged(e);
		}

		private void UpdateBindings()
		{
			if (m_elementBindings != null)
				m_elementBindings.UpdateDataBindings(DataContext);
		}
		#endregion

		#region Validation

		public event CancelEventHandler Validating;
		public event EventHandler Validated;

		protected internal override void OnLostFocus()
		{
			base.OnLostFocus();
			DoValidation();
		}

		internal bool m_fSkipValidation;

		/// <summary>
		/// Runs Validating then Validated once per focus loss; m_fSkipValidation guards against
		/// re-entry while handlers run or focus moves back, and is always cleared in the finally
		/// block. Returns false only when a Validating handler sets Cancel.
		/// </summary>
		internal bool DoValidation()
		{
			if (!m_fSkipValidation)
			{
				m_fSkipValidation = true;
				try
				{
					if (Validating != null)
					{
						CancelEventArgs e = new CancelEventArgs();
						Validating(this, e);

						if (e.Cancel)
						{
							// On cancel, the element that just received focus is told to skip its
							// own validation, so pulling focus back here does not make it validate
							// in turn and start a loop between the two.
							UIControl focusedCtrl = this.ElementContainer != null ? this.ElementContainer.FocusedElement as UIControl : null;
							if (focusedCtrl != null)
								focusedCtrl.m_fSkipValidation = true;

							// Restore focus
							this.Focus();
							if (focusedCtrl != null)
								focusedCtrl.m_fSkipValidation = false;

							// Cleared before returning so the next focus loss validates again; the
							// finally block would clear it anyway.
							m_fSkipValidation = false;
							return false;
						}
					}

					// Kept set while Validated runs so a handler that moves focus does not start a
					// nested validation of this control.
					m_fSkipValidation = true;
					if (Validated != null)
						Validated(this, EventArgs.Empty);
				}
				finally
				{
					m_fSkipValidation = false;
				}

			}

			return true;
		}
		#endregion

		#region Apperance SetDefaultAppearance
		internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
		{
			if (p.AppearanceStyle != Renvaren.UIElements.AppearanceStyle.Default)
				p.SetForeColor(ElementState.Disabled, colors.DisabledText);
		}

		internal override void SetDefaultAppearance(UIElementAppearance p, Renvaren.UIElements.Themes.UIStyle style)
		{
			p.SetForeColor(ElementState.Disabled, style.Colors.DisabledText);
		}

		internal override void AddAppearanceEvents(UIElementAppearance appearance, ElementState state)
		{
			UIText collection = appearance.GetText(state);
			if (collection != null && !collection.HasPropertyChangedEvent)
				collection.PropertyChanged += new UITextEventHandler(OnForegroundChanged);
			base.AddAppearanceEvents(appearance, state);
		}
		internal override void RemoveAppearanceEvents(UIElementAppearance appearance, ElementState state)
		{
			UIText collection = appearance.GetText(state);
			if (collection != null && collection.HasPropertyChangedEvent)
				collection.PropertyChanged -= new UITextEventHandler(OnForegroundChanged);
			base.RemoveAppearanceEvents(appearance, state);
		}
		#endregion
	}
	#endregion

}
