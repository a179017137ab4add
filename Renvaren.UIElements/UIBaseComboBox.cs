/*
 * Implements a combo box control made of a content element and a right-aligned arrow element, plus
 * a drop-down shown in a popup window. Derived classes supply the content and the drop-down
 * through CreateContentElement and CreateDropDownContent; the properties create both on first
 * access. A press on the arrow, or anywhere in DropDownList style, marks the arrow pressed.
 * Releasing the mouse while the arrow is still pressed sets DroppedDown, which raises cancellable
 * events, positions the popup on the screen under the control and captures the mouse. A click
 * outside the popup, or the popup losing activation, closes it again. SetSizes keeps the arrow
 * width and the content layout in step whenever size, layout, scale or ArrowElementWidth change.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Renvaren.Drawing;
using Renvaren.UIElements.Themes;
using Renvaren.UIElements.Internals;
using static Renvaren.UIElements.Internals.DrawObjects;
using Renvaren.UIElements.Controls;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Base class for combo boxes; both factory methods return null here, so the content and
	/// drop-down come only from overrides in derived classes.
	/// </summary>
	public class UIBaseComboBox : UIControl
	{
		/// <summary>
		/// Size written straight into m_layout by SetDefaultAppearance; DefaultSize reports 120x23
		/// instead.
		/// </summary>
		private static Size m_defaultComboBoxSize = new Size(120, 20);

		/// <summary>
		/// Padding assigned by SetDefaultAppearance together with the default size.
		/// </summary>
		private static Thickness m_defaultComboBoxPadding = new Thickness(2, 0, 0, 0);

		/// <summary>
		/// Cap for the auto-sized arrow width in unscaled units; the field below scales it for the
		/// current DPI.
		/// </summary>
		const int DEFAULT_MAX_ARROW_ELEMENT_WIDTH = 30;

		private UIArrowElement _ArrowElement;

		/// <summary>
		/// Auto width is the smaller of the inner height and this cap, e.g. Height 23 with
		/// BorderOffset 1 gives 21, which stays under a cap of 30.
		/// </summary>
		private int m_maxArrowElementWidth = Constants.DPIScaleX(DEFAULT_MAX_ARROW_ELEMENT_WIDTH);
		
		/// <summary>
		/// Any value of 0 or less means auto width, because every use tests m_buttonWidth &gt; 0.
		/// </summary>
		private int m_buttonWidth = -1;

		/// <summary>
		/// In DropDownList style the whole control acts as the button; in DropDown style only the
		/// arrow opens the list and the content takes mouse and keys.
		/// </summary>
		private UIComboBoxStyle _DropDownStyle = UIComboBoxStyle.DropDownList;

		/// <summary>
		/// Created together with _DropDownContainer in the DropDownContainer getter; its visibility
		/// is what DroppedDown reports.
		/// </summary>
		private PopupWindow _DropDownPopup;

		private UIControl _ContentElement;

		private UIControl _DropDownContent;

		/// <summary>
		/// Wraps _DropDownContent for the popup; Dispose disposes the content directly only while
		/// this container has not been created.
		/// </summary>
		private UIElementControl _DropDownContainer;

		private DropDownPosition _DropDownPosition;

		private DropDownAlign _DropDownAlign;

		/// <summary>
		/// The combo itself takes focus and clips to its rounded bounds; the arrow turns focus off
		/// for itself in its own constructor.
		/// </summary>
		public UIBaseComboBox()
		{
			SetFlags(ElementInternalFlags.IsFocusable | ElementInternalFlags.ClipRoundedBounds | ElementInternalFlags.DoNotOptimizePadding, true);
		}

		/// <summary>
		/// Releases the child elements and the popup when disposing; the fields are cleared on both
		/// paths, so nothing keeps referring to them afterwards.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (_ArrowElement != null)
				{
					_ArrowElement.Dispose();
				}
				if (_ContentElement != null)
				{
					_ContentElement.Dispose();
				}
				if (_DropDownContent != null && _DropDownContainer == null)
				{
					_DropDownContent.Dispose();
				}
				if (_DropDownPopup != null)
				{
					_DropDownPopup.Dispose();
				}
			}
			_ArrowElement = null;
			_ContentElement = null;
			_DropDownContent = null;
			_DropDownContainer = null;
			_DropDownPopup = null;
			base.Dispose(disposing);
		}

		protected internal override Size DefaultSize
		{
			get
			{
				return new Size(120, 23);
			}
		}

		/// <summary>
		/// Reaching the children through the getters creates them if needed. A custom arrow width
		/// is scaled and truncated (20 at factor 1.25 becomes 25), while -1 stays auto; SetSizes
		/// then rebuilds both layouts.
		/// </summary>
		protected override void ScaleElement(SizeF factor, BoundsSpecified specified)
		{
			base.ScaleElement(factor, specified);
			ContentElement.Scale(factor, specified);
			DropDownContent.Scale(factor, specified);
			if (m_buttonWidth > 0)
			{
				m_buttonWidth = (int)(m_buttonWidth * factor.Width);
			}
			SetSizes();
		}

		/// <summary>
		/// The getter creates the arrow on first use with the same width rule as SetSizes. The
		/// setter disposes the arrow it replaces, attaches the new one to the container and copies
		/// the disabled state.
		/// </summary>
		[TypeConverter(typeof(Renvaren.UIElements.Design.UIArrowElementConverter)), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Category("DropDown"), Description("")]
		public UIArrowElement ArrowElement
		{
			get
			{
				if (_ArrowElement == null)
				{
					int buttonSize = Height - 2 * BorderOffset;
					int width;
					if (m_buttonWidth > 0) width = m_buttonWidth;
					else width = buttonSize > m_maxArrowElementWidth ? m_maxArrowElementWidth : buttonSize;
					// Assigned through the property so the setter attaches it to the container and
					// sets ParentDisabled.
					ArrowElement = new UIArrowElement() { Layout = new ElementLayout(HAlignment.Right, VAlignment.Stretch, 0, 0, 0, 0, width, buttonSize) };
				}
				return _ArrowElement;
			}
			set
			{
				if (_ArrowElement != value)
				{
					if (_ArrowElement != null)
					{
						_ArrowElement.Dispose();
					}
					_ArrowElement = value;
					if (_ArrowElement != null)
					{
						_ArrowElement.SetContainer(ElementContainer, this);
						_ArrowElement.SetFlags(ElementInternalFlags.ParentDisabled, !Enabled);
					}
				}
			}
		}

		/// <summary>
		/// Forwards to the arrow element (creating it if needed); the arrow also invalidates this
		/// control itself when its color changes.
		/// </summary>
		[Category("Appearance")]
		[Description("Gets or sets color of triangle.")]
		public Color TriangleColor
		{
			get
			{
				return ArrowElement.TriangleColor;
			}
			set
			{
				if (ArrowElement.TriangleColor != value)
				{
					ArrowElement.TriangleColor = value;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// A change takes effect at once, because SetSizes rebuilds the arrow and content layouts
		/// before the repaint.
		/// </summary>
		[Description("Gets or sets width of combo box button. (-1) means auto-sized width."), Category("DropDown")]
		public int ArrowElementWidth
		{
			get
			{
				return m_buttonWidth;
			}
			set
			{
				if (m_buttonWidth != value)
				{
					m_buttonWidth = value;
					SetSizes();
					Invalidate();
				}
			}
		}

		/// <summary>
		/// The content element is reset only while an ElementContainer exists; the getter call
		/// creates it when absent.
		/// </summary>
		public override void ResetForeColor()
		{
			if (ElementContainer != null)
			{
				ContentElement.ResetForeColor();
			}
			base.ResetForeColor();
		}

		/// <summary>
		/// Same rule as ResetForeColor: the content font is reset only once the control is hosted
		/// in an ElementContainer.
		/// </summary>
		public override void ResetFont()
		{
			if (ElementContainer != null)
			{
				ContentElement.ResetFont();
			}
			base.ResetFont();
		}

		/// <summary>
		/// Setting the alignment also passes it to an existing content element, unless HasFlags
		/// reports the style flags set, so values applied during styling stay on this control only.
		/// </summary>
		public override Alignment TextAlignment
		{
			get
			{
				return base.TextAlignment;
			}
			set
			{
				base.TextAlignment = value;
				if (!HasFlags(ElementInternalFlags.StyleInitialized | ElementInternalFlags.StyleApplying) && _ContentElement != null && _ContentElement != null)
				{
					_ContentElement.TextAlignment = value;
				}
			}
		}

		/// <summary>
		/// The getter creates the element from CreateContentElement on first access. The setter
		/// hides and disposes the previous element, then sets up the new one as a template of this
		/// control: it clips, can invalidate the template, and mirrors the disabled state.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public UIControl ContentElement
		{
			get
			{
				if (_ContentElement == null)
				{
					ContentElement = CreateContentElement();
					if (_ContentElement != null && TextAlignment != Alignment.MiddleLeft)
					{
						_ContentElement.TextAlignment = TextAlignment;
					}
				}
				return _ContentElement;
			}
			set
			{
				if (_ContentElement != value)
				{
					if (_ContentElement != null)
					{
						_ContentElement.Visible = false;
						_ContentElement.Dispose();
					}
					_ContentElement = value;
					if (_ContentElement != null)
					{
						_ContentElement.ResetFont();
						_ContentElement.ForeColor = Color.Transparent;
						_ContentElement.RegisterAsTemplate(this);
						_ContentElement.SetFlags(ElementInternalFlags.ClipContent | ElementInternalFlags.CanInvalidateTemplate, ElementInternalFlags.ClipContent | ElementInternalFlags.CanInvalidateTemplate);
						_ContentElement.SetFlags(ElementInternalFlags.ParentDisabled, !Enabled);
						// Gives the content a layout that takes the arrow width into account, so
						// content and arrow share the control's width.
						SetSizes();
						if (_ContentElement != null)
						{
							_ContentElement.TextAlignment = TextAlignment;
						}
						// The element is attached to the container only if it is not already a
						// child of this control.
						if (_ContentElement.Parent != this)
						{
							_ContentElement.SetContainer(ElementContainer, this);
						}
					}
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Created lazily from CreateDropDownContent. A replacement can be vetoed by
		/// OnDropDownContentChanging, is moved into an existing container, and the old content is
		/// not disposed here.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public UIControl DropDownContent
		{
			get
			{
				if (_DropDownContent == null)
				{
					DropDownContent = CreateDropDownContent();
				}
				return _DropDownContent;
			}
			set
			{
				if (value != _DropDownContent && OnDropDownContentChanging())
				{
					_DropDownContent = value;
					if (_DropDownContainer != null)
					{
						_DropDownContainer.UIControl = _DropDownContent;
					}
					OnDropDownContentChanged();
				}
			}
		}

		/// <summary>
		/// The first access builds the hidden container, hooks its mouse-down and capture events,
		/// and creates the popup on ElementContainer. It returns null and creates nothing while
		/// there is no drop-down content.
		/// </summary>
		protected internal virtual UIElementControl DropDownContainer
		{
			get
			{
				if (_DropDownContainer == null)
				{
					UIControl c = DropDownContent;
					if (c == null)
					{
						return null;
					}
					_DropDownContainer = new UIElementControl(c);
					_DropDownContainer.Visible = false;
					_DropDownContainer.MouseDown += OnContainerMouseDown;
					_DropDownContainer.MouseCaptureChanged += OnContainerMouseCaptureChanged;
					_DropDownPopup = new PopupWindow(_DropDownContainer, ElementContainer);
					_DropDownPopup.Deactivated += OnPopupDeactivated;
				}
				return _DropDownContainer;
			}
		}

		/// <summary>
		/// The popup losing activation, for example when another window is clicked, closes the
		/// drop-down.
		/// </summary>
		private void OnPopupDeactivated(object sender, EventArgs e)
		{
			DroppedDown = false;
		}

		/// <summary>
		/// True only while the popup exists and is visible. Setting a new value runs DroppingDown
		/// or DropDownClosing first, and a cancel leaves everything unchanged. DropDown and
		/// DropDownClosed are raised only after the popup has changed, so handlers already see the
		/// new state.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public bool DroppedDown
		{
			get
			{
				return _DropDownPopup != null && _DropDownPopup.Visible;
			}
			set
			{
				if (value != DroppedDown)
				{
					// Read first so the container and popup exist before the events run; it is
					// null when there is no drop-down content, and then only the cancellable event
					// is raised.
					UIElementControl c = DropDownContainer;
					bool b = value;
					CancelEventArgs args = new CancelEventArgs();
					if (!IsLayoutSuspended)
					{
						ElementContainer.Update();
					}
					if (b)
					{
						OnDroppingDown(args);
					}
					else
					{
						OnDropDownClosing(args);
					}
					if (args.Cancel)
					{
						return;
					}
					if (c != null)
					{
						if (b)
						{
							RecalculateDropDownBounds(_DropDownPosition);
							_DropDownPopup.Show();
							// While open, the container captures the mouse, so a press anywhere
							// reaches OnContainerMouseDown and can close the list.
							c.Capture = true;
						}
						else
						{
							if (_ArrowElement != null)
							{
								// Clears the pressed look that was kept from the mouse press that
								// opened the list.
								_ArrowElement.IsPressed = false;
							}
							_DropDownPopup.Hide();
							c.Capture = false;
							if (_DropDownContainer != null)
							{
								// Clears the focused element so the next opening does not start
								// with a stale focus.
								_DropDownContainer.SetFocusedElement(null);
							}
						}
						if (b)
						{
							OnDropDown(EventArgs.Empty);
						}
						else
						{
							// Focus goes through the hosting container and then back to this
							// control after DropDownClosed has run.
							ElementContainer.Focus();
							OnCloseUp(EventArgs.Empty);
							Focus();
						}
						Invalidate();
					}
				}
			}
		}

		/// <summary>
		/// Changing the value moves an open popup at once.
		/// </summary>
		[Description("Gets or sets the position of the drop-down on the ComboBox control."), Category("DropDown")]
		public DropDownPosition DropDownPosition
		{
			get
			{
				return _DropDownPosition;
			}
			set
			{
				if (value != _DropDownPosition)
				{
					_DropDownPosition = value;
					if (DroppedDown)
					{
						RecalculateDropDownBounds(_DropDownPosition);
					}
				}
			}
		}

		/// <summary>
		/// Changing the value moves an open popup at once; Center and ParentCenter have no overflow
		/// clamping in AlignPosition.
		/// </summary>
		[Category("DropDown"), Description("Gets or sets the alignment of the drop-down element on the ComboBox control.")]
		public DropDownAlign DropDownAlign
		{
			get
			{
				return _DropDownAlign;
			}
			set
			{
				if (value != _DropDownAlign)
				{
					_DropDownAlign = value;
					if (DroppedDown)
					{
						RecalculateDropDownBounds(_DropDownPosition);
					}
				}
			}
		}

		public event CancelEventHandler DroppingDown;

		public event EventHandler DropDown;

		public event CancelEventHandler DropDownClosing;

		public event EventHandler DropDownClosed;

		[Category("DropDown"), Description("")]
		public UIComboBoxStyle DropDownStyle
		{
			get
			{
				return _DropDownStyle;
			}
			set
			{
				if (_DropDownStyle != value)
				{
					_DropDownStyle = value;
					OnDropDownStyleChanged();
				}
			}
		}

		/// <summary>
		/// Derived classes return the element shown inside the control; null means no content.
		/// </summary>
		protected virtual UIControl CreateContentElement()
		{
			return null;
		}

		/// <summary>
		/// Derived classes return the element shown in the popup; null means DroppedDown never
		/// shows anything.
		/// </summary>
		protected virtual UIControl CreateDropDownContent()
		{
			return null;
		}

		/// <summary>
		/// Returning false vetoes a DropDownContent assignment before any field changes.
		/// </summary>
		protected virtual bool OnDropDownContentChanging()
		{
			return true;
		}

		protected virtual void OnDropDownContentChanged()
		{
		}

		protected virtual void OnDroppingDown(CancelEventArgs args)
		{
			if (DroppingDown != null)
			{
				DroppingDown(this, args);
			}
		}

		protected virtual void OnDropDown(EventArgs args)
		{
			if (DropDown != null)
			{
				DropDown(this, args);
			}
		}

		protected virtual void OnDropDownClosing(CancelEventArgs args)
		{
			if (DropDownClosing != null)
			{
				DropDownClosing(this, args);
			}
		}

		protected virtual void OnCloseUp(EventArgs args)
		{
			if (DropDownClosed != null)
			{
				DropDownClosed(this, args);
			}
		}

		protected virtual void OnDropDownStyleChanged()
		{
		}

		/// <summary>
		/// Places the popup in screen coordinates. It uses the working area of the first screen
		/// whose bounds contain the control's top-left corner, or the primary screen if none does.
		/// Auto calls this method again with Top or Bottom and returns early, because that call
		/// already sets the size.
		/// </summary>
		private void RecalculateDropDownBounds(DropDownPosition dropDownPos)
		{
			if (_DropDownContainer == null || _DropDownPopup == null)
			{
				return;
			}
			Rectangle rect = ElementToContainer();
			Point loc = rect.Location;
			Point screenLoc = ElementContainer.PointToScreen(loc);
			Rectangle workingArea = Screen.PrimaryScreen.WorkingArea;
			Screen[] allScreens = Screen.AllScreens;
			foreach (Screen s in allScreens)
			{
				if (s.Bounds.Contains(screenLoc))
				{
					workingArea = s.WorkingArea;
					break;
				}
			}
			int pos;
			int dropDownHeight = _DropDownContainer.Height;
			int dropDownWidth = _DropDownContainer.Width;

			// For Top and Bottom placement with Left or Right align, a drop-down narrower than the
			// control is widened by the difference so it matches the combo width.
			if (_DropDownContent != null && dropDownWidth < this.Width && this.DropDownPosition != DropDownPosition.Left && this.DropDownPosition != DropDownPosition.Right)
				if (this.DropDownAlign == DropDownAlign.Left || this.DropDownAlign == DropDownAlign.Right)
					_DropDownContent.Width += this.Width - dropDownWidth;
			switch (dropDownPos)
			{
				case DropDownPosition.Bottom:
					pos = AlignPosition(this.DropDownAlign, screenLoc.X, this.Width, dropDownWidth, workingArea.Left, workingArea.Right);
					// Overlaps the control's bottom border by BorderThickness. For example, Y 900,
					// Height 23, border 1 and list height 200 give 922; with Bottom 1040 that
					// overflows, so the list moves up to 840.
					int ytemp = screenLoc.Y + this.Height - BorderThickness;
					if (ytemp + dropDownHeight > workingArea.Bottom)
						ytemp = workingArea.Bottom - dropDownHeight;
					_DropDownPopup.Location = new Point(pos, ytemp);
					break;
				case DropDownPosition.Top:
					pos = AlignPosition(this.DropDownAlign, screenLoc.X, this.Width, dropDownWidth, workingArea.Left, workingArea.Right);
					// Overlaps the control's top border and is clamped so it never starts above
					// the working area.
					int ytemp2 = screenLoc.Y - dropDownHeight + BorderThickness;
					if (ytemp2 < workingArea.Top)
						ytemp2 = workingArea.Top;
					_DropDownPopup.Location = new Point(pos, ytemp2);
					break;
				case DropDownPosition.Right:
					// Beside the control, alignment works on the vertical axis, where Top and
					// Bottom act like Left and Right.
					pos = AlignPosition(this.DropDownAlign, screenLoc.Y, this.Height, dropDownHeight, workingArea.Top, workingArea.Bottom);
					int xtemp = screenLoc.X + this.Width;
					if (xtemp + dropDownWidth > workingArea.Right)
						xtemp = workingArea.Right - dropDownWidth;
					_DropDownPopup.Location = new Point(xtemp, pos);
					break;
				case DropDownPosition.Left:
					pos = AlignPosition(this.DropDownAlign, screenLoc.Y, this.Height, dropDownHeight, workingArea.Top, workingArea.Bottom);
					int xtemp2 = screenLoc.X - dropDownWidth;
					if (xtemp2 < workingArea.Left)
						xtemp2 = workingArea.Left;
					_DropDownPopup.Location = new Point(xtemp2, pos);
					break;
				case DropDownPosition.Auto:
					// Bottom is chosen when the list fits below, and also when it would not fit
					// above either; for example, Y 100 with a list height 300 stays below even if
					// it overflows.
					if (screenLoc.Y + this.Height + dropDownHeight <= workingArea.Bottom || screenLoc.Y - dropDownHeight < workingArea.Top)
						RecalculateDropDownBounds(DropDownPosition.Bottom);
					else
						RecalculateDropDownBounds(DropDownPosition.Top);
					return;
			}
			// The size is set after the location; the Auto path never gets here directly.
			_DropDownPopup.Size = _DropDownContainer.Size;
		}

		/// <summary>
		/// Computes a start coordinate on one axis, with pos and comboSize being the control's
		/// start and length, and parentLeft/parentRight the working-area limits.
		/// </summary>
		private int AlignPosition(DropDownAlign align, int pos, int comboSize, int dropDownSize, int parentLeft, int parentRight)
		{
			switch (align)
			{
				case DropDownAlign.Left:
				case DropDownAlign.Top:
					// A box starting before the working area is right-aligned instead. That call
					// falls back to left alignment only for a box inside the working area, so it
					// does not come back here.
					if (pos < parentLeft)
						return AlignPosition(DropDownAlign.Right, pos, comboSize, dropDownSize, parentLeft, parentRight);
					// Left edge overflow shifts the list back inside, e.g. pos 1800, size 200 and
					// right edge 1920 give 1720, but never before parentLeft.
					if (pos + dropDownSize > parentRight)
					{
						if (parentRight - dropDownSize <= parentLeft)
							return parentLeft;
						return parentRight - dropDownSize;
					}
					return pos;
				case DropDownAlign.Right:
				case DropDownAlign.Bottom:
					if (pos + dropDownSize > parentRight && pos >= parentLeft)
						return AlignPosition(DropDownAlign.Left, pos, comboSize, dropDownSize, parentLeft, parentRight);

					// Aligns the list's end with the combo's end: pos 100, combo 120 and list 200
					// give 20, clamped to parentLeft.
					if (pos + comboSize - dropDownSize <= parentLeft)
						return parentLeft;
					return pos + comboSize - dropDownSize;
				case DropDownAlign.Center:
					// Centers on the control without clamping: pos 100, combo 120 and list 200
					// give 60.
					return pos + (comboSize - dropDownSize) / 2;
				case DropDownAlign.ParentCenter:
					// Centers within the working area, ignoring where the control is.
					return parentLeft + (parentRight - parentLeft - dropDownSize) / 2;
			}
			return pos;
		}

		/// <summary>
		/// The arrow is drawn in the background pass inside the rectangle left after removing the
		/// border; the getter call creates it on the first paint.
		/// </summary>
		protected internal override void OnPaintBackground(UIPaintEventArgs e, Point p)
		{
			base.OnPaintBackground(e, p);
			UIArrowElement ae = ArrowElement;
			if (ae != null && ae.ElementIsVisible)
			{
				Rectangle rect = Bounds;
				int borderThickness = BorderThickness;
				rect.Inflate(-borderThickness, -borderThickness);
				ae.DrawElement(e, rect.Location, rect.Size);
			}
		}

		/// <summary>
		/// The content element is drawn into the content rectangle passed to OnPaint, so it is
		/// painted over the background and arrow.
		/// </summary>
		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
		{
			UIControl ce = ContentElement;
			if (ce != null && ce.ElementIsVisible)
			{
				ce.DrawElement(e, rect.Location, rect.Size);
			}
		}

		/// <summary>
		/// Re-attaches only children that already exist to the new container; none are created
		/// here.
		/// </summary>
		protected override void OnParentChanged(EventArgs e)
		{
			base.OnParentChanged(e);
			if (ElementContainer != null)
			{
				if (_ContentElement != null)
				{
					_ContentElement.SetContainer(ElementContainer, this);
				}
				if (_ArrowElement != null)
				{
					_ArrowElement.SetContainer(ElementContainer, this);
				}
			}
		}

		/// <summary>
		/// Rebuilds both child layouts from the current height. The arrow is buttonSize tall and
		/// `width` wide, where `width` is the custom value or the capped auto width. The arrow's
		/// triangle bitmap is released when the arrow size changes, because its width derives from
		/// the arrow width.
		/// </summary>
		private void SetSizes()
		{
			int buttonSize = Height - 2 * BorderOffset;
			int width;
			if (m_buttonWidth > 0) width = m_buttonWidth;
			else width = buttonSize > m_maxArrowElementWidth ? m_maxArrowElementWidth : buttonSize;

			if (_ContentElement != null)
			{
				_ContentElement.m_layout = new ElementLayout(HAlignment.Stretch, VAlignment.Stretch, 0, 0, width, 0, 0, 0);
				_ContentElement.SetFlags(ElementInternalFlags.RecalculateBounds, true);
			}
			if (_ArrowElement != null)
			{
				Size oldSize = _ArrowElement.Size;
				_ArrowElement.m_layout = new ElementLayout(HAlignment.Right, VAlignment.Stretch, 0, 0, 0, 0, width, buttonSize);
				_ArrowElement.SetFlags(ElementInternalFlags.RecalculateBounds, true);
				Rectangle bounds = _ArrowElement.Bounds;
				if (oldSize != _ArrowElement.Size)
				{
					_ArrowElement.ResetTriangleBmp();
				}
			}
		}

		/// <summary>
		/// Resets the draw objects of both existing children before the base class handles its own.
		/// </summary>
		internal override void ResetChildrenDrawObject(Renvaren.UIElements.Internals.DrawObjects.Flags flags)
		{
			if (_ArrowElement != null)
			{
				_ArrowElement.ResetActualDrawObjects(flags);
			}
			if (_ContentElement != null)
			{
				_ContentElement.ResetActualDrawObjects(flags);
			}
			base.ResetChildrenDrawObject(flags);
		}

		/// <summary>
		/// Re-lays out the children and keeps an open popup attached to the control's new bounds.
		/// </summary>
		protected override void OnResize(Size newCtrlSize)
		{
			SetSizes();
			if (_DropDownContainer != null && DroppedDown)
			{
				RecalculateDropDownBounds(_DropDownPosition);
			}
		}

		/// <summary>
		/// Same steps as OnResize, run after a layout pass.
		/// </summary>
		protected internal override void OnLayoutUpdated()
		{
			base.OnLayoutUpdated();
			SetSizes();
			if (_DropDownContainer != null && DroppedDown)
			{
				RecalculateDropDownBounds(_DropDownPosition);
			}
		}

		/// <summary>
		/// Because the container holds capture while open, presses outside it arrive here too; only
		/// those outside its client rectangle count as outside clicks.
		/// </summary>
		private void OnContainerMouseDown(object sender, MouseEventArgs e)
		{
			if (!DropDownContainer.ClientRectangle.Contains(e.X, e.Y))
			{
				OnMouseDownOutsideDropDown(e);
			}
		}

		/// <summary>
		/// Closes the drop-down by default; derived classes can override this to keep it open.
		/// </summary>
		protected virtual void OnMouseDownOutsideDropDown(MouseEventArgs e)
		{
			DroppedDown = false;
		}

		/// <summary>
		/// If capture is lost while the list is still visible, it is taken back so outside clicks
		/// keep reaching OnContainerMouseDown.
		/// </summary>
		private void OnContainerMouseCaptureChanged(object sender, EventArgs e)
		{
			if (DropDownContainer != null && DropDownContainer.Visible && !DropDownContainer.Capture)
			{
				DropDownContainer.Capture = true;
			}
		}

		/// <summary>
		/// Target of the current press: this control, the arrow, the content element, or null. Move
		/// and up events are routed by it, and it is cleared on every mouse-up.
		/// </summary>
		private UIElement m_activeElement = null;

		/// <summary>
		/// In DropDownList style the whole control is pressed, the arrow shows pressed and the
		/// control captures the mouse. Otherwise a hit on the arrow presses it, any other press
		/// goes to the content unless it has TransparentMouse, and capture is taken only when a
		/// target was found.
		/// </summary>
		protected internal override void OnMouseDown(UIMouseEventArgs e)
		{
			m_activeElement = null;
			if (_DropDownStyle == UIComboBoxStyle.DropDownList)
			{
				m_activeElement = this;
				base.OnMouseDown(e);
				ArrowElement.IsPressed = true;
				Capture = true;
				return;
			}

			Rectangle aBounds = ArrowElement.Bounds;
			if (_ArrowElement != null && aBounds.Contains(e.Location))
			{
				m_activeElement = ArrowElement;
				ArrowElement.IsPressed = true;
			}
			else if (!ContentElement.HasFlags(ElementInternalFlags.TransparentMouse))
			{
				m_activeElement = ContentElement;
				e.Set(m_activeElement);
			}
			if (m_activeElement != null)
			{
				m_activeElement.OnMouseDown(e);
				Capture = true;
			}
		}

		/// <summary>
		/// DropDownList keeps the arrow pressed only while the pointer stays in the control and
		/// still runs the base handler. A pressed arrow tracks its own bounds; the content gets the
		/// event after e.Set and the base handler is skipped.
		/// </summary>
		protected internal override void OnMouseMove(UIMouseEventArgs e)
		{
			if (m_activeElement != null)
			{
				if (m_activeElement == this && _DropDownStyle == UIComboBoxStyle.DropDownList)
				{
					ArrowElement.IsPressed = e.MouseInElement(this);
				}
				else
				{
					if (m_activeElement == ArrowElement)
					{
						Rectangle aBounds = ArrowElement.Bounds;
						ArrowElement.IsPressed = aBounds.Contains(e.Location);
					}
					else
					{
						e.Set(m_activeElement);
					}
					m_activeElement.OnMouseMove(e);
					return;
				}
			}

			base.OnMouseMove(e);
		}

		/// <summary>
		/// Capture is released first. A cancelled mouse-up leaves the arrow pressed only if the
		/// list is open. Otherwise the event goes to the press target, and the list opens if the
		/// arrow is still pressed, so releasing outside the arrow or control does not open it.
		/// </summary>
		protected internal override void OnMouseUp(UIMouseEventArgs e)
		{
			Capture = false;
			if (e.UpEventCanceled)
			{
				ArrowElement.IsPressed = DroppedDown;
			}
			else if (m_activeElement != null)
			{
				if (m_activeElement != this)
				{
					if (m_activeElement != ArrowElement)
					{
						e.Set(m_activeElement);
					}
					m_activeElement.OnMouseUp(e);
				}
				else
				{
					base.OnMouseUp(e);
				}
				if (ArrowElement.IsPressed)
				{
					DroppedDown = true;
				}
			}
			else
			{
				base.OnMouseUp(e);
			}
			m_activeElement = null;
		}

		/// <summary>
		/// Key value 13 is Enter, which opens the list; other unhandled keys go to the content only
		/// in DropDown style.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			if (e.Handled)
			{
				return;
			}
			if (e.KeyValue == 13)
			{
				DroppedDown = true;
				e.Handled = true;
			}
			else if (DropDownStyle == UIComboBoxStyle.DropDown)
			{
				ContentElement.ProcessKeyDown(e);
			}
		}

		/// <summary>
		/// Unhandled key-up events reach the content only in DropDown style, like OnKeyDown.
		/// </summary>
		protected override void OnKeyUp(KeyEventArgs e)
		{
			base.OnKeyUp(e);
			if (!e.Handled && DropDownStyle == UIComboBoxStyle.DropDown)
			{
				ContentElement.ProcessKeyUp(e);
			}
		}

		/// <summary>
		/// Unhandled characters reach the content only in DropDown style, so DropDownList ignores
		/// typed text here.
		/// </summary>
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			if (!e.Handled && DropDownStyle == UIComboBoxStyle.DropDown)
			{
				ContentElement.ProcessKeyPress(e);
			}
		}

		/// <summary>
		/// Existing children follow the control's enabled state before the base class reacts.
		/// </summary>
		protected internal override void OnEnabledChanged()
		{
			bool val = Enabled;
			if (_ContentElement != null)
			{
				_ContentElement.Enabled = val;
			}
			if (_ArrowElement != null)
			{
				_ArrowElement.Enabled = val;
			}
			base.OnEnabledChanged();
		}

		/// <summary>
		/// Also true while the popup has focus, so moving focus into the open list does not count
		/// as leaving the control.
		/// </summary>
		public override bool Focused
		{
			get
			{
				return base.Focused || (_DropDownPopup != null && _DropDownPopup.Focused);
			}
		}

		/// <summary>
		/// Set when a lost-focus event arrives while focus is still in the popup, so the following
		/// got-focus event is not raised a second time.
		/// </summary>
		internal bool m_internalLostFocus = false;

		/// <summary>
		/// Suppresses the base notification once after an internal focus move and then clears the
		/// flag.
		/// </summary>
		protected internal override void OnGotFocus()
		{
			if (!m_internalLostFocus)
			{
				base.OnGotFocus();
			}
			m_internalLostFocus = false;
		}

		/// <summary>
		/// The base lost-focus runs only when neither the control nor its popup has focus;
		/// otherwise the flag marks the move as internal.
		/// </summary>
		protected internal override void OnLostFocus()
		{
			m_internalLostFocus = false;
			if (!Focused)
			{
				base.OnLostFocus();
			}
			else
			{
				m_internalLostFocus = true;
			}
		}

		/// <summary>
		/// Applies only to non-default appearance styles. The triangle takes the fore color when it
		/// has any opacity, the arrow's pressed background takes the theme's control color, and
		/// existing drop-down content is themed too.
		/// </summary>
		internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
		{
			if (p.AppearanceStyle != AppearanceStyle.Default)
			{
				p.SetControlApparence(colors, -1, true);
				Color color;
				if ((color = ForeColor).A > 0)
				{
					TriangleColor = color;
				}
				if (_ArrowElement != null)
				{
					_ArrowElement.PressedBackground.BackColor = colors.Control;
				}
				if (_DropDownContent != null)
				{
					_DropDownContent.SetAppearanceStyle(colors);
				}
			}
		}

		/// <summary>
		/// The corner radius is taken only when non-negative; default size, padding and MiddleLeft
		/// alignment are then written directly.
		/// </summary>
		internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
		{
			p.SetControlApparence(style.Colors, 1, true);
			if (style.Colors.RoundCornerRadius >= 0)
			{
				m_roundedCornerRadius = (short)style.Colors.RoundCornerRadius;
			}
			m_layout.Size = m_defaultComboBoxSize;
			Padding = m_defaultComboBoxPadding;
			TextAlignment = Alignment.MiddleLeft;
		}

		/// <summary>
		/// Passes through to the base AutoSize but hides it from the property grid and
		/// serialization.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool AutoSize
		{
			get
			{
				return base.AutoSize;
			}
			set
			{
				base.AutoSize = value;
			}
		}

		/// <summary>
		/// Arrow button element that draws a cached down-pointing triangle and shows a pressed
		/// state through the Pressed flag.
		/// </summary>
		[ToolboxItem(false)]
		[DesignTimeVisible(false)]
		public class UIArrowElement : UIElement
		{
			/// <summary>
			/// Index of this element's triangle bitmap in RoundCornerCache; 0 means none, and a
			/// positive index holds a reference that is released with DelRef.
			/// </summary>
			private short m_triangelIndex;

			private Color _TriangleColor = Color.Black;

			private bool _ShowTriangle = true;

			public Color TriangleColor
			{
				get
				{
					return _TriangleColor;
				}
				set
				{
					// An empty color is stored as Transparent, which OnPaint replaces with the
					// actual fore color.
					if (value.IsEmpty)
					{
						value = Color.Transparent;
					}
					if (value != _TriangleColor)
					{
						_TriangleColor = value;
						// The cached bitmap depends on the color, so it is released and rebuilt on
						// the next paint.
						ResetTriangleBmp();
						if (Parent != null)
						{
							Parent.Invalidate();
						}
					}
				}
			}

			public bool ShowTriangle
			{
				get
				{
					return _ShowTriangle;
				}
				set
				{
					if (value != _ShowTriangle)
					{
						_ShowTriangle = value;
						if (Parent != null)
						{
							Parent.Invalidate();
						}
					}
				}
			}

			[Category("Appearance - Focused/Disabled/Pressed"), Description("Define background brush for pressed button"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
			public UIBrush PressedBackground
			{
				// Creates this element's own pressed brush when none exists or when the appearance
				// belongs to another element, so edits do not change a shared brush.
				get
				{
					UIBrush b = m_baseAppearance.GetBackground(ElementState.Pressed);
					if (b == null || m_baseAppearance.Owner != this)
					{
						b = SetBackground(ElementState.Pressed);
					}
					return b;
				}
			}

			/// <summary>
			/// Serialized only when a pressed brush exists and is not empty; the reset method below
			/// empties it.
			/// </summary>
			protected virtual bool ShouldSerializePressedBackground()
			{
				return (PressedBackground != null && !PressedBackground.IsEmpty);
			}

			public void ResetPressedBackground()
			{
				if (PressedBackground != null)
				{
					PressedBackground.MakeNULL();
				}
			}

			/// <summary>
			/// Releases the cached triangle reference so the next paint creates one matching the
			/// current size and color.
			/// </summary>
			public void ResetTriangleBmp()
			{
				if (m_triangelIndex > 0)
				{
					RoundCornerCache.DelRef(ref m_triangelIndex);
				}
			}

			/// <summary>
			/// The parent is invalidated only when SetFlags returns true for the new value.
			/// </summary>
			public bool IsPressed
			{
				get
				{
					return HasFlags(ElementInternalFlags.Pressed);
				}
				set
				{
					if (SetFlags(ElementInternalFlags.Pressed, value) && Parent != null)
					{
						Parent.Invalidate();
					}
				}
			}

			public UIArrowElement()
			{
				SetFlags(ElementInternalFlags.IsFocusable, false);
			}

			/// <summary>
			/// The triangle width is half the element width rounded up, e.g. 21 gives 11. It is
			/// skipped at 2 or less, centered in rect, and skipped if the bitmap does not fit.
			/// </summary>
			protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
			{
				if (ShowTriangle)
				{
					Color triangleColor = TriangleColor != Color.Transparent ? TriangleColor : ActualDrawObjects.ForeColor;
					int width = (Width + 1) / 2;
					if (width > 2)
					{
						Bitmap triangle = TriangleImage(CacheItemType.TriangleDown, triangleColor, width);
						Size size = rect.Size;
						if (triangle != null && triangle.Width > 0 && triangle.Width <= size.Width && triangle.Height <= size.Height)
						{
							int left = rect.Left + (size.Width - triangle.Width) / 2;
							int top = rect.Top + (size.Height - triangle.Height) / 2;
							GraphicsEx.DrawImageEx(e.Graphics, triangle, left, top);
						}
					}
				}
			}

			/// <summary>
			/// Keeps the arrow pressed only while the pointer is inside its bounds.
			/// </summary>
			protected internal override void OnMouseMove(UIMouseEventArgs e)
			{
				IsPressed = Bounds.Contains(e.Location);
			}

			/// <summary>
			/// Reuses the cached entry while it still matches width, color and type; otherwise
			/// releases it and adds a new one. Returns null when the cache hands back no positive
			/// index.
			/// </summary>
			private Bitmap TriangleImage(CacheItemType type, Color triangelColor, int width)
			{
				if (m_triangelIndex == 0)
				{
					m_triangelIndex = RoundCornerCache.TriangleAddRef(width, triangelColor, type);
				}
				else if (!RoundCornerCache.IsValidTriangle(m_triangelIndex, width, triangelColor, type))
				{
					RoundCornerCache.DelRef(ref m_triangelIndex);
					m_triangelIndex = RoundCornerCache.TriangleAddRef(width, triangelColor, type);
				}
				if (m_triangelIndex > 0)
				{
					return ((BitmapItem)RoundCornerCache.Get(m_triangelIndex)).TriangleBmp;
				}
				return null;
			}

			/// <summary>
			/// Releases the cache reference on both dispose paths, since the cache entry is shared
			/// state.
			/// </summary>
			protected override void Dispose(bool disposing)
			{
				if (m_triangelIndex > 0)
				{
					RoundCornerCache.DelRef(ref m_triangelIndex);
				}
				base.Dispose(disposing);
			}

			/// <summary>
			/// For non-default styles, the pressed background takes the focused background color
			/// and the triangle takes the theme's text color.
			/// </summary>
			internal override void SetAppearanceStyle(UIElementAppearance p, UIThemeStyle colors)
			{
				if (p.AppearanceStyle != AppearanceStyle.Default)
				{
					p.ValidBackground(ElementState.Pressed).BackColor = colors.FocusedBkgnd;
					TriangleColor = colors.Text;
				}
			}

			/// <summary>
			/// Defaults the pressed background to the focused background color and records the text
			/// color as the style's TriangleColor entry.
			/// </summary>
			internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
			{
				p.ValidBackground(ElementState.Pressed).BackColor = style.Colors.FocusedBkgnd;
				if (style != null)
				{
					style.Add("TriangleColor", style.Colors.Text);
				}
			}

			/// <summary>
			/// Padding is hidden from the designer and not serialized; the value still passes
			/// through to the base.
			/// </summary>
			[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
			public Thickness Padding
			{
				get
				{
					return base.Padding;
				}
				set
				{
					base.Padding = value;
				}
			}
		}
	}
}
