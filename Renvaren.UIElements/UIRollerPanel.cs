/*
 * Hosts a collection of UIRoller children, pushes panel-level appearance and behavior settings
 * down to each roller, and lays the rollers out side by side. Settings live in panel fields.
 * Setters copy them to the existing rollers, and OnRollerAdded copies them again into each new
 * roller when the nested collection reports an addition. Layout runs through Rearrange, which
 * rebuilds the roller background image for the current height, calls Measure to size and place
 * every roller, and then resizes the panel. Mouse input goes to the roller under the pointer from
 * mouse down until mouse up, and roller selection events are raised again by the panel. Members
 * that read Rollers[0] first check IsValid, which requires at least one roller.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using Renvaren.UIElements.Themes;
using Renvaren.Drawing.TextLayout;
using Renvaren.Drawing.Layout;
using Renvaren.UIElements.Design;
using static Renvaren.UIElements.Internals.DrawObjects;
using System.Security.Permissions;

namespace Renvaren.UIElements
{
	/// <summary>
	/// UIRollerPanel is a container for smooth iPhone-like rollers. It can be composed of one or many rollers. Control automatically arranges the rollers in order to use all available space.
	/// </summary>
	[Designer(typeof(UIRollerPanelDesigner))]
	public class UIRollerPanel : UIControl
	{
		/// <summary>
		/// Width bookkeeping for one visible roller during Measure. minWidth comes from the
		/// roller's CellMinimumSize width. newWidth starts as the roller's optimal width and is
		/// overwritten with the width Measure finally assigns.
		/// </summary>
		private struct RollerSizes
		{
			public UIRoller e;
			public int minWidth;
			public int newWidth;
			public RollerSizes(UIRoller r)
			{
				e = r;
				newWidth = e.GetOptimalWidth();
				minWidth = e.CellMinimumSize.Width;
			}
		}


		#region ctor, dtor

		/// <summary>
		/// Constructor.
		/// </summary>
		public UIRollerPanel()
		{
			// Makes the panel rearrange when a child's layout changes, turns on auto-size mode and
			// clips to rounded bounds. OnAutoSizeChanged is then called directly so m_layoutRules
			// matches AutoSize; with no rollers yet, nothing else happens there.
			SetFlags(ElementInternalFlags.RearrangeOnChildLayoutChanged | ElementInternalFlags.AutoSizeMode | ElementInternalFlags.ClipRoundedBounds, true);
            OnAutoSizeChanged();
		}
		#endregion

		/// <inheritdoc />
		protected override void Dispose(bool disposing)
		{
			// Marks the element disposed before its owned objects are released.
			m_isDisposed = true;
			if (disposing)
			{
				// Detaches the panel's handler from the background brush so later brush changes no
				// longer call OnRollerBackgroundChanged on this panel.
				if (m_rollerBackground != null)
					if (m_rollerBackground.HasPropertyChangedEvent)
					{
						m_rollerBackground.PropertyChanged -= OnRollerBackgroundChanged;
					}

				// The panel keeps its own clone of the title font (see the TitleFont setter), so
				// disposing it here does not touch the font the caller assigned.
				if (m_titleFont != null)
				{
					m_titleFont.Dispose();
					m_titleFont = null;
				}
				// After this the field is null, so a later read of Rollers would create a new,
				// empty collection.
				if (m_rollers != null)
				{
					m_rollers.DisposeAndClear();
					m_rollers = null;
				}
				if (m_selection != null)
				{
					m_selection.Dispose();
					m_selection = null;
				}
				// m_customRollerBkg is the image built by ValidateRollerBitmap; the panel owns it
				// and releases it here.
				if (m_customRollerBkg != null)
				{
					m_customRollerBkg.Dispose();
					m_customRollerBkg = null;
				}
			}
			base.Dispose (disposing);
		}


		#region Bahavior
		/// <inheritdoc />
		public override LayoutBehaviorRules LayoutBehavior
		{
			get
			{
				// Recomputed on every read. It starts from MoveableAndSizeable and drops
				// SizeChangeable while AutoSize is on, so an auto-sized panel is reported as
				// movable but not resizable.
				m_layoutRules = LayoutBehaviorRules.MoveableAndSizeable;
				if (AutoSize)
					m_layoutRules &= ~LayoutBehaviorRules.SizeChangeable;
				return m_layoutRules;
			}
		}
		/// <inheritdoc />
        protected override void OnAutoSizeChanged()
        {
            // Refreshes m_layoutRules from the new AutoSize value; reading LayoutBehavior
            // recomputes it.
            m_layoutRules = LayoutBehavior;
			if (IsValid)
			{
				// Every roller follows the panel's AutoSize. A rearrange runs right away only if
				// one was already pending through the RearrangePanel flag.
				foreach (UIRoller r in Rollers)
					r.AutoSize = AutoSize;
				if (AutoSize && HasFlags(ElementInternalFlags.RearrangePanel))
					Rearrange();
			}
        }
        #endregion

		#region Properties
		/// <summary>
		/// Default friction. The setter copies it to existing rollers, and OnRollerAdded copies it
		/// to each roller added later.
		/// </summary>
		private int m_touchScrollFriction = 10;
		/// <summary>
		/// Specifies the physical friction that influences the speed of scrolling.
		/// </summary>
		[System.ComponentModel.Category("Behavior")]
        [System.ComponentModel.Description("Specifies the physical friction that influences the speed of scrolling.")]
        public int TouchScrollFriction
		{
			get
			{
				return m_touchScrollFriction;
			}
			set
			{
				// Zero or negative values throw before any roller is changed, so the panel and its
				// rollers keep the same value.
				if (value <= 0)
					throw new ArgumentException("Value must be a positive number.");
				foreach (UIRoller r in Rollers)
					r.TouchScrollFriction = value;
				m_touchScrollFriction = value;
			}
		}

		private bool m_bShowRollerTitle;
		/// <summary>
		/// Show or hide roller's title.
		/// </summary>
		[System.ComponentModel.Category("Appearance - Roller Titles")]
        [System.ComponentModel.Description("Show or hide roller's title.")]
        public bool ShowRollerTitles
		{
			get
			{
				return m_bShowRollerTitle;
			}
			set
			{
				// Acts only on a real change. Showing or hiding titles changes roller size, so the
				// panel is rearranged afterward.
				if (m_bShowRollerTitle != value)
				{
					m_bShowRollerTitle = value;
					if (IsValid)
					{
						foreach (UIRoller r in Rollers)
							r.ShowRollerTitles = m_bShowRollerTitle;
						Rearrange();
					}
				}
			}
		}

		/// <summary>
		/// Transparent means the panel has no override. The getter then falls back to the first
		/// roller's title template, or to the UIRoller default when there are no rollers.
		/// </summary>
		private Color m_titleBackColor = Color.Transparent;
		/// <summary>
		/// Set roller's title background color.
		/// </summary>
		[System.ComponentModel.Category("Appearance - Roller Titles")]
        [System.ComponentModel.Description("Set roller's title background color.")]
        public Color TitleBackColor
		{
			get 
			{
				if (m_titleBackColor != Color.Transparent)
					return m_titleBackColor;
				if (IsValid)
					return Rollers[0].TitleTemplate.BackColor;
				else
					return UIRoller.m_DefaultTitleBackColor;
			}
			set
			{
				// Color.Empty is turned into Transparent, so assigning Empty clears the panel
				// override; existing rollers then receive Transparent.
				if (value.IsEmpty)
				{
					value = Color.Transparent;
				}
				if (m_titleBackColor != value)
				{
					m_titleBackColor = value;
					if (IsValid)
					{
						foreach (UIRoller r in Rollers)
							r.TitleTemplate.BackColor = m_titleBackColor;
						Invalidate();
					}
				}
			}
		}

		/// <summary>
		/// Works like m_titleBackColor: Transparent means no override, and reads fall back to the
		/// first roller or to the UIRoller default.
		/// </summary>
		private Color m_titleForeColor = Color.Transparent;
		/// <summary>
		/// Set roller's title fore color.
		/// </summary>
		[System.ComponentModel.Category("Appearance - Roller Titles")]
        [System.ComponentModel.Description("Set roller's title fore color.")]
        public Color TitleForeColor
		{
			get 
			{
				if (m_titleForeColor != Color.Transparent)
					return m_titleForeColor;
				if (IsValid)
					return Rollers[0].TitleTemplate.ForeColor;
				else
					return UIRoller.m_DefaultTitleColor;
			}
			set
			{
				if (value.IsEmpty)
				{
					value = Color.Transparent;
				}
				if (m_titleForeColor != value)
				{
					m_titleForeColor = value;
					if (IsValid)
					{
						foreach (UIRoller r in Rollers)
							r.TitleTemplate.ForeColor = m_titleForeColor;
						Invalidate();
					}
				}
			}

		}

		/// <summary>
		/// Captured in OnForeColorChanged. OnRollerAdded applies it only to rollers whose data
		/// template fore color is still Transparent.
		/// </summary>
		private Color m_rollerForeColor = Color.Transparent;

		/// <summary>
		/// Null means no override. When set, the panel holds its own clone and gives each roller a
		/// separate clone, so disposing one font never affects another.
		/// </summary>
		private Font m_titleFont = null;
		/// <summary>
		/// Set roller's title font.
		/// </summary>
		[System.ComponentModel.Category("Appearance - Roller Titles")]
        [System.ComponentModel.Description("Set roller's title font.")]
        public Font TitleFont
		{
			get 
			{
				if (m_titleFont != null)
					return m_titleFont;
				if (IsValid)
					return Rollers[0].TitleTemplate.Font;
				else
					return UIRoller.m_DefaultTitleFont;
			}
			set
			{
				// Font does not overload the inequality operator, so this is a reference
				// comparison. Assigning back the object returned by the getter does nothing, while
				// any other Font instance, even an equal one, pushes an update.
				if(m_titleFont != value)
				{
					m_titleFont = (value == null) ? null : (Font)value.Clone();
					if (IsValid)
					{
						foreach (UIRoller r in Rollers)
						{
							r.TitleTemplate.Font = (m_titleFont == null) ? null : (Font)m_titleFont.Clone();
							// The title font only changes roller size while titles are shown, so
							// resizing and rearranging are skipped otherwise.
							if (m_bShowRollerTitle)
								r.RecalculateSize(true);
						}
						if (m_bShowRollerTitle)
							Rearrange();
					}
				}
			}
		}

		/// <summary>
		/// Holds the selected-row fore color and font. It is created lazily by the
		/// SelectedForeColor and SelectedFont getters.
		/// </summary>
		private UIText m_selection;
		/// <summary>
		/// Gets or sets rollers selection row text color. 
		/// </summary>
		[System.ComponentModel.Category("Appearance - Roller")]
		[System.ComponentModel.Description("Gets or sets rollers selection row text color.")]
		public Color SelectedForeColor
		{
			get 
			{
				if (m_selection == null)
					m_selection = new UIText();
				return m_selection.ForeColor;
			}
			set
			{
				if (value.IsEmpty)
				{
					value = Color.Transparent;
				}
				// Reading SelectedForeColor here creates m_selection when it is null, and the next
				// line depends on that.
				if (SelectedForeColor != value)
				{
					m_selection.ForeColor = value;
					if (IsValid)
					{
						foreach (UIRoller r in Rollers)
							r.SelectedDataTemplate.ForeColor = m_selection.ForeColor;
						Invalidate();
					}
				}
			}
		}

		/// <summary>
		/// Gets or sets roller's selection font.
		/// </summary>
		[System.ComponentModel.Category("Appearance - Roller")]
		[System.ComponentModel.Description("Gets or sets roller's selection font.")]
		public Font SelectedFont
		{
			get 
			{
				if (m_selection == null)
					m_selection = new UIText();
				return m_selection.Font;
			}
			set
			{
				// Reading SelectedFont first ensures m_selection exists before it is written.
				if(SelectedFont != value)
				{
					m_selection.Font = value;
					if (IsValid)
					{
						foreach (UIRoller r in Rollers)
							r.SelectedDataTemplate.Font = m_selection.Font;
						Invalidate();
					}
				}
			}
		}

		/// <inheritdoc />
		protected virtual bool ShouldSerializeSelectedFont()
		{
			// The designer writes SelectedFont only when the panel holds a non-null selection
			// font.
			return (m_selection != null) && (m_selection.Font != null);
		}

		/// <inheritdoc />
		public virtual void ResetSelectedFont()
		{
			// Checks the field so that resetting never creates m_selection; assigning null makes
			// ShouldSerializeSelectedFont return false.
			if (m_selection != null)
				SelectedFont = null;
		}

		/// <inheritdoc />
		public override Renvaren.Drawing.Alignment TextAlignment
		{
			get
			{
				return base.TextAlignment;
			}
			set
			{
				base.TextAlignment = value;
				// The base value is always stored. Copying to the rollers is skipped when there is
				// no collection and while the style flags checked here are set.
				if (!HasFlags(ElementInternalFlags.StyleInitialized | ElementInternalFlags.StyleApplying) && m_rollers != null)
					foreach (UIRoller r in m_rollers)
						r.TextAlignment = value;
			}
		}

		/// <inheritdoc />
		protected override void OnForeColorChanged()
		{
			// Resets the rollers' fore color and remembers the panel color so OnRollerAdded can
			// apply it to rollers added later.
			Rollers.ResetForeColor();
			m_rollerForeColor = ForeColor;
		}

		/// <inheritdoc />
		protected internal override void OnFontChanged(UIElement fontOwner, Font font)
		{
			foreach (UIRoller r in Rollers)
                r.ResetFont();
            // A font change alters roller sizes. Rearranging and bounds recalculation are only
            // flagged here; OnLayoutUpdated runs Rearrange once RearrangePanel is set.
            SetFlags(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds, true);
			base.OnFontChanged(fontOwner, font);
		}
		/// <inheritdoc />
		protected internal override Size DefaultSize
		{
			get
			{
				// The default size follows the size of the current theme's roller background
				// image.
				return UIThemeManager.CurrentTheme.RollerBkgnd.Size;
			}
		}
		#endregion

		/// <summary>
		/// Stop activity in all panels.
		/// </summary>
		public void StopScroll()
		{
			// Uses the field rather than Rollers so stopping never creates an empty collection.
			if (m_rollers == null) return;
			foreach (UIRoller r in m_rollers)
				r.StopScroll();
		}

		#region Events & Overrides
		/// <inheritdoc />
		protected override void OnResize(Size newCtrlSize)
		{
			// While Rearrange is running, its own size change must not start another pass.
			// Otherwise a resize marks a rearrange as pending and runs it when rollers exist.
			if (!HasFlags(ElementInternalFlags.IsRearranging))
			{
				SetFlags(ElementInternalFlags.RearrangePanel, true);
				if (IsValid)
					Rearrange();
			}
		}

		/// <inheritdoc />
        protected internal override void OnLayoutUpdated()
		{
			// Updates each roller's layout and sums the roller widths plus borders and padding.
			// For example, widths 80 and 100 with BorderOffset 2 and Padding.Horizontal 10 give
			// 80+100+4+10 = 194; if Width is not 194, a rearrange is flagged.
			if (m_rollers != null)
			{
				int width = 0;
				bool layoutFlag = HasFlags(ElementInternalFlags.LayoutUpdated);
				foreach (UIRoller r in m_rollers)
				{
					//OnLayoutUpdated can be called directly without SetFlags
					if (layoutFlag)
						r.SetFlags(ElementInternalFlags.LayoutUpdated, true); 
					r.OnLayoutUpdated();
					width += r.Width;
				}

				// The flag is cleared only after every roller has received it.
				SetFlags(ElementInternalFlags.LayoutUpdated, false);
				width += 2*BorderOffset + Padding.Horizontal;
				if (width != Width)
					SetFlags(ElementInternalFlags.RearrangePanel, true);

				if(HasFlags(ElementInternalFlags.RearrangePanel))
					Rearrange();
			}
		}

        /// <summary>
        /// Occurs when the selection of the rollers changes.
        /// </summary>
		[System.ComponentModel.Category("Action")]
		[System.ComponentModel.Description("Occurs when the OutlookDateTimePicker.Value property changes.")]
		public event EventHandler SelectionChanged;

		/// <inheritdoc />
		protected virtual void OnSelectionChanged(EventArgs e)
		{
			if (SelectionChanged != null)
				SelectionChanged(this, e);
		}

		#region Handling selection changes
		/// <summary>
		/// Set while SelectionChanged handlers run, so selection changes caused inside those
		/// handlers do not raise SelectionChanged again.
		/// </summary>
		private bool bSelChangeLocked;

        /// <summary>
        /// Occurs when the selected index changes.
        /// </summary>
		public event EventHandler SelectedIndexChanged;

		/// <inheritdoc />
		protected virtual void OnSelectedIndexChanged(object sender, SelectedIndexChangedEventArgs e)
		{
			// Nothing is forwarded until StyleInitialized is set, or while the lock is held.
			// SelectedIndexChanged is passed on with the roller as sender.
			if (!HasFlags(ElementInternalFlags.StyleInitialized) || bSelChangeLocked)
				return;
			if (SelectedIndexChanged != null)
				SelectedIndexChanged(sender, e);
			//workoaround for smaller performance penalty
			if ((sender is UIListView) && (sender as UIListView).SelectedIndex < 0)
				return;

			// The lock goes on only around SelectionChanged. Exceptions from those handlers are
			// swallowed, so the lock is always released afterward.
			bSelChangeLocked = true;
			try
			{
				// SelectionChanged fires only when IsOnlyActiveRoller accepts the sender.
				if (IsOnlyActiveRoller(sender))
				{
					OnSelectionChanged(e);
				}
			}
			catch (Exception) { } //ignore exception in user's handler
			bSelChangeLocked = false;
		}

        /// <summary>
        /// Occurs when the selected index is changing.
        /// </summary>
		public event SelectedIndexChangingEventHandler SelectedIndexChanging;

		/// <inheritdoc />
		protected virtual void OnSelectedIndexChanging(object sender, SelectedIndexChangingEventArgs e)
		{
			// Forwards the roller's SelectedIndexChanging with the roller as sender, unchanged.
			if (SelectedIndexChanging != null)
				SelectedIndexChanging(sender, e);
		}

		/// <inheritdoc />
		internal bool IsOnlyActiveRoller(object sender)
		{
			// Returns true when the sender is a roller and no roller scrolls, or the sender is the
			// only one that scrolls. Example: if A and B both scroll, the check at B sees
			// activeRollers already 1 and returns false; if only B scrolls and the sender is A, r
			// != sender returns false.
			if (sender is UIRoller)
			{
				int activeRollers = 0;
				foreach (UIRoller r in Rollers)
				{
					if (r.IsScrolling)
					{
						if (0 < activeRollers++ || r != sender)
							return false;
					}
				}
				return true;
			}
			return false;
		}
		#endregion
		#endregion

		/// <summary>
		/// A brush shared with the rollers. Each roller gets a copy in its NormalBackground; on
		/// first read the brush is built from the current theme.
		/// </summary>
		private UIBrush m_rollerBackground;
		/// <summary>
		/// Get or set appearance of the roller background.
		/// </summary>
		[System.ComponentModel.Category("Appearance - Roller")]
        [System.ComponentModel.Description("Get or set appearance of the roller background.")]
        public UIBrush RollerBackground
		{
			get
			{
				if (m_rollerBackground == null)
				{
					// The theme brush is assigned through the setter so the change handler is
					// attached and the rollers receive a copy.
					UIBrush b = new UIBrush();
					UIThemeManager.CurrentTheme.RollerBkgnd.SetBrushImage(b, true);
					RollerBackground = b;
				}
				return m_rollerBackground;
			}
			set
			{
				if (m_rollerBackground != value)
				{
					// The old brush is detached first so it no longer drives this panel.
					if (m_rollerBackground != null)
						if (m_rollerBackground.HasPropertyChangedEvent)
							m_rollerBackground.PropertyChanged -= OnRollerBackgroundChanged;

					m_rollerBackground = value;

					if (m_rollerBackground != null)
					{
						m_rollerBackground.SharedImage = true;
						m_rollerBackground.PropertyChanged += OnRollerBackgroundChanged;

						// With rollers present, the change handler runs once to resize if needed.
						// The loop then copies the brush into every roller; reading Rollers there
						// creates the collection if it does not exist.
						if (m_rollers != null && m_rollers.Count > 0)
							OnRollerBackgroundChanged(this, new UIBrushEventArgs(BrushProperty.All));
						for (int i = 0; i < Rollers.Count; i++)
							Rollers[i].NormalBackground.Copy(m_rollerBackground);
					}
				}
			}
		}

		/// <inheritdoc />
        protected virtual void OnRollerBackgroundChanged(object sender, UIBrushEventArgs e)
		{
			// Copies the brush into each roller whose normal background differs from it. A full
			// rearrange is needed when the brush is an image brush or any roller's border
			// thickness changes; otherwise a repaint is enough.
			if (IsValid)
			{
				// resize
				int border = m_rollerBackground.BorderThickness;
				bool imagesChanged = UIBrush.IsImageBrush(m_rollerBackground);
                foreach (UIRoller r in Rollers)
				{
					if (!m_rollerBackground.Equals(r.m_baseAppearance.GetBackground(ElementState.Normal)))
					{
						if (r.NormalBackground.BorderThickness != border)
							imagesChanged = true;
						r.NormalBackground.Copy(m_rollerBackground);
					}
				}
				if (imagesChanged)
				{
                    ResetAutoSizeValue();
					Rearrange();
				}
				else
					Invalidate();
			}
		}

		/// <summary>
		/// OnRollerAdded compares this to the default to decide whether the panel value should
		/// override a new roller's own setting.
		/// </summary>
		private Size m_cellMinimumSize = UIBaseListView.DefaultMinCellSize;
		/// <summary>
		/// Get or set minimal size for roller's text.
		/// </summary>
		[System.ComponentModel.Category("Roller")]
        [System.ComponentModel.Description("Get or set minimal size for roller's text.")]
        public Size CellMinimumSize 
		{ 
			set
			{
				// Stored even when unchanged. Every roller is then updated and resized before one
				// rearrange of the panel.
				m_cellMinimumSize = value;
				if (IsValid)
				{
					foreach (UIRoller r in Rollers)
					{
						r.CellMinimumSize = m_cellMinimumSize;
						r.RecalculateSize(true);
					}
					Rearrange();
				}
			}
			get
			{
				return m_cellMinimumSize;
			}
		}

		#region Layout

		/// <summary>
		/// Gets the desired size of this control.
		/// </summary>
		public override Size DesiredSize
		{
			get
			{
				// Without a container, no measuring is attempted.
				if (ElementContainer == null)
					return DefaultSize;

				Size currentSize, ds;

				// A pending layout update is applied first so roller desired sizes are current.
				if (HasFlags(ElementInternalFlags.LayoutUpdated))
					UpdateLayout();
                if (m_rollers == null || m_rollers.Count <= 0)
                    return DefaultSize;

                currentSize = Size.Empty;
				// Widths add up and the height is the tallest roller. For example, rollers of
				// 60x200 and 90x180 give 150x200 before padding is added.
				foreach (UIRoller roller in m_rollers)
				{
					ds = roller.DesiredSize;
					currentSize.Width += ds.Width;
					if (currentSize.Height < ds.Height)
						currentSize.Height = ds.Height;
				}
                return AddPadding(currentSize);
            }
        }

		/// <summary>
		/// Call this method to arrange rollers.
		/// </summary>
		internal void Rearrange()
		{
			// Returns at once when a pass is already running or layout is suspended; the pending
			// flags then stay as they are.
			if (HasFlags(ElementInternalFlags.IsRearranging) || IsLayoutSuspended)
				return;
			bool bInvalidate = false;
			SetFlags(ElementInternalFlags.IsRearranging, true);

			try
			{
				// The background image is rebuilt for the current height before the rollers are
				// measured. Any exception in the pass is swallowed, and the flags below are
				// cleared either way.
				ValidateRollerBitmap(Size.Height);
				Graphics gx = null;
				try
				{
					gx = ElementContainer.CreateGraphics();
					// When rollers exist, Measure does not use this available size: auto-size uses
					// roller desired sizes, and fixed size uses ContentSize.
					Size sActualSize = Measure(gx, new Size(1000, 1000)); //compute the DesiredSize

					sActualSize = AddPadding(sActualSize);

					// Whether SetSize reports a change decides if the panel is repainted at the
					// end.
					bInvalidate = SetSize(sActualSize);

				}
				finally
				{
					if (gx != null)
						gx.Dispose();
				}
			}
			catch (Exception) { }
			SetFlags(ElementInternalFlags.RearrangePanel | ElementInternalFlags.IsRearranging, false);
            if (bInvalidate)
                Invalidate();

		}

		/// <summary>
		/// Builds a roller background image for the content height. For example, a height of 200
		/// with BorderOffset 2 and Padding.Vertical 10 gives 186. If CreateRollerImage returns
		/// null, the current background stays; otherwise the old custom image is disposed, and the
		/// new one is wrapped in a brush and assigned through RollerBackground, which pushes it to
		/// every roller.
		/// </summary>
		private void ValidateRollerBitmap(int height)
		{
			UIRoller firstRol = Rollers[0];

			height -= 2 * BorderOffset + Padding.Vertical;
			RollerBkgnd roller = firstRol.CreateRollerImage(height);

			if (roller != null)
			{
				if (m_customRollerBkg != null)
					m_customRollerBkg.Dispose();
				m_customRollerBkg = roller;
				UIBrush b = new UIBrush();
				m_customRollerBkg.SetBrushImage(b, true);
				RollerBackground = b;
			}
		}
		private RollerBkgnd m_customRollerBkg = null;
		/// <summary>
		/// The roller that receives mouse input from mouse down until mouse up.
		/// </summary>
		private UIRoller m_activeRoller = null;
		/// <summary>
		/// Blocks nested calls while the base and the rollers are being notified of a
		/// binding-context change.
		/// </summary>
		private bool m_bBindingContextChanging = false;


		/// <inheritdoc />
		protected internal override Size Measure(Graphics gx, Size availableSize)
		{
			// Without rollers, a fixed-size panel keeps the size it is offered, and an auto-sized
			// panel measures empty.
			if (!IsValid)
			{
				if (!AutoSize)
					return availableSize;
				else
					return Size.Empty;
			}

            Size currentSize = Size.Empty;
            Point location = Point.Empty;
            // This pass satisfies any pending rearrange request.
            SetFlags(ElementInternalFlags.RearrangePanel, false);
			if (AutoSize)
			{
				
				// Auto-size places rollers left to right at their desired widths. For example,
				// widths 60 and 90 put them at x = 0 and x = 60, for a total width of 150.
				foreach (UIRoller roller in Rollers)
                {
                    Size size = roller.DesiredSize;
					roller.SetRollerPosition(location, size);
                    location.X += size.Width;
	                currentSize.Height = size.Height;
                }
				// The height is always taken from the first roller after positioning.
				currentSize.Height = Rollers[0].Height;
				currentSize.Width = location.X;
				return currentSize;
			}
			else
			{
				// Fixed size shares the content width among the visible rollers. realWidth sums
				// every minimum width. optWidth sums the optimal widths that exceed their minimum,
				// and minTotalWidth sums the minimums of the other rollers.
				int optWidth, minTotalWidth, realWidth;
				optWidth = minTotalWidth = realWidth = 0;

				int count = Rollers.Count;

				//Get available width
				availableSize = ContentSize;
				currentSize = availableSize;
				RollerSizes[] list = new RollerSizes[count];
				count = 0;
				// Hidden rollers are skipped, so only the first count entries of list are filled.
				// Example: A (min 40, optimal 80) and B (min 50, optimal 30) give realWidth 90,
				// optWidth 80 and minTotalWidth 50.
				for (int ixRoller = 0; ixRoller < Rollers.Count; ixRoller++)
				{
					UIRoller roller = Rollers[ixRoller];
					if (!(roller.ElementIsVisible))
						continue;

					list[count] = new RollerSizes(roller);
					realWidth += list[count].minWidth;

					if (list[count].newWidth > list[count].minWidth)
					{
						optWidth += list[count].newWidth;
					}
					else
						minTotalWidth += list[count].minWidth;
					count++;
				}

				int desiredWidth = availableSize.Width;
				int remaining = desiredWidth;
				int totalWidth = optWidth + minTotalWidth;

				if (totalWidth > 0)
				{
					// When the total already equals the available width, each roller keeps the
					// optimal width set in RollerSizes.
					if (totalWidth != desiredWidth)
					{
						if (realWidth < desiredWidth)
						{
							float ratioOptWidth;
							// Example with A and B: available 260 exceeds the total of 130, so the
							// ratio is 2 and A gets 160. Available 110 gives (110-50)/80 = 0.75,
							// so A gets 60; in both cases the last roller, B, takes what remains
							// (100 or 50).
							if (currentSize.Width > totalWidth)
								ratioOptWidth = ((float)currentSize.Width) / ((float)totalWidth);
							else
								ratioOptWidth = ((float)(currentSize.Width - minTotalWidth)) / ((float)optWidth);

							for (int ixRoller = 0; ixRoller < count; ixRoller++)
							{
								RollerSizes rs = list[ixRoller];
								int optimalWidth = (int)(rs.newWidth * ratioOptWidth);
								// The last visible roller absorbs the remaining width, so
								// truncation never leaves a gap and the widths add up exactly to
								// the available width.
								if (ixRoller == count - 1)
									list[ixRoller].newWidth = remaining;
								else
									list[ixRoller].newWidth = (optimalWidth > rs.minWidth) ? optimalWidth : list[ixRoller].minWidth;

								remaining -= list[ixRoller].newWidth;
							}
						}
						else // tooSmall
						{
							// Not even the minimums fit, so the minimums shrink in proportion.
							// Example: available 72 against realWidth 90 gives 0.8, so A gets 32
							// and B, as the last roller, takes the remaining 40.
							float ratioMinWidth = ((float)currentSize.Width) / ((float)realWidth);
							for (int ixRoller = 0; ixRoller < count; ixRoller++)
							{
								if (ixRoller == count - 1)
									list[ixRoller].newWidth = remaining;
								else
									list[ixRoller].newWidth = (int)(list[ixRoller].minWidth * ratioMinWidth);
								remaining -= list[ixRoller].newWidth;
							}
						}
					}

					for (int ixRoller = 0; ixRoller < count; ixRoller++)
					{
						RollerSizes rs = list[ixRoller];
						UIRoller roller = rs.e;

						// SetCtrlWidth returns the size the roller actually takes. The next roller
						// starts at this roller's right edge.
						Size newWidth = roller.SetCtrlWidth(list[ixRoller].newWidth);
						roller.SetRollerPosition(location, newWidth);
						Rectangle bounds = roller.Bounds;
						location.X += bounds.Right - location.X;
					}
				}

				// The width is the full content width and the height comes from the first roller.
				currentSize.Height = Rollers[0].Height;
				return currentSize;
			}
		}
		/// <inheritdoc />
		internal override void Scale(SizeF factor, BoundsSpecified specified)
		{
			if (specified != BoundsSpecified.None)
			{
				// The minimum cell size scales whenever any bounds are specified. For example, a
				// factor of 1.5 turns 40x20 into 60x30; the cached auto-size value is then
				// invalidated.
				m_cellMinimumSize = new Size((int)(m_cellMinimumSize.Width * factor.Width), (int)(m_cellMinimumSize.Height * factor.Height));
			}
			if (m_rollers != null)
				m_rollers.Scale(factor, specified);
			SetFlags(ElementInternalFlags.ValidAutoSize, false);
			base.Scale(factor, specified);
		}
		#endregion

		#region Painting
		/// <inheritdoc />
		public override void SetAppearanceStyle(AppearanceStyle style, Color baseColor)
		{
			// Rollers get the style before the panel itself.
			if (m_rollers != null)
				m_rollers.SetAppearanceStyle(style, baseColor);
			base.SetAppearanceStyle(style, baseColor);
		}

		/// <inheritdoc />
		internal override void DrawElement(UIPaintEventArgs e, Point pos)
		{
			if (m_rollers != null)
			{
				// The region to redraw is the event clip, intersected with the Graphics clip when
				// that is not empty.
				Rectangle clip = e.Clip.Rectangle;
				Rectangle bounds = ContentRectangle;
				Rectangle gxClip = Rectangle.Round(e.Graphics.ClipBounds);
				if (!gxClip.IsEmpty)
					clip.Intersect(gxClip);
				bounds.Offset(pos.X, pos.Y);
				// When the region lies strictly inside the content area and one solid-filled
				// roller covers it, only that roller is drawn and the panel background is skipped.
				// A redraw of the whole content still goes through the normal path.
				if (bounds.Contains(clip) && bounds != clip)
				{
					Point location = pos;
					UIElement el = FullBkgndElement(ref clip, ref location);
					if (el != null && el != this)
					{
						el.DrawElement(e, location);
						return;
					}
				}
			}
			base.DrawElement(e, pos);
		}

        /// <inheritdoc />
		protected override void OnPaint(UIPaintEventArgs e, Rectangle rect)
        {
			if (m_rollers != null)
                m_rollers.Draw(e, rect);
		}

		/// <summary>
		/// Finds the first roller whose ContainClip accepts the clip. It returns that roller only
		/// if it has a solid fill, with location set to the roller position left by ContainClip;
		/// otherwise it returns null.
		/// </summary>
		private UIElement FullBkgndElement(ref Rectangle clip, ref Point location)
		{
			if (m_rollers != null)
			{
				Point locRol = ContentLocation;
				locRol.Offset(location.X, location.Y);
				foreach (UIRoller rol in m_rollers)
				{
					if (rol.ContainClip(ref clip, ref locRol))
					{
						if (rol.ActualDrawObjects.HasSolidFill)
						{
							location = locRol;
							return rol;
						}
						return null;
					}
				}
			}
			return null;
		}
		#endregion

		#region Events
		/// <summary>
		/// Converts the point to content coordinates and searches from the last roller to the
		/// first, so a later roller wins where bounds overlap. Hidden rollers are skipped.
		/// </summary>
		private UIRoller GetRollerAtPoint(Point pt)
		{
            if (m_rollers != null)
            {
                Rectangle contRect = ContentRectangle;
				if (contRect.Contains(pt.X, pt.Y))
				{
					pt.X -= contRect.Left;
					pt.Y -= contRect.Top;
					for (int i = m_rollers.Count - 1; i >= 0; i--)
					{
						UIRoller r = m_rollers[i];
						if (!r.ElementIsVisible)
							continue;
						if (r.Bounds.Contains(pt.X, pt.Y))
							return r;
					}
				}
            }
			return null;

		}

		/// <inheritdoc />
		protected internal override void OnMouseDown(UIMouseEventArgs e)
		{
            // The panel takes focus first. A disabled or hidden roller under the pointer is
            // ignored, so the event falls through to the base.
            ElementContainer.SetFocusedElement(this);
			m_activeRoller = GetRollerAtPoint(e.Location);
			if (m_activeRoller != null && !m_activeRoller.IsEnabledVisible)
				m_activeRoller = null;
			if (m_activeRoller != null)
			{
				m_activeRoller.Focus();
				e.Set(m_activeRoller, true);
				m_activeRoller.OnMouseDown(e);
				return;
            }
			base.OnMouseDown(e);
		}

		/// <inheritdoc />
		protected internal override void OnMouseMove(UIMouseEventArgs e)
		{
			// A captured roller receives moves even after the pointer leaves its bounds.
			if (m_activeRoller != null)
			{
				m_activeRoller.OnMouseMove(e);
				return;
			}
			base.OnMouseMove(e);
		}

		/// <inheritdoc />
		protected internal override void OnMouseUp(UIMouseEventArgs e)
		{
			// Capture is released after every mouse up, whoever handled it.
			if (m_activeRoller != null)
				m_activeRoller.OnMouseUp(e);
			else
				base.OnMouseUp(e);
			m_activeRoller = null;
		}

		/// <inheritdoc />
		protected internal override void OnBindingContextChanged(EventArgs e)
		{
			if (m_bBindingContextChanging)
				return;

			m_bBindingContextChanging = true;

			base.OnBindingContextChanged(e);

			// Each roller is told that its parent's binding context changed after the base has
			// processed the change.
			UIRollerCollection rollers = Rollers;
			if (rollers != null)
			{
				int count = rollers.Count;
				for (int i = 0; i < count; i++)
				{
					UIControl rc = rollers[i];
					if (rc != null)
					{
						rc.OnParentBindingContextChanged(e);
					}
				}
			}
			m_bBindingContextChanging = false;
		}

		/// <inheritdoc />
		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			// Left, Right and Tab move focus between rollers when nothing else handled the key.
			// KeyCode ignores modifiers, so Shift+Tab also moves right.
			if (IsValid && (!e.Handled) &&
				(e.KeyCode == Keys.Left || e.KeyCode == Keys.Right || e.KeyCode == Keys.Tab))
			{
				UIElement el = ElementContainer.FocusedElement;
				int n = 0;
				for (n = 0; n < m_rollers.Count; n++)
				{
					if (m_rollers[n] == el)
						break;
				}
				// If focus is on no roller, Left does nothing, and Right or Tab go to the first
				// roller. Example with three rollers: from roller 1, Left gives 0 and Right gives
				// 2; from roller 2, Right gives 3, which is out of range, so the key stays
				// unhandled.
				if (n == m_rollers.Count)
				{
					if (e.KeyCode == Keys.Left)
						return;
					n = 0;
				}
				else
				{
					n += (e.KeyCode == Keys.Left) ? -1 : 1;
				}
				if (n >= 0 && n < m_rollers.Count)
				{
					m_rollers[n].Focus();
					e.Handled = true;
				}
			}
		}


		/// <inheritdoc />
		public override bool SelectNextControl(UIElement ctl, bool forward, bool tabStopOnly, bool nested, bool wrap, bool allowOutsideControls)
		{
			return base.SelectNextControl(ctl, forward, tabStopOnly, nested, wrap, allowOutsideControls);
		}
		#endregion

		#region Themes
		/// <inheritdoc />
		internal override void OnSetTheme(UITheme theme)
		{
			// The base theme is applied first, then each roller receives the same theme.
			base.OnSetTheme(theme);
			foreach (UIRoller r in Rollers)
				r.OnSetTheme(theme);
		}

		/// <inheritdoc />
        internal override void ResetChildrenDrawObject(Internals.DrawObjects.Flags flags)
		{
			foreach (UIRoller r in Rollers)
				r.ResetActualDrawObjects(flags);
		}

		/// <inheritdoc />
        internal override void SetDefaultAppearance(UIElementAppearance p, UIStyle style)
		{
			// Normal-state text defaults to Tahoma 17 in DimGray. Resetting TextAlignment goes
			// through the override above, which may also pass it to the rollers.
			UIText it = p.ValidText(ElementState.Normal);
			it.Font = new Font("Tahoma", 17, FontStyle.Regular);
			it.ForeColor = Color.DimGray;

			TextAlignment = default(Renvaren.Drawing.Alignment);
		}
        #endregion

		#region UIListViewsMethods
		/// <summary>
		/// Raises the UIRollerPanel.RollerAdded event.
		/// </summary>
		/// <param name="e">A UIElementEventArgs that contains the event data.</param>
		protected internal virtual void OnRollerAdded(UIElementEventArgs e)
		{
			// Copies panel settings into a newly added roller. Colors and minimum cell size
			// overwrite the roller only when the panel has a value and the roller is still at its
			// default (Transparent or DefaultMinCellSize), so values set on the roller before
			// adding are kept.
			UIRoller listView = null;
			if (e.Element is UIRoller)
			{
				listView = e.Element as UIRoller;

				listView.TouchScrollFriction = m_touchScrollFriction;
				listView.ShowRollerTitles = ShowRollerTitles;
				listView.TextAlignment = TextAlignment;
				// Each roller receives its own clone of the title font.
				if( m_titleFont != null )
					listView.TitleTemplate.Font = (Font)m_titleFont.Clone();
				if( m_selection != null )
				{
					// The selected fore color is copied only when it is neither Transparent nor
					// Empty.
					if (m_selection.ForeColor != Color.Transparent)
						if (!m_selection.ForeColor.IsEmpty)
							listView.SelectedDataTemplate.ForeColor = m_selection.ForeColor;
					if (m_selection.Font != null)
						listView.SelectedDataTemplate.Font = m_selection.Font;
				}
				if (m_rollerForeColor != Color.Transparent && listView.DataTemplate.ForeColor == Color.Transparent)
					listView.DataTemplate.ForeColor = m_rollerForeColor;
				if (m_titleForeColor != Color.Transparent && listView.TitleTemplate.ForeColor == Color.Transparent)
					listView.TitleTemplate.ForeColor = m_titleForeColor;
				if (m_titleBackColor != Color.Transparent && listView.TitleTemplate.BackColor == Color.Transparent)
					listView.TitleTemplate.BackColor = m_titleBackColor;
				if (m_cellMinimumSize != UIBaseListView.DefaultMinCellSize && listView.CellMinimumSize == UIBaseListView.DefaultMinCellSize)
					listView.CellMinimumSize = m_cellMinimumSize;
				listView.Font = null; //this will invalidate the font, and it will be recalculated
				listView.AutoSize = AutoSize;
				
				// The background is copied only when it differs from the roller's normal
				// background.
				if (m_rollerBackground != null && !m_rollerBackground.Equals(listView.m_baseAppearance.GetBackground(ElementState.Normal)))
					listView.NormalBackground.Copy(m_rollerBackground);
				
				// These subscriptions connect roller selection events to the panel;
				// OnRollerRemoved detaches them.
				listView.SelectedIndexChanged += new SelectedIndexChangedEventHandler(OnSelectedIndexChanged);
				listView.SelectedIndexChanging += new SelectedIndexChangingEventHandler(OnSelectedIndexChanging);
			}

			// Layout is flagged in every case, even for elements that are not rollers. With layout
			// suspended, the flags stay set for a later pass.
			SetFlags(ElementInternalFlags.LayoutUpdated | ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds, true);
			if (!IsLayoutSuspended)
				Rearrange();
		}

		/// <summary>
		/// Raises the UIRollerPanel.RollerRemoved event.
		/// </summary>
		/// <param name="e">A UIRollerEventArgs that contains the event data.</param>
		protected internal virtual void OnRollerRemoved(UIElementEventArgs e)
		{
			UIRoller listView = null;

			// Removing works because a new delegate for the same method and target compares equal
			// to the one added in OnRollerAdded.
			if (e.Element != null && e.Element is UIRoller)
			{
				listView = e.Element as UIRoller;
				listView.SelectedIndexChanged -= new SelectedIndexChangedEventHandler(OnSelectedIndexChanged);
				listView.SelectedIndexChanging -= new SelectedIndexChangingEventHandler(OnSelectedIndexChanging);
			}

			SetFlags(ElementInternalFlags.LayoutUpdated | ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds, true);
			if (!IsLayoutSuspended)
				Rearrange();
		}


		/// <summary>
		/// Gets the collection of UIRollers managed by the UIRollerPanel.
		/// </summary>

		[System.ComponentModel.Category("Roller")]
		[System.ComponentModel.Editor(typeof(UIRollerCollectionEditor), typeof(UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UIRollerCollection Rollers
		{
			get
			{
				// Created on first access, so any read of Rollers leaves an empty collection
				// behind; IsValid reads the field and creates nothing.
				if (m_rollers == null)
					m_rollers = new UIRollerCollection(this);
				return m_rollers;
			}
		}

		
		/// <summary>
		/// Representes a collection of UIRoller objects.
		/// </summary>
		[System.ComponentModel.Editor(typeof(UIRollerCollectionEditor), typeof(UITypeEditor))]
		public class UIRollerCollection : UIBaseElementCollection
		{

			/// <summary>
			/// Constructor.
			/// </summary>
			/// <param name="owner">Panel that owns the collection.</param>
			public UIRollerCollection(UIRollerPanel owner)
				: base(owner)
			{

			}

			/// <summary>
			/// Adds object to the collection and raise events.
			/// </summary>
			/// <param name="value">UIRoller to add to the collection.</param>
			/// <returns>Zero-based index of added object.</returns>
			public int Add(UIRoller value)
			{
				return List.Add(value);
			}

			/// <summary>
			/// Adds UIRoller to the collection and raise events.
			/// </summary>
			/// <param name="value">UIRoller to add to the collection.</param>
			/// <param name="cellSize">Size of cell inside the adding roller.</param>
			/// <param name="title">Title of the added roller.</param>
			/// <returns>Zero-based index of added object.</returns>
			public int Add(UIRoller value, Size cellSize, String title)
			{
				// An empty cellSize leaves the roller's own CellSize; the title is always
				// assigned, even when null.
				if (!cellSize.IsEmpty)
					value.CellSize = cellSize;
				value.Title = title;
				return List.Add(value);
			}

			/// <summary>
			/// Inserts an object to the collection and raise events.
			/// </summary>
			/// <param name="index">Zero-based index where to insert object.</param>
			/// <param name="value">UIRoller to insert.</param>            
			public void Insert(int index, UIRoller value)
			{
				List.Insert(index, value);
			}

			/// <summary>
			/// Removes object from the collection and raise events.
			/// </summary>
			/// <param name="value">Object to remove.</param>
			public void Remove(UIRoller value)
			{
				List.Remove(value);
			}


			/// <summary>
			/// Indexer.
			/// </summary>
			public new UIRoller this[int index]
			{
				get
				{
					// An index out of range returns null instead of throwing, and the setter
					// ignores it; Rollers[0] on an empty collection is therefore null.
					if (index >= 0 && index < List.Count)
						return (UIRoller)InnerList[index];
					else
						return null;
				}
				set
				{
					if (index >= 0 && index < List.Count)
						List[index] = value;
				}
			}

            /// <summary>
            /// Every addition reaches the panel's OnRollerAdded, which copies settings and
            /// rearranges; removals reach OnRollerRemoved the same way.
            /// </summary>
            internal override void OnElementAdded(UIElement e)
			{
				((UIRollerPanel)m_owner).OnRollerAdded(new UIElementEventArgs(e));
            }

            internal override void OnElementRemoved(UIElement e)
			{
				((UIRollerPanel)m_owner).OnRollerRemoved(new UIElementEventArgs(e));
            }
        }
		#endregion

		#region Hidden properties
		UIRollerCollection m_rollers;

        /// <summary>
        /// Gets the value indicating whether the roller panel contains some items.
        /// </summary>
		[System.ComponentModel.Browsable(false)]
		[System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsValid
		{
			get
			{
				// True only when the collection exists and holds at least one roller. It never
				// creates the collection.
				return m_rollers != null && m_rollers.Count > 0;
			}
		}

		/// <inheritdoc />
		protected internal override void OnGotFocus()
		{
			base.OnGotFocus();
			// Focus moves on to the first roller so arrow-key navigation starts there.
			if (IsValid)
				m_rollers[0].Focus();
		}

		/// <inheritdoc />
		[System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[System.ComponentModel.Browsable(false)]
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				base.Text = value;
			}
		}

		/// <inheritdoc />
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new Color BackColor
		{
			// Hidden from the property grid and from serialization, but still passed through to
			// the base.
			get { return base.BackColor; }
			set { base.BackColor = value; }
		}

		/// <inheritdoc />
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new Renvaren.Drawing.GradientColor BackgroundGradient
		{
			get { return base.BackgroundGradient; }
			set { base.BackgroundGradient = value; }
		}

		/// <inheritdoc />
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new Image BackgroundImage
		{
			get { return base.BackgroundImage; }
			set { base.BackgroundImage = value; }
		}

		/// <inheritdoc />
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new ImageLayout BackgroundImageLayout
		{
			get { return base.BackgroundImageLayout; }
			set { base.BackgroundImageLayout = value; }
		}

		/// <inheritdoc />
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new ImageBrushProperties BackgroundImageProperties
		{
			get { return base.BackgroundImageProperties; }
			set { base.BackgroundImageProperties = value; }
		}

		/// <inheritdoc />
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new UIBrush DisabledBackground
		{
			get { return base.DisabledBackground; }
		}

		/// <inheritdoc />
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new UIBrush FocusedBackground
		{
			get { return base.FocusedBackground; }
		}


		/// <inheritdoc />
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new Thickness Padding
		{
			// Hidden from the designer, yet Measure, Rearrange, ValidateRollerBitmap and
			// OnLayoutUpdated still include it in their size calculations.
			get { return base.Padding; }
			set { base.Padding = value; }
		}

		#endregion
	}
}
