/*
 * Implements a visual element that draws inside a host control instead of owning a window, and a
 * nested collection that holds a panel's children. Layout setters mostly record intent in the flag
 * word m_privateFlags (LayoutUpdated, RearrangePanel, RecalculateBounds) and call OnLayoutChanged.
 * The Bounds getter, DrawElement and the panel positioning methods later turn that into real
 * bounds. Appearance lives in m_baseAppearance, which can be shared with a theme style until a
 * per-element edit clones it, while DrawObjects caches drawing data and is rebuilt only when
 * flagged. Coordinates are converted by walking the parent chain and adding each ancestor's
 * location and content offset.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.Drawing;
using Renvaren.UIElements.Controls;
using System.ComponentModel.Design;
using System.Drawing.Imaging;
using System.Resources;
using Renvaren.UIElements.Internals;
using Renvaren.UIElements.Themes;




namespace Renvaren.UIElements
{
	using System.Linq;
	using Renvaren.UIElements.Design;
	using Theme = Renvaren.UIElements.Themes.UIThemeManager;

#pragma warning disable 1591

	/// <summary>
	/// Derives from Component so the element can be sited on a design surface. Its Name then falls
	/// back to the site name.
	/// </summary>
	[Designer(typeof(Renvaren.UIElements.Design.UIElementDesigner), typeof(IDesigner))]
	public class UIElement : System.ComponentModel.Component
	{
		/// <summary>
		/// Creates m_invalid once, with no owner. Dispose installs it after freeing an owned
		/// appearance, so members that dereference m_baseAppearance after disposal still find an
		/// object. DisposeAppearence refuses to dispose it.
		/// </summary>
		static UIElement()
		{
			m_invalid = new UIElementAppearance(null);
		}
		///////////////////////////////////////////////////////////////////////////
		#region Properties and footpring
        [RefreshProperties(RefreshProperties.All), Browsable(false)]
        public ElementLayout Layout
        {
            // Returns the stored layout struct as is; a pending RecalculateBounds does not affect
            // it.
            get { return this.m_layout; }

            // Replaces the whole layout in one step. Margin, alignment and size setters below each
            // change a single part of it.
            set
            {
                // The host's own panel keeps a layout fixed to the control's size by
                // SetContainerSize and OnContainerResized, so assignments to it are ignored here.
                if (this.m_layout != value && !IsContainersPanel)
                {
                    // LayoutUpdated is raised only when the size changes or an axis stretches,
                    // because only then can the content area differ. A plain move needs only a
                    // rearrange and new bounds.
                    if (value.Size != Size || value.HorizontalAlignment == HAlignment.Stretch || value.VerticalAlignment == VAlignment.Stretch)
                    {
                        SetFlags(ElementInternalFlags.LayoutUpdated, true);
                    }
                    // Both flags are set on every accepted change, so the next Bounds read
                    // recalculates and a parent panel that opts in rearranges.
                    m_privateFlags |= ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds;
                    m_layout = value;
                    // OnLayoutChanged runs UpdateLayout if LayoutUpdated is now set, and notifies
                    // the parent panel.
                    OnLayoutChanged(EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Hidden from serialization because the margin is part of Layout. A change sets all three
        /// layout flags, as a margin can change the size available to the element.
        /// </summary>
        [RefreshProperties(RefreshProperties.All), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Category("Layout")]
        public Thickness Margin
        {
            get { return m_layout.Margin; }

            set
            {
                if (m_layout.Margin != value && !IsContainersPanel)
                {
                    m_layout.Margin = value;
                    m_privateFlags |= ElementInternalFlags.LayoutUpdated | ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds;
                    OnLayoutChanged(EventArgs.Empty);
                }
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), RefreshProperties(RefreshProperties.All), Category("Layout")]
        public HAlignment HorizontalAlignment
        {
            get { return m_layout.HorizontalAlignment; }

            set
            {
                if (m_layout.HorizontalAlignment != value && !IsContainersPanel)
                {
                    // Stretch is refused silently on an axis whose layout rules lack
                    // HorizontalSizeable, for example an auto-sized element after
                    // SetLayoutBehavior. The previous alignment stays.
                    if ((m_layoutRules & LayoutBehaviorRules.HorizontalSizeable) == 0 && value == HAlignment.Stretch)
                        return;
                    m_layout.HorizontalAlignment = value;
                    m_privateFlags |= ElementInternalFlags.LayoutUpdated | ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds;
                    OnLayoutChanged(EventArgs.Empty);
                }
            }
        }

        [RefreshProperties(RefreshProperties.All), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Category("Layout")]
        public VAlignment VerticalAlignment
        {
            get { return m_layout.VerticalAlignment; }

            set
            {
                if (m_layout.VerticalAlignment != value && !IsContainersPanel)
                {
                    // Same guard as the horizontal case: without VerticalSizeable,
                    // VAlignment.Stretch is dropped and the old alignment is kept.
                    if ((m_layoutRules & LayoutBehaviorRules.VerticalSizeable) == 0 && value == VAlignment.Stretch)
                        return;
                    m_layout.VerticalAlignment = value;
                    m_privateFlags |= ElementInternalFlags.LayoutUpdated | ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds;
                    OnLayoutChanged(EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// True when the final size depends on the area it is placed in: either axis stretches, or
        /// a stored width or height is still 0.
        /// </summary>
        internal bool MeasureNeeded()
        {
            return m_layout.HorizontalAlignment == HAlignment.Stretch || m_layout.VerticalAlignment == VAlignment.Stretch || m_layout.Width == 0 || m_layout.Height == 0;
        }
		#endregion // Public Properties and Methods


		///////////////////////////////////////////////////////////////////////////
		#region Global
		private string m_name;
		public static readonly string DataContextSource = "(DataContext)";

		/// <summary>
		/// Set at the very start of Dispose, whatever disposing is. IsLayoutSuspended and
		/// SelectNextControl check it so a disposed element takes no further part in layout or
		/// focus.
		/// </summary>
		internal bool m_isDisposed;
		/// <summary>
		/// The draw cache is created before any style is applied. StyleInitialized is set only
		/// after OnInitializeStyle returns, and CanInvalidate requires it, so invalidations made
		/// while the first style is applied are no-ops.
		/// </summary>
		public UIElement()
		{
            m_actualDrawObjects = new DrawObjects();
			// With both arguments null, the current theme's style for this element is applied, and
			// a private appearance is created if the style supplied none.
			OnInitializeStyle(null, null);
			SetFlags(ElementInternalFlags.StyleInitialized, true);
		}
		#endregion // Global

		///////////////////////////////////////////////////////////////////////////
		#region Clean UP
		protected override void Dispose(bool disposing)
		{
			// Marked disposed before anything is released, so calls made during teardown already
			// see IsDisposed as true.
			m_isDisposed = true;
			if (disposing)
			{
                if (m_actualDrawObjects != null)
                {
				    // Releases the cached pens, brushes and regions before the reference is
				    // dropped. ResetActualDrawObjects tolerates the null that follows.
				    m_actualDrawObjects.Empty();
                    m_actualDrawObjects = null;
                }
				if (_SavedBackground != null)
				{
					_SavedBackground.Dispose();
					_SavedBackground = null;
				}
				// Only an appearance owned by this element is disposed. A style appearance shared
				// with other elements is left intact and the sentinel takes its place.
				if (DisposeAppearence())
					m_baseAppearance = m_invalid;

				// Going through the Parent setter removes the element from its panel's Children
				// collection.
				Parent = null;
			}

			// Cleared directly as well, because the Parent setter only edits the panel's
			// collection and does not assign m_parent.
			m_parent = null;
			base.Dispose(disposing);
		}

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsDisposed
		{
			get { return m_isDisposed; }
		}

		#endregion // Clean Up

		///////////////////////////////////////////////////////////////////////////
		#region Scaling - HighDPI
		public void Scale(SizeF factor)
		{
			// Public entry scales every dimension by passing BoundsSpecified.All.
			Scale(factor, BoundsSpecified.All);
		}

		internal virtual void Scale(SizeF factor, BoundsSpecified specified)
		{
			// Virtual so derived elements can scale extra state before or after the base scaling.
			ScaleElement(factor, specified);
		}

		/// <summary>
		/// Scales layout, padding, corner radius and appearance by the same factors. The radius
		/// uses only the width factor and is truncated to short: radius 6 at factor 1.5 becomes 9,
		/// and at 1.25 becomes 7.
		/// </summary>
		internal void ScaleLayout(SizeF factor)
		{
			this.m_layout.Scale(factor.Width, factor.Height);
			this.m_padding.Scale(factor.Width, factor.Height);
			m_roundedCornerRadius = (short)(m_roundedCornerRadius * factor.Width);
			if (m_baseAppearance != null)
				m_baseAppearance.Scale(factor.Width, factor.Height);
			// Forces a full relayout. Clearing ValidAutoSize makes an auto-sized element measure
			// itself again at the new scale.
			m_privateFlags |= ElementInternalFlags.LayoutUpdated | ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds;
			m_privateFlags &= ~(ElementInternalFlags.LockOnResized | ElementInternalFlags.ValidAutoSize);
		}

		protected virtual void ScaleElement(SizeF factor, BoundsSpecified specified)
		{
			// With BoundsSpecified.None nothing is scaled and no LayoutChanged is raised.
			if (specified != BoundsSpecified.None)
			{
				ScaleLayout(factor);
				OnLayoutChanged(EventArgs.Empty);
			}
		}
		#endregion //Scaling

		///////////////////////////////////////////////////////////////////////////
		#region Design Support
		/// <summary>gets or sets the name of the element. The name identifies the element 
		/// and can be used to search an element in a hierarchy of elements</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string Name
		{
			// An explicit name wins. Otherwise the designer site's name is used. The result is
			// never null: it falls back to "".
			get
			{
				string n = m_name;
				if (string.IsNullOrEmpty(n))
				{
					if (Site != null)
						n = Site.Name;
					if (n == null)
						n = "";
				}
				return n;
			}
			// An empty string is stored as null so that the getter falls back to the site name.
			set
			{
				if (string.IsNullOrEmpty(value))
					m_name = null;
				else
					m_name = value;
			}
		}


		#endregion // Design Support

		///////////////////////////////////////////////////////////////////////////
		#region Appearance
		/// <SUMMARY>Gets or sets a value that determines the appearance of the UIElement.</SUMMARY>
        [Category("Appearance")]
		internal AppearanceStyle AppearanceStyle
		{
			// Reads the style tag of the current appearance, which may be a shared style
			// appearance.
			get { return m_baseAppearance.AppearanceStyle; }
			set
			{
				if (m_baseAppearance.AppearanceStyle != value)
				{
					// Custom cannot be chosen directly. It is reached only when a brush is edited,
					// through OnBackgroundChanged.
					if (value == AppearanceStyle.Custom) 
						return;
					Color color;
					// A named style takes its base color from the control color of the theme style
					// that already exists for this element. Without such a style the assignment is
					// ignored.
					if (value != AppearanceStyle.Default)
					{
						UIStyle style = UIThemeManager.CurrentTheme.GetExistingStyle(this);
						if (style == null) 
							return;
						color = style.Colors.Control;
					}
					else
						color = Color.Transparent;
					SetAppearanceStyle(value, color);
				}
			}
		}


		/// <summary>
		/// Only the named styles are written out. Default needs nothing, and Custom is expressed
		/// through the individual background properties.
		/// </summary>
		protected virtual bool ShouldSerializeAppearanceStyle()
		{
			return m_baseAppearance.AppearanceStyle != AppearanceStyle.Default && 
				m_baseAppearance.AppearanceStyle != AppearanceStyle.Custom; 
		}


		/// <summary>Sets the appearance and control style with inherited color. The background is set like parent background.</summary>
		/// <param name="style">UIElement appearance style </param>
		/// <param name="baseColor">by default, the ActualApperance colors was set from system colors, this constructor allowes you to set all of the colours you need 
		/// that the system determines how to set the various portions of the control.</param>
		/// <remarks><para>If you want to revert to the previous Appearance and style, and add the newly set Background, use this version you should pass color transparent
		/// like SetAppearanceStyle(AppearanceStyle.Custom, Color.Transparent).</para>
		/// <para>See also SetBackground</para>
		/// </remarks>
		public virtual void SetAppearanceStyle(AppearanceStyle style, Color baseColor)
		{
			// Marks the draw cache dirty first, so the next ActualDrawObjects access rebuilds from
			// the new appearance.
			ResetActualDrawObjects(DrawObjects.Flags.DrawChanged);

			if (style == AppearanceStyle.Default)
			{
				// Default reapplies the current theme's style to this element and then lets the
				// virtual overload recolor from the style's colors.
				UIStyle sty = Theme.CurrentTheme.ApplyStyle(this) as UIStyle;
				if (sty != null)
				{
					// The tag is written before and after the virtual call. A brush edit inside
					// that call raises OnBackgroundChanged, which would otherwise leave the tag as
					// Custom.
					m_baseAppearance.AppearanceStyle = style;
					this.SetAppearanceStyle(m_baseAppearance, sty.Colors);
					m_baseAppearance.AppearanceStyle = style;
				}
			}
			else if (style != AppearanceStyle.Custom)
			{
				// A base color with alpha 0, such as Color.Transparent, ends the call early, with
				// no event and no invalidation.
				if (baseColor.A == 0) return;
				this.SetAppearanceStyle(new UIThemeStyle(baseColor) { Style = style });
			}
			
			// Raised for both Default and named styles, including a Default request for which the
			// theme had no style.
			if (AppearanceStyleChanged != null)
				AppearanceStyleChanged(this, EventArgs.Empty);

			Invalidate();
		}

		/// <summary>Sets the appearance style based on the UIThemeStyle</summary>
		internal void SetAppearanceStyle(UIThemeStyle color)
		{
			// Cloning first makes sure the recoloring below changes only this element's appearance
			// and not a style shared with other elements.
			CloneElementStyle();

			// The style tag is written again after the virtual recolor for the same reason as in
			// the public overload: brush edits inside it set Custom.
			m_baseAppearance.AppearanceStyle = color.Style;
			SetAppearanceStyle(m_baseAppearance, color);
			m_baseAppearance.AppearanceStyle = color.Style;
		}


		#endregion //Appearance
		///////////////////////////////////////////////////////////////////////////
		#region UIElementAppearance Management
		/// <summary>Gets the backgroundimage for NormalMode UIElement. 
		/// The background colors are empty as default: The appearance is 
		/// set from parent. You have to check them via IsEmpty, and set 
		/// the proper colors, if you want to diplay your own background.</summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public UIBrush NormalBackground
		{
			// Even reading this property detaches the element from a shared style. When the
			// appearance belongs to someone else, or has no normal brush, SetBackground clones the
			// appearance and creates or returns an owned brush.
			get
			{
				UIBrush brush = m_baseAppearance.GetBackground(ElementState.Normal);
				if ((brush == null) || (m_baseAppearance.Owner != this))
					brush = SetBackground(ElementState.Normal);
				return brush;
			}
		}


		protected virtual bool ShouldSerializeNormalBackground()
		{
			// Reading NormalBackground here can itself clone the appearance, as the getter does.
			return NormalBackground != null && !NormalBackground.IsEmpty;
		}

		/// <summary>Clears normal background</summary>
		public virtual void ResetNormalBackground()
		{
			// MakeNULL clears the existing brush in place, so the brush object and its
			// PropertyChanged subscription stay.
			ResetActualDrawObjects(DrawObjects.Flags.BkgndChanged);
			if (NormalBackground != null)
				NormalBackground.MakeNULL();
		}


		/// <SUMMARY>Gets or sets the background color for the normal mode of the element</SUMMARY>
        [Description("The background color used to display text and graphics in the element.")]
		[Category("Appearance")]
		public Color BackColor
		{
			// Reads from the current appearance without cloning. Writes go through
			// NormalBackground, which clones first.
			get { return m_baseAppearance.Background.BackColor; }
			set
			{
				// An empty color is normalized to Transparent, so the comparison and the stored
				// value agree.
				if (value.IsEmpty)
					value = Color.Transparent;
				// The draw cache is flagged even when the value does not change.
				ResetActualDrawObjects(DrawObjects.Flags.BkgndChanged);
				if (m_baseAppearance.Background.BackColor != value)
				{
					NormalBackground.BackColor = value;
					Invalidate();
				}
			}
		}
  
        /// <summary>Gets or sets the background gradient for the normal mode of the element</summary>
		[Category("Appearance")]
		public Renvaren.Drawing.GradientColor BackgroundGradient
		{
			// Like BackColor, reading does not clone, but a real change goes through
			// NormalBackground and so detaches from a shared style.
			get { return m_baseAppearance.Background.Gradient; }
			set
			{
				ResetActualDrawObjects(DrawObjects.Flags.BkgndChanged);
				if (m_baseAppearance.Background.Gradient != value)
				{
					NormalBackground.Gradient = value;
					Invalidate();
				}
			}
		}

		protected virtual bool ShouldSerializeBackgroundGradient()
		{
			// Only a gradient that can actually be drawn is serialized. A non-null gradient that
			// cannot draw is treated as absent.
			return (BackgroundGradient != null) && BackgroundGradient.CanDraw; 
		}

		public virtual void ResetBackgroundGradient()
		{
			// Assigning null goes through the setter, so the draw cache is flagged and a change
			// repaints.
			BackgroundGradient = null;
		}

		/// <summary>Gets or sets the background image for the normal mode of the element</summary>
		[Category("Appearance")]
		public Image BackgroundImage
		{
			// Reads the image from the current appearance. The setter below compares by reference.
			get { return m_baseAppearance.Background.Image; }
			set
			{
				ResetActualDrawObjects(DrawObjects.Flags.BkgndChanged);
				if (m_baseAppearance.Background.Image != value)
				{
					NormalBackground.Image = value;
					Invalidate();
				}
			}
		}

		protected virtual bool ShouldSerializeBackgroundImage()
		{
			// Any non-null image is written out.
			return BackgroundImage != null;
		}

		public virtual void ResetBackgroundImage()
		{
			BackgroundImage = null;
		}

		/// <summary>Gets or sets the image layout for the background image of the element</summary>
		[Category("Appearance")]
		public ImageLayout BackgroundImageLayout
		{
			get { return m_baseAppearance.Background.ImageLayout; }
			set
			{
				// Changes go to the element's own normal brush through NormalBackground.
				if (m_baseAppearance.Background.ImageLayout != value)
				{
					NormalBackground.ImageLayout = value;
					Invalidate();
				}
			}
		}

		protected virtual bool ShouldSerializeBackgroundImageLayout()
		{
			// Tile is the default layout, so only other values are serialized.
			return BackgroundImageLayout != ImageLayout.Tile;
		}

		/// <summary>
		/// This is the same as setting the BackgroundImageLayout property to ImageLayout.Tile.
		/// </summary>
		public virtual void ResetBackgroundImageLayout()
		{
			BackgroundImageLayout = ImageLayout.Tile;
		}

		/// <summary>Gets or sets the image brush properties</summary>
		[Category("Appearance")]
		public ImageBrushProperties BackgroundImageProperties
		{
			get { return m_baseAppearance.Background.ImageBrushProperties; }
			// The value is handed to the owned normal brush on every assignment, without comparing
			// first.
			set { NormalBackground.ImageBrushProperties = value;}
		}

		protected virtual bool ShouldSerializeBackgroundImageProperties()
		{
			// Empty brush properties are the default and are not serialized.
			return !BackgroundImageProperties.IsEmpty;
		}

		/// <summary>This is the same as the flag IsAlphaImage = false and MaskingMap = true for the background image. </summary>
		public virtual void ResetBackgroundImageProperties()
		{
			BackgroundImageProperties = ImageBrushProperties.Empty;
		}

		/// <SUMMARY>Gets or sets the border thickness </SUMMARY>
        [Category("Appearance")]
		public int BorderThickness
		{
			// Read from the current appearance; assignment goes through NormalBackground.
			get { return m_baseAppearance.Background.BorderThickness; }
			set 
			{ 
				// Nothing is invalidated here. Layout and repaint are left to OnBackgroundChanged,
				// which SetBackground subscribes to the brush and which treats a reported
				// BorderThickness change as a layout change.
				if (m_baseAppearance.Background.BorderThickness != value)
				{
					NormalBackground.BorderThickness = value;
				}
			}
		}

		/// <SUMMARY>Gets or sets the color of the border, in the background of the UIElement.</SUMMARY>
		[Category("Appearance")]
		public Color BorderColor
		{
			// Same pattern as BackColor: empty becomes Transparent, and a real change goes through
			// the owned normal brush and repaints.
			get { return m_baseAppearance.Background.BorderColor; }
			set
			{
				if (value.IsEmpty)
					value = Color.Transparent;
				ResetActualDrawObjects(DrawObjects.Flags.BkgndChanged);
				if (m_baseAppearance.Background.BorderColor != value)
				{
					NormalBackground.BorderColor = value;
					Invalidate();
				}
			}
		}
        #endregion //UIElementAppearance Management
        #region Rounded Corners

        /// <summary>
        /// Effective radius used when drawing. It is 0 when the radius is not positive or no corner
        /// is selected for rounding.
        /// </summary>
        internal int GetCornerRoundRadius
        {
            get
            {
                if (m_roundedCornerRadius <= 0 || m_roundedCornerStyles == RoundedCornerStyles.None)
                    return 0;
                return m_roundedCornerRadius;
            }
        }

        /// <SUMMARY>Gets or sets the radius of the rounded corners of the UIElement</SUMMARY>
        [Category("Appearance")]
        public int RoundedCornerRadius
        {
            // Returns the stored radius even when RoundedCornerStyles is None;
            // GetCornerRoundRadius gives the effective value.
            get { return m_roundedCornerRadius; }
            set
            {
                // The value is cast to short when stored, so very large radii wrap around.
                if (m_roundedCornerRadius != value)
                {
                    ResetActualDrawObjects(DrawObjects.Flags.BkgndChanged);
                    m_roundedCornerRadius = (short)value;
                    // Padding is only ever raised to keep content clear of the corner arcs, unless
                    // DoNotOptimizePadding is set.
                    if (m_roundedCornerRadius > 0 && (HasFlags(ElementInternalFlags.DoNotOptimizePadding) == false))
                        OptimizePadding();
                    Invalidate();
                }
            }
        }

        /// <summary>
        /// Computes how far the middle of each corner arc lies inside the border and raises every
        /// padding side to at least that. For radius r the arc's 45° point is r − r/√2 in from each
        /// edge.
        /// </summary>
        private void OptimizePadding()
        {
            // The border thickness is taken off first, since the arc is measured inside the
            // border. BorderOffset is skipped while no appearance exists yet.
            int corner = m_roundedCornerRadius - (m_baseAppearance != null ? BorderOffset : 0);
            // Example: radius 10 and border 2 give corner 8. Then 8*8/2 = 32 in integer math, √32
            // + 0.5 ≈ 6.16 truncates to 6, and corner becomes 2. Padding below 2 on any side is
            // raised to 2.
            corner -= (int)(Math.Sqrt(corner * corner / 2) + 0.5);
            if (m_padding.Left < corner)
                m_padding.Left = corner;
            if (m_padding.Top < corner)
                m_padding.Top = corner;
            if (m_padding.Right < corner)
                m_padding.Right = corner;
            if (m_padding.Bottom < corner)
                m_padding.Bottom = corner;
        }

        /// <SUMMARY>Gets or sets the rounded corner styles (Top, Bottom, Left, Right)</SUMMARY>
        [Category("Appearance")]
        public RoundedCornerStyles RoundedCornerStyles
        {
            get { return m_roundedCornerStyles; }
            set
            {
                // A change flags the background cache because the corner shape is part of the
                // background path.
                if (m_roundedCornerStyles != value)
                {
                    ResetActualDrawObjects(DrawObjects.Flags.BkgndChanged);
                    m_roundedCornerStyles = value;
                    Invalidate();
                }
            }
        }

        protected virtual bool ShouldSerializeRoundedCornerStyles()
        {
            // All is the default, so only other combinations are serialized.
            return RoundedCornerStyles != RoundedCornerStyles.All;
        }

        /// <summary>Resets RoundedCornerStyles to All</summary>
        public virtual void ResetRoundedCornerStyles()
        {
            RoundedCornerStyles = RoundedCornerStyles.All;
        }


        #endregion //RCBrushStyles
        ///////////////////////////////////////////////////////////////////////////
		#region UIBrush Managment

        internal bool HasStateBackground(ElementState state)
		{
			// Looks only at the current appearance, shared or owned, and never clones.
			return m_baseAppearance.HasBackground(state);
		}

        internal UIBrush GetStateBackground(ElementState state)
		{
			// Returns the brush for a state without cloning. It can be null, or belong to a shared
			// style.
			return m_baseAppearance.GetBackground(state);
		}

        /// <summary>
        /// Returns a brush for the state that this element owns. The appearance is cloned if it is
        /// shared, and an empty brush is created if the state has none.
        /// </summary>
        internal UIBrush SetBackground(ElementState state)
		{
			CloneElementStyle();
			UIBrush brush = m_baseAppearance.GetBackground(state);
			if (brush == null)
				m_baseAppearance.SetBackground(state, brush = new UIBrush(-1));
			// The subscription guard stops OnBackgroundChanged from being attached twice to a
			// brush that already has it, such as one set up by AddAppearanceEvents.
			if (!brush.HasPropertyChangedEvent)
				brush.PropertyChanged += OnBackgroundChanged;
			return brush;
		}

		/// <summary> Clear all background (background colors and gradient etc.) properties and set transparent. </summary>
		/// <remarks>The base UIElement now is transparent. UIElement will call parent panel to fill it's client area. So it can be used in panels
		/// to display tranparent controls.</remarks>
		public void SetTransparentBackground()
		{
			// Clones first, so making the background transparent does not affect a style shared
			// with other elements.
			CloneElementStyle();
			m_baseAppearance.SetTransparent();
		}

		/// <summary>Represents the background for the Disabled mode of the element</summary>
		[Category("Appearance - Focused/Disabled/Pressed")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UIBrush DisabledBackground
		{
			// Same detach-on-read pattern as NormalBackground. The brush is serialized by content,
			// member by member.
			get
			{
				UIBrush brush = m_baseAppearance.GetBackground(ElementState.Disabled);
				if ((brush == null) || (m_baseAppearance.Owner != this))
                    brush = SetBackground(ElementState.Disabled);
				return brush;
			}
		}

		protected virtual bool ShouldSerializeDisabledBackground()
		{
			return DisabledBackground != null && !DisabledBackground.IsEmpty;
		}

		/// <summary>Resets to null brush.</summary>
		public virtual void ResetDisabledBackground()
		{
			ResetActualDrawObjects(DrawObjects.Flags.BkgndChanged);
			// Reading DisabledBackground may clone the appearance before the brush is cleared in
			// place.
			if (DisabledBackground != null)
				DisabledBackground.MakeNULL();
		}

        /// <summary>Represents the background for the Focused mode of the element</summary>
		[Category("Appearance - Focused/Disabled/Pressed")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public UIBrush FocusedBackground
		{
			get
			{
				// Same detach-on-read pattern for the focused state.
				UIBrush brush = m_baseAppearance.GetBackground(ElementState.Focused);
				if ((brush == null) || (m_baseAppearance.Owner != this))
                    brush = SetBackground(ElementState.Focused);
				return brush;
			}
		}

		protected virtual bool ShouldSerializeFocusedBackground()
		{
			return FocusedBackground != null && !FocusedBackground.IsEmpty;
		}

		/// <summary>Resets background to null</summary>
		public virtual void ResetFocusedBackground()
		{
			ResetActualDrawObjects(DrawObjects.Flags.BkgndChanged);
			if (FocusedBackground != null)
				FocusedBackground.MakeNULL();
		}


		/// <summary>
		/// Raised by SetAppearanceStyle after a Default or named style has been applied.
		/// </summary>
		internal event EventHandler AppearanceStyleChanged;
		/// <summary>
		/// Raised after OnPaint with the same content rectangle. It runs under the caller's clip,
		/// not the content clip.
		/// </summary>
		public event UIPaintEventHandler Paint;

		/// <summary>
		/// Override to draw content. rect is the content rectangle in host-control coordinates,
		/// already offset to the element's draw position, and the content clip applies when
		/// ClipContentArea is set.
		/// </summary>
		protected virtual void OnPaint(UIPaintEventArgs e, Rectangle rect) 
		{}
	
		/// <summary>
		/// Any edit to one of this element's brushes turns the style into Custom, because the
		/// appearance no longer matches a named style.
		/// </summary>
		protected virtual void OnBackgroundChanged(object sender, UIBrushEventArgs e)
		{
			m_baseAppearance.AppearanceStyle = AppearanceStyle.Custom;
			ResetActualDrawObjects(DrawObjects.Flags.BkgndChanged);
			
			// A border thickness change moves the content rectangle through BorderOffset. So
			// padding is re-optimized, the auto size is discarded and a full relayout runs.
			// Returning early is enough because OnLayoutChanged calls UpdateLayout, which
			// invalidates.
			if ((e.Property & BrushProperty.BorderThickness) == BrushProperty.BorderThickness)
			{
				if (m_roundedCornerRadius > 0 && (HasFlags(ElementInternalFlags.DoNotOptimizePadding) == false))
                    OptimizePadding();
				ResetAutoSizeValue();
				m_privateFlags |= ElementInternalFlags.LayoutUpdated | ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds;
				OnLayoutChanged(EventArgs.Empty);
				return;
			}
			Invalidate();
		}
		#endregion // UIBrush Management

		///////////////////////////////////////////////////////////////////////////
		#region Invalidation
		public bool Invalidate(Rectangle r)
		{
			if (CanInvalidate)
			{
				UIInvalidateEventArgs e = new UIInvalidateEventArgs(r);
				r = ElementToContainer(r);
				InvalidateControl(r);
				OnInvalidated(e);
				return true;
			}
			else if ((Invalidated != null) && m_control == null && IsTemplate)
			{
				OnInvalidated(new UIInvalidateEventArgs(r));
			}
			return false;
		}
		public bool Invalidate()
		{
			if (CanInvalidate)
			{
				// The event gets the element's own rectangle at origin 0,0. The host gets the same
				// area in container coordinates, sized from m_Bounds.
				Rectangle r = new Rectangle(0, 0, Width, Height);
				UIInvalidateEventArgs e = new UIInvalidateEventArgs(r);
				r = ElementToContainer();
				InvalidateControl(r);
				OnInvalidated(e);
				return true;
			}
			else if ((Invalidated != null) && m_control == null && IsTemplate)
			{
				OnInvalidated(new UIInvalidateEventArgs(new Rectangle(0, 0, Width, Height)));
			}
			return false;
		}
		/// <summary>
		/// r is in content coordinates. ContentToContainer adds this element's content offset as
		/// well as every ancestor's.
		/// </summary>
		public bool InvalidateContent(Rectangle r)
		{
			if (CanInvalidate)
			{
				UIInvalidateEventArgs e = new UIInvalidateEventArgs(r);
				r = ContentToContainer(r);
				InvalidateControl(r);
				OnInvalidated(e);
				return true;
			}
			else if ((Invalidated != null) && m_control == null && IsTemplate)
			{
				OnInvalidated(new UIInvalidateEventArgs(r));
			}

			return false;
		}
		public bool InvalidateContent()
		{
			if (CanInvalidate)
			{
				// Passes the content rectangle, which is relative to the element, to listeners,
				// and its container-coordinate form to the host.
				UIInvalidateEventArgs e = new UIInvalidateEventArgs(ContentRectangle);
				Rectangle r = ContentToContainer();
				InvalidateControl(r);
				OnInvalidated(e);
				return true;
			}
			else if ((Invalidated != null) && m_control == null && IsTemplate)
			{
				OnInvalidated(new UIInvalidateEventArgs(ContentRectangle));
			}
			return false;
		}
		
		/// <summary>
		/// Skips areas that lie entirely above or left of the host (Right or Bottom ≤ 0). A
		/// template element reaches the host only while CanInvalidateTemplate is set.
		/// </summary>
		private void InvalidateControl(Rectangle r)
		{
			if (m_control != null && r.Right > 0 && r.Bottom > 0)
			{
				if ((m_privateFlags & ElementInternalFlags.Template) == 0 ||
					((m_privateFlags & ElementInternalFlags.CanInvalidateTemplate) != 0)) // template is invalidated only when virtualizing
						m_control.Invalidate(r);
			}
		}
		public void Update()
		{
			// Control.Update makes the host repaint its pending invalid region at once instead of
			// waiting for the next paint message.
			if (m_control != null)
				m_control.Update();
		}
		/// <summary>
		/// Forces a synchronous repaint, but only when Invalidate actually queued one.
		/// </summary>
		public virtual void Refresh()
		{
			if (Invalidate())
				Update();
		}

		/// <summary>
		/// Uses the host control's graphics when there is one, otherwise screen graphics. Callers
		/// dispose the result, as Measure does with using.
		/// </summary>
		public Graphics CreateGraphics()
		{
			if (ElementContainer != null)
				return ElementContainer.CreateGraphics();

            ScreenGraphics sg = new ScreenGraphics();
			return sg.Graphics;
		}

		#endregion

		///////////////////////////////////////////////////////////////////////////
		#region Invalidated
		public event UIInvalidateEventHandler Invalidated;

		/// <summary>
		/// Raised by every Invalidate overload, with the area in element or content coordinates.
		/// </summary>
		protected virtual void OnInvalidated(UIInvalidateEventArgs e)
		{
			if (Invalidated != null)
				Invalidated(this, e);
		}

		/// <summary>
		/// newRect is in parent coordinates and is shifted into element coordinates by the current
		/// Location. The union covers both the old and the new area. Example: element at (10,10)
		/// sized 50×20 moving to (30,10): newRect becomes (20,0,50,20), and the union (0,0,70,20)
		/// is invalidated.
		/// </summary>
		private bool InvalidateChange(Rectangle newRect) // Invalidate old and new area
		{
			// Size and Location go through Bounds, so callers must call this before they change
			// m_layout or m_Bounds.
			Size size = Size;
			Point loc = Location;
			Rectangle r1 = new Rectangle(0, 0, size.Width, size.Height);
			newRect = new Rectangle(newRect.X - loc.X, newRect.Y - loc.Y, newRect.Width, newRect.Height);
			return Invalidate(Rectangle.Union(r1, newRect));
		}

		#endregion // Invalidated

		///////////////////////////////////////////////////////////////////////////
		#region Layout
		public event EventHandler LayoutChanged;
		/// <summary>
		/// Raised after any layout-affecting setter has updated the flags.
		/// </summary>
		protected virtual void OnLayoutChanged(EventArgs e)
		{
			// A pending LayoutUpdated is turned into an invalidation here. The real DoLayoutUpdate
			// happens at the next draw or measure.
			if ((m_privateFlags & ElementInternalFlags.LayoutUpdated) != 0)
				UpdateLayout();
			// Only a hosted child of a UIPanel that opts in with RearrangeOnChildLayoutChanged
			// affects its parent. The parent is flagged even when redraw is blocked, and it
			// rearranges at once only when this element can invalidate.
			if (m_control != null && m_parent != null && m_parent is UIPanel && m_parent.HasFlags(ElementInternalFlags.RearrangeOnChildLayoutChanged))
			{
				m_parent.m_privateFlags |= (ElementInternalFlags.LayoutUpdated | 
					ElementInternalFlags.RearrangePanel);
                if (CanInvalidate)
                    ((UIPanel)m_parent).RearrangeElements();
			}
			if (LayoutChanged != null)
				LayoutChanged(this, e);
		}

		/// <summary>
		/// Goes through ActualDrawObjects, so a dirty cache is rebuilt before the corner test.
		/// </summary>
		internal bool RectContainRoundedCorners(Rectangle r)
		{
            return ActualDrawObjects.RectContainRoundedCorners(Size, r);
		}

		/// <summary>
		/// Tests whether clip lies inside this visible element's area, moved by location into the
		/// caller's coordinates and, with rounded corners, shrunk by the corner offset. On success
		/// location is updated and true returned; otherwise location is unchanged.
		/// </summary>
		internal bool ContainClip(ref Rectangle clip, ref Point location)
		{
			if ((m_privateFlags & ElementInternalFlags.VisibilityMask) == ElementInternalFlags.Visible)
			{
                Rectangle r = Bounds; // relative to parent
				r.Offset(location);
                int radius;
                if ((radius = GetCornerRoundRadius) > 0)
                {
                    if ((radius = DrawObjects.CornerRoundOffset(radius, BorderOffset)) > 0)
                    {
                        r.Inflate(-radius, -radius);
                    }
                }
				if (r.Contains(clip))
				{
					location = r.Location;
                    location.Offset(radius, radius);
					return true;
				}
			}
			return false;
		}

        /// <summary>
        /// Called for the host's own panel before its background is drawn. It paints the parent's
        /// back color where the panel's fill will not cover. Returns true only on the
        /// rounded-corner path.
        /// </summary>
        private bool FillRoundedOrAlphaControlBkgnd(UIPaintEventArgs e)
        {
            // A fill with transparency gets the whole clip painted in the parent color first, when
            // that color is not fully transparent. This path returns false.
            if (ActualDrawObjects.HasTransparentFill)
            {
                Color backColor = ElementContainer.ParentBackColor;
                if (backColor.A > 0)
                    using (Brush b = new SolidBrush(backColor))
                        e.Graphics.FillRectangle(b, e.Clip.Rectangle);
            }
            else
            {
                int offset;
                // With rounded corners, only the corner squares that the clip reaches beyond the
                // inner, corner-free rectangle are painted, so the area outside each arc shows the
                // parent color.
                if ((offset = GetCornerRoundRadius) > 0)
                {
                    int internalOffset;
                    Rectangle bounds = new Rectangle(0, 0, Size.Width, Size.Height);
                    Rectangle clip = e.Clip.Rectangle;
                    Rectangle internalRect;
                    // Unused slots stay Rectangle.Empty, whose Right of 0 marks them as skipped in
                    // the loop below. A real corner square has Right ≥ offset > 0.
                    Rectangle[] r = new Rectangle[4]; // top/left, top/right, bottom/left, bottom/right
                    internalOffset = DrawObjects.CornerRoundOffset(offset, BorderOffset);
					internalRect = bounds;
					internalRect.Inflate(-internalOffset, -internalOffset);
                    // Example: a 100×40 element with radius 8 and a clip of (0,0,10,10) reaches
                    // only the top-left corner, so only r[0] = (0,0,8,8) is filled.
                    if (clip.Top < internalRect.Top)
                    {
                        if (clip.Left < internalRect.Left)
                            r[0] = new Rectangle(bounds.Left, bounds.Top, offset, offset);
                        if (clip.Right > internalRect.Right)
                            r[1] = new Rectangle(bounds.Right - offset, bounds.Top, offset, offset);
                    }
                    if (clip.Bottom > internalRect.Bottom)
                    {
                        if (clip.Left < internalRect.Left)
                            r[2] = new Rectangle(bounds.Left, bounds.Bottom - offset, offset, offset);
                        if (clip.Right > internalRect.Right)
                            r[3] = new Rectangle(bounds.Right - offset, bounds.Bottom - offset, offset, offset);
                    }

                    // The brush is created only if at least one corner needs painting, and
                    // disposed after the loop.
                    Brush backColor = null;
                    for (int i = 0; i < 4; i++)
                        if (r[i].Right != 0)
                        {
                            if (backColor == null)
                                backColor = new SolidBrush(ElementContainer.ParentBackColor);
                            e.Graphics.FillRectangle(backColor, r[i]);
                        }
                    if (backColor != null)
                        backColor.Dispose();
                    return true;
                }
            }
            return false;
        }



		#endregion // Layout
		///////////////////////////////////////////////////////////////////////////
		#region private member variables

		private Rectangle m_Bounds = Rectangle.Empty;

		/// <summary>
		/// A new element starts visible, focusable and a tab stop, and needs layout and bounds on
		/// first use.
		/// </summary>
		private ElementInternalFlags m_privateFlags =
			ElementInternalFlags.Visible | ElementInternalFlags.IsFocusable |
			ElementInternalFlags.LayoutUpdated | ElementInternalFlags.RecalculateBounds |
			ElementInternalFlags.IsTabStop;
		/// <summary>
		/// Internal so panels can read and adjust the layout of their children directly.
		/// </summary>
		internal ElementLayout m_layout = ElementLayout.Empty;
		/// <summary>
		/// Limits which of Location, Width, Height and stretch alignment the element accepts.
		/// SetLayoutBehavior and template registration change it.
		/// </summary>
		internal LayoutBehaviorRules m_layoutRules = LayoutBehaviorRules.MoveableAndSizeable;
		/// <summary>
		/// Inner spacing between the border and the content. It grows through OptimizePadding when
		/// corners are rounded.
		/// </summary>
		private Thickness m_padding = Thickness.Empty;
		#endregion

		///////////////////////////////////////////////////////////////////////////
		#region Bounds and transformations
		#region internal

		internal void ResetActualDrawObjects(DrawObjects.Flags flags)
		{
            if (m_actualDrawObjects != null)
			    m_actualDrawObjects.m_flags |= flags;
		}

        internal virtual void ResetChildrenDrawObject(DrawObjects.Flags flags) { }

        /// <summary>
        /// Rebuilds the cache only when BkgndChanged or DrawChanged is pending, then returns the
        /// shared instance.
        /// </summary>
        internal DrawObjects ActualDrawObjects
		{
			get
			{
				if ((m_actualDrawObjects.m_flags & (DrawObjects.Flags.BkgndChanged | DrawObjects.Flags.DrawChanged)) != 0)
					m_actualDrawObjects.Initialize(this);
				return m_actualDrawObjects;
			}
		}


        /// <summary>
        /// Rebuilds unconditionally for an explicit state, whatever the pending flags say.
        /// </summary>
        internal DrawObjects CreateActualDrawObjects(ElementState style)
		{
			m_actualDrawObjects.Initialize(this, style);
			return m_actualDrawObjects;
		}


		/// <summary>
		/// State priority is Disabled, then Pressed, then Focused. Focus counts only while hosted.
		/// Otherwise the enum's zero value is returned.
		/// </summary>
		internal ElementState State
		{
			get
			{
				if ((m_privateFlags & ElementInternalFlags.DisabledDraw) != 0)
					return ElementState.Disabled;

				if ((m_privateFlags & ElementInternalFlags.Pressed) != 0)
					return ElementState.Pressed;

				if ((m_control != null) && Focused)
					return ElementState.Focused;
				return 0;
			}
		}


		/// <summary>
		/// Lays the element out in an area of areaSize at areaLocation and draws it there.
		/// Afterwards m_Bounds is made relative to the area again. Example: margin 5 and
		/// areaLocation (100,0) give bounds (105,5) while drawing, and (5,5) after.
		/// </summary>
		internal void DrawElement(UIPaintEventArgs e, Point areaLocation, Size areaSize)
		{
			SetPosition(areaLocation, areaSize);
			DrawElement(e, m_Bounds.Location);
			m_Bounds.X -= areaLocation.X;
			m_Bounds.Y -= areaLocation.Y;
		}
        /// <summary>
        /// pos is the element's position in host-control coordinates. m_Bounds temporarily holds
        /// it, and the parent-relative location is restored at the end.
        /// </summary>
        internal virtual void DrawElement(UIPaintEventArgs e, Point pos)
        {
            // A pending layout update is done before drawing, and any auto size computed before it
            // is discarded.
            if ((m_privateFlags & ElementInternalFlags.LayoutUpdated) != 0)
            {
                m_privateFlags &= ~(ElementInternalFlags.LayoutUpdated |
                    ElementInternalFlags.LockOnResized | ElementInternalFlags.ValidAutoSize);
                DoLayoutUpdate();
            }

            // Read through Bounds, so a pending recalculation happens before the parent-relative
            // location is saved.
            Point parentPos = Bounds.Location;
            Graphics gx = e.Graphics;
            UIClip clip = e.Clip;
            UIClip myClip = UIClip.Empty;
            bool bPanel = IsContainersPanel;
            bool bRoundedCornerClip = (m_privateFlags & ElementInternalFlags.ClipRoundedBounds) != 0;

            // While AbsoluteBounds is set, coordinate conversions stop walking up at this element,
            // because its m_Bounds already holds host coordinates.
            SetFlags(ElementInternalFlags.AbsoluteBounds, true);
            // The pixels under the element are captured before it paints when SaveBackground is
            // flagged. Otherwise a bitmap left from an earlier capture is released.
            if ((m_privateFlags & ElementInternalFlags.SaveBackground) != 0)
            {
                SaveBackground(e, pos);
            }
            else if (_SavedBackground != null)
            {
                _SavedBackground.Dispose();
                _SavedBackground = null;
            }

            m_Bounds.Location = pos;

            // The content rectangle is moved into host coordinates to match the drawing position.
            Rectangle content = ContentRectangle;
            content.Offset(pos);

            // Only the host's own panel paints the parent color around rounded or translucent
            // corners.
            if (bPanel)
                FillRoundedOrAlphaControlBkgnd(e);

            ActualDrawObjects.StartDraw(e, this);


            int offset;
            // A rounded clip is needed when the corner inset intrudes into the content rectangle.
            // Example: bounds (0,0,100,40), inset 3 and no padding or border give content Left 0 <
            // 0+3, so the clip is used; padding 4 on every side avoids it.
            if (!bRoundedCornerClip && m_roundedCornerRadius > 0)
            {
                offset = m_actualDrawObjects.CornerRoundOffset();
                if (offset > 0)
                {
                    if (m_Bounds.Left + offset > content.Left || 
                        m_Bounds.Top + offset > content.Top ||
                        m_Bounds.Right - offset < content.Right ||
                        m_Bounds.Bottom - offset < content.Bottom)
                    {
                        bRoundedCornerClip = true;
                    }
                }
            }
            // When a rounded clip is used, the background draw is marked deferred so the draw
            // cache can draw it within the clip.
            if (bRoundedCornerClip) // will draw clip later
                m_actualDrawObjects.m_flags |= DrawObjects.Flags.DeferBkgndDraw;

            myClip = m_actualDrawObjects.SetClip(e, m_Bounds, bRoundedCornerClip);
            if (myClip.Region != null)
            {
                // The element's own clip is installed before the background only when rounding or
                // an external border needs it.
                if (m_actualDrawObjects.NeedClipRoundedArea || m_actualDrawObjects.ExternBorderDraw)
                    e.SetClip(myClip);
            }

            // m_Bounds is already at the draw position, so the background is filled with no extra
            // offset.
            OnPaintBackground(e, Point.Empty);

            // The content clip is added only when the current clip reaches outside the content
            // rectangle. Otherwise the existing clip is already tight enough.
            if (ClipContentArea)
            {
                if (myClip.Region != null)
                {
                    myClip.IntersectClip(e.Graphics, content);
                }
                else
                {
                    Rectangle r = e.Clip.Rectangle;
                    if (r.Left < content.Left || r.Top < content.Top || r.Right > content.Right || r.Bottom > content.Bottom)
                        myClip = new UIClip(e, content);
                }
            }

            // Content is painted under the element's clip, then the caller's clip is restored and
            // the region disposed. The rounded-clip counter on the event args is decremented when
            // the draw objects used a round clip.
            if (myClip.Region != null)
            {
                e.SetClip(myClip);
                OnPaint(e, content);
                e.SetClip(clip);
                myClip.Region.Dispose();
                if (m_actualDrawObjects.HasRoundClip)
                    e.RoundClipCounter--;
            }
            else
                OnPaint(e, content);

            if (Paint != null)
                Paint(this, e, content);

            // The border is drawn last so it stays on top of the content.
            m_actualDrawObjects.DrawBorder(e, m_Bounds);

			// Restores the parent-relative location saved before drawing and ends the
			// absolute-bounds phase.
			m_Bounds.Location = parentPos;
			SetFlags(ElementInternalFlags.AbsoluteBounds, false);
		}

		/// <summary>
		/// Drawing cache shared by the drawing, invalidation and hit-test helpers. It is set to
		/// null by Dispose.
		/// </summary>
		internal DrawObjects m_actualDrawObjects;

		// SavedBackground
		internal VirtualBitmap _SavedBackground = null;

		/// <summary>
		/// Fills only when the cache reports a fill. p is an extra offset added to m_Bounds.
		/// </summary>
		protected internal virtual void OnPaintBackground(UIPaintEventArgs e, Point p)
		{
			if (m_actualDrawObjects.HasFiil)
                m_actualDrawObjects.FillRectangle(e, m_Bounds, p, true);
		}
		#region SavedBackground

		/// <summary>
		/// Visible and StyleInitialized must be set. RedrawSuspended, HideInPanel, StyleApplying,
		/// IsScrolling and ParentHidden must all be clear. Then the element must be hosted by a
		/// control that allows invalidation.
		/// </summary>
		internal bool CanInvalidate
		{
			get
			{
				if ((m_privateFlags & (ElementInternalFlags.Visible | ElementInternalFlags.RedrawSuspended |
					ElementInternalFlags.HideInPanel | ElementInternalFlags.StyleInitialized |
					ElementInternalFlags.StyleApplying | ElementInternalFlags.IsScrolling | ElementInternalFlags.ParentHidden)) !=
					(ElementInternalFlags.Visible | ElementInternalFlags.StyleInitialized))
				{
					return false;
				}
                return m_control != null && m_control.CanInvalidate;
			}
		}
		/// <summary>
		/// The bitmap is allocated lazily, reused while the element does not grow, and reallocated
		/// only when it is larger in either dimension. A zero-sized element saves nothing.
		/// </summary>
		internal virtual void SaveBackground(UIPaintEventArgs e, Point pos)
		{
            Rectangle r = Bounds;
            Size sz = r.Size;
			if (_SavedBackground == null)
			{
				// Captures in 16-bit RGB565, which fits the color depth of the host graphics.
				if (sz.Width > 0 && sz.Height > 0)
					_SavedBackground = new VirtualBitmap(sz.Width, sz.Height, PixelFormat.Format16bppRgb565);
			}
			else if (sz.Width > this._SavedBackground.Width || sz.Height > this._SavedBackground.Height)
			{
				this._SavedBackground.Dispose();
				_SavedBackground = new VirtualBitmap(sz.Width, sz.Height, PixelFormat.Format16bppRgb565);
			}
			if (_SavedBackground != null)
				_SavedBackground.BlitFrom(e.Graphics, r, 0, 0);
		}
		/// <summary>
		/// Draws back only the part of the saved pixels that lies inside both the bounds and the
		/// clip. Example: bounds (10,10,50,20) and clip (0,0,30,30) intersect at (10,10,20,20),
		/// which is copied from bitmap area (0,0,20,20).
		/// </summary>
		internal virtual bool RestoreBackground(UIPaintEventArgs e, Point pos)
		{
			if (_SavedBackground != null)
			{
                Rectangle r = Bounds;
				Rectangle clip = Rectangle.Intersect(r, e.Clip.Rectangle);
				if (!clip.IsEmpty)
				{
					GraphicsEx.DrawImageEx(e.Graphics, _SavedBackground, clip.X, clip.Y, new Rectangle(clip.X - r.X, clip.Y - r.Y, clip.Width, clip.Height));
					return true;
				}
			}
			return false;
		}
		#endregion //SavedBackground
		#endregion //internal

		#region public
        /// <summary>
        /// The control that hosts and paints this element. Null until the element is attached,
        /// directly or through its parent.
        /// </summary>
        private UIElementControl m_control = null;

        /// <summary>
        /// Inherits the parent's host lazily and caches it in m_control, so later host checks on
        /// this element succeed as well.
        /// </summary>
        internal UIElementControl ElementContainer
		{
			get
			{
				if (m_control == null && m_parent != null && m_parent.m_control != null)
					m_control = m_parent.m_control;
				return m_control;
			}
		}

		/// <summary>
		/// Set by SetContainer and template registration, not by the Parent setter.
		/// </summary>
		private UIControl m_parent = null;
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public UIControl Parent
		{
			get { return m_parent; }
			// Only UIPanel parents are handled: the element leaves the old panel's Children and
			// joins the new one's. Assigning the same panel moves the element to the end of its
			// collection.
			set
			{
				if ((m_parent != null) && (m_parent is Renvaren.UIElements.UIPanel))
					((UIPanel)m_parent).Children.Remove(this);
				if ((value != null) && (value is UIPanel))
					((UIPanel)value).Children.Add(this);
			}
		}

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool SuspendedRedraw
		{
			// While set, CanInvalidate is false, so invalidations are dropped rather than queued.
			get { return (m_privateFlags & ElementInternalFlags.RedrawSuspended) == ElementInternalFlags.RedrawSuspended; }
			set { SetFlags(ElementInternalFlags.RedrawSuspended, value); }
		}


		/// <summary>Indicates whether the element is visible.</summary>
		[Category("Behavior")]
		[Description("Determines whether the element is visible or hidden.")]
		public bool Visible
		{
			// Any bit in VisibilityMask other than Visible means hidden.
			get
			{
				if ((m_privateFlags & ElementInternalFlags.VisibilityMask) != ElementInternalFlags.Visible)
					return false;
				
				// A non-template root element that is hosted is also hidden when its host control
				// or any control above it is hidden.
				if ((m_privateFlags & ElementInternalFlags.Template) != ElementInternalFlags.Template && m_parent == null && m_control != null)
					for (Control ctrl = m_control; ctrl != null; ctrl = ctrl.Parent)
					{
						if (!ctrl.Visible)
							return false;
					}
				return true;
			}
			set
			{
				// Compares only the Visible bit, not the full visibility state the getter uses.
				if (HasFlags(ElementInternalFlags.Visible) != value)
				{
					// Templates change the flag and raise the event but never invalidate or ask a
					// panel to rearrange.
					if (IsTemplate)
					{
						SetFlags(ElementInternalFlags.Visible, value);
						OnVisibleChanged(EventArgs.Empty);
						return;
					}
					
					// When showing, the flag is set before Invalidate, which requires Visible.
					// When hiding, the old area is invalidated before the flag is cleared.
					if (value)
					{
						SetFlags(ElementInternalFlags.Visible, value);
						OnVisibleChanged(EventArgs.Empty);
						Invalidate();
					}
					else
					{
						Invalidate();
						SetFlags(ElementInternalFlags.Visible, value);
						OnVisibleChanged(EventArgs.Empty);
					}
					// the panel places its children again (a stack closes the gap)
					if (m_parent is UIPanel && m_control != null)
						((UIPanel)m_parent).ChildPositionChanged(this);
				}
			}
		}
		public event EventHandler VisibleChanged;

		/// <summary>
		/// A hidden element releases its saved background and empties its draw cache. Both are
		/// rebuilt when it is drawn again.
		/// </summary>
		protected internal virtual void OnVisibleChanged(EventArgs e)
		{
			if ((m_privateFlags & ElementInternalFlags.VisibilityMask) != ElementInternalFlags.Visible)
			{
				if (_SavedBackground != null)
				{
					_SavedBackground.Dispose();
					_SavedBackground = null;
				}
				m_actualDrawObjects.Empty();
			}
			if (VisibleChanged != null)
				VisibleChanged(this, e);
		}
		internal bool ElementIsVisible
		{
			get { return (m_privateFlags & ElementInternalFlags.VisibilityMask) == ElementInternalFlags.Visible; }
		}


		/// <SUMMARY>Indicates whether the element is enabled. Enabled elements can receive focus. Disabled elements cannot receive focus.</SUMMARY>
		[Category("Behavior")]
		[Description("Indicates whether the element is enabled.")]
		public bool Enabled
		{
			// The getter tests the DisabledDraw bits while the setter changes Disabled. The
			// boolean SetFlags returns false when nothing changed, so repeating a value does
			// nothing.
			get { return (m_privateFlags & ElementInternalFlags.DisabledDraw) == 0; }
			set
			{
				// Templates take the flag change but get no notification or repaint.
				if (SetFlags(ElementInternalFlags.Disabled, !value) && !IsTemplate)
				{
                    ResetActualDrawObjects(DrawObjects.Flags.DrawChanged);
					OnEnabledChanged();
					Invalidate();
				}
			}
		}

		/// <summary>
		/// A focused element that becomes disabled passes focus on. If no next element took it, the
		/// host's focused element is cleared.
		/// </summary>
		protected internal virtual void OnEnabledChanged()
		{
			if (Focused)
			{
				SelectNextControl(true);
				if (Focused && m_control != null) // if focus container exists, clear focus of container
					m_control.SetFocusedElement(null);
			}
		}

		private object m_tag;
		[Category("Data")]
		[System.ComponentModel.Bindable(true)]
		[TypeConverter(typeof(StringConverter))]
		[Description("User-defined data associated with the element.")]
		public object Tag
		{
			get { return m_tag; }
			// Stored without conversion. The attribute's string converter only affects editing in
			// the property grid.
			set { m_tag = value; }
		}

		protected virtual bool ShouldSerializeTag()
		{
			return Tag != null;
		}

		public virtual void ResetTag()
		{
			Tag = null;
		}

		/// <SUMMARY>Moves this element to the top of the element order.</SUMMARY>
		public void BringToFront()
		{
			// Applies only to an element inside a UIPanel. It moves the element to the last index
			// of the Children collection.
			if (m_parent != null && m_parent is Renvaren.UIElements.UIPanel)
			{
				UIPanel parent = (UIPanel)m_parent;
				if (parent.HasChildren)
					parent.Children.BringToFront(this);
			}
		}

		/// <SUMMARY>Moves this element to the bottom of the element order.</SUMMARY>
		public void SendToBack()
		{
			// Moves the element to index 0 of its panel's Children collection.
			if (m_parent != null && m_parent is Renvaren.UIElements.UIPanel)
			{
				UIPanel parent = (UIPanel)m_parent;
				if (parent.HasChildren)
					parent.Children.SendToBack(this);
			}
		}




		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual LayoutBehaviorRules LayoutBehavior { get { return m_layoutRules; } }

		/// <summary>
		/// In auto-size mode RelativeSize is removed. An axis that may not be sized loses Stretch
		/// and is centered instead, since stretching would fight the computed size.
		/// </summary>
		internal virtual void SetLayoutBehavior(LayoutBehaviorRules layoutRules)
		{
			if (HasFlags(ElementInternalFlags.AutoSizeMode))
			{
				m_layoutRules = layoutRules & ~LayoutBehaviorRules.RelativeSize;
				if ((m_layoutRules & LayoutBehaviorRules.HorizontalSizeable) == 0 && m_layout.HorizontalAlignment == HAlignment.Stretch)
					m_layout.HorizontalAlignment = HAlignment.Center;
				if ((m_layoutRules & LayoutBehaviorRules.VerticalSizeable) == 0 && m_layout.VerticalAlignment == VAlignment.Stretch)
					m_layout.VerticalAlignment = VAlignment.Center;
			}
			else
			{
				m_layoutRules = layoutRules;
			}
		}

		[Category("Layout")]
		[Description("Use optimal control size. Size property is ignored.")]
		public bool AutoSize
		{
			get { return (m_privateFlags & ElementInternalFlags.AutoSizeMode) != 0; }
			set
			{
				// The boolean SetFlags reports only real changes. Turning auto size on discards
				// any cached size, then the owner is told and the element repainted.
				if (SetFlags(ElementInternalFlags.AutoSizeMode, value))
				{
					if (value)
						ResetAutoSizeValue();
					OnAutoSizeChanged();
					if (value)
						this.Invalidate();
				}
			}
		}
		/// <summary>
		/// Inside a panel, the panel recomputes the child's layout and default behavior. A
		/// stand-alone element gets the full MoveableAndSizeable rules.
		/// </summary>
		protected virtual void OnAutoSizeChanged()
		{
			if ((m_parent != null) && (m_parent is Renvaren.UIElements.UIPanel))
			{
				((UIPanel)m_parent).InitChildLayout(this);
				((UIPanel)m_parent).SetDefaultChildBehavior(this);
				SetFlags(ElementInternalFlags.RecalculateBounds, true);
			}
			else
				this.SetLayoutBehavior(LayoutBehaviorRules.MoveableAndSizeable);
		}

		/// <summary>
		/// Affects only auto-sized elements. It forces the next Bounds, Width or Height read to
		/// measure again.
		/// </summary>
		internal void ResetAutoSizeValue()
		{
			if ((m_privateFlags & ElementInternalFlags.AutoSizeMode) != 0)
			{
				m_privateFlags |= ElementInternalFlags.RecalculateBounds;
				m_privateFlags &= ~(ElementInternalFlags.LockOnResized | ElementInternalFlags.ValidAutoSize);
			}
		}

		/// <SUMMARY>
		/// Default size of the element. 
		/// </SUMMARY>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		protected internal virtual Size DefaultSize
		{ 
			// Used by DesiredSize when the element has no parent to measure against.
			get {return new Size(100, 20); }
		}
		#region Layout
		#region 3 positions witch can set


		/// <summary> Return the actual size of the element to be displayed. The size
		/// is not set by layout manager, should be the same as calculated by layout.
		/// Usually this difference is caused by clipped showing.</summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Size ActualSize
		{
			// Reads m_Bounds directly with no recalculation, so it reflects the last positioning
			// or drawing pass.
			get { return m_Bounds.Size; }
		}

		/// <summary> Return the actual left top corner of the element's client rectangle. 
		/// To optimize drawing, each control have now member of actual location will be 
		/// set in draw process. The client rectangle can be different from layout rectangle 
		/// if rounded corner or border is defined.</summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Point ActualLocation
		{
			// During DrawElement this holds the position in host coordinates; otherwise it is
			// relative to the parent.
			get { return m_Bounds.Location; }
		}

		#endregion // 3 positions
		#region common position access functions

		/// <remarks><para>It's not recommended to use this property in template mode, when rearranging,
		/// because UIGridPanel is rearraged in two steps: First it's set to maximum available size, and then fonal layout is calculated. 
		/// Please use ActualLocation in those cases. When control is moved, the layout is updated automatically.</para></remarks>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Category("Layout")]
		[RefreshProperties(RefreshProperties.All)]
		public Point Location
		{
			// Read through Bounds, so a pending recalculation runs first.
			get { return Bounds.Location; }
			set
			{
				// Ignored for the host's own panel and for elements without the Moveable rule. The
				// old and new areas are invalidated before the layout moves. LayoutUpdated is not
				// set because the size is unchanged.
				if (!IsContainersPanel && ((LayoutBehavior & LayoutBehaviorRules.Moveable) == LayoutBehaviorRules.Moveable))
				{
					InvalidateChange(new Rectangle(value.X, value.Y, m_Bounds.Width, m_Bounds.Height));
                    m_layout.Location = value;
					m_privateFlags |= ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds;
					OnLayoutChanged(EventArgs.Empty);
				}
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int Width
		{
			// An auto-sized element measures itself if needed. On a non-stretched axis the
			// measured layout width is returned; a stretched width depends on the area, so it
			// comes from Bounds.
			get
			{
				if ((m_privateFlags & ElementInternalFlags.AutoSizeMode) != 0)
				{
					if ((m_privateFlags & ElementInternalFlags.ValidAutoSize) == 0)
						SetAutosize();
					if (m_layout.HorizontalAlignment != HAlignment.Stretch)
						return m_layout.Width;
				}
				return Bounds.Width;
			}
			set
			{
				// Negative widths are clamped to 0 before comparing.
				if (value < 0) value = 0;
				if (this.m_layout.Width != value && ((LayoutBehavior & LayoutBehaviorRules.HorizontalSizeable) == LayoutBehaviorRules.HorizontalSizeable))
				{
					// For the host's own panel, resizing the host control replaces the layout
					// change.
					if (IsContainersPanel)
						SetContainerSize(new Size(value, Height));
					else
					{
						InvalidateChange(new Rectangle(m_Bounds.X, m_Bounds.Y, value, m_Bounds.Height));
                        m_layout.Width = value;
						m_privateFlags |= ElementInternalFlags.LayoutUpdated | ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds;
					}
				    OnLayoutChanged(EventArgs.Empty);
				}
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int Height
		{
			get
			{
				// Same rule as Width, vertically: a measured height when not stretched, otherwise
				// the height from Bounds.
				if ((m_privateFlags & ElementInternalFlags.AutoSizeMode) != 0)
				{
					if ((m_privateFlags & ElementInternalFlags.ValidAutoSize) == 0)
						SetAutosize();
					if (m_layout.VerticalAlignment != VAlignment.Stretch)
						return m_layout.Height;
				}
				return Bounds.Height;
			}
			set
			{
				// Negative heights are clamped to 0, and the assignment is ignored without
				// VerticalSizeable.
				if (value < 0) value = 0;
				if (m_layout.Height != value && ((LayoutBehavior & LayoutBehaviorRules.VerticalSizeable) == LayoutBehaviorRules.VerticalSizeable))
				{
					if (IsContainersPanel)
						SetContainerSize(new Size(Width, value));
					else
					{
						InvalidateChange(new Rectangle(m_Bounds.X, m_Bounds.Y, m_Bounds.Width, value));
                        m_layout.Height = value;
						m_privateFlags |= ElementInternalFlags.LayoutUpdated | ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds;
					}
				    OnLayoutChanged(EventArgs.Empty);
				}
			}
		}

        /// <remarks><para>It's not recommended to use this property in template mode, when rearranging,
        ///  because UIGridPanel is rearraged in two steps: First it's set to maximum available size, and then fonal layout is calculated. 
        /// Please use ActualSize in those cases. When control size is changed, the layout is updated automatically.</para></remarks>
        [RefreshProperties(RefreshProperties.All)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Category("Layout")]
		public Size Size
		{
			// Returns the measured layout size only when neither axis stretches; otherwise the
			// size from Bounds.
			get
			{
				if ((m_privateFlags & ElementInternalFlags.AutoSizeMode) != 0)
				{
					if ((m_privateFlags & ElementInternalFlags.ValidAutoSize) == 0)
						SetAutosize();
					if (m_layout.HorizontalAlignment != HAlignment.Stretch && m_layout.VerticalAlignment != VAlignment.Stretch)
						return m_layout.Size;
				}
				return Bounds.Size;
			}
			set
			{
                // Behavior is read once. Non-sizeable axes are pinned to their current size only
                // when the element is attached to a parent or host; a detached element accepts any
                // size.
                LayoutBehaviorRules behaviorRules = LayoutBehavior;
				if (value.Width < 0) value.Width = 0;
				if (value.Height < 0) value.Height = 0;
                if (m_parent != null || m_control != null)
                {
                    if ((behaviorRules & LayoutBehaviorRules.HorizontalSizeable) != LayoutBehaviorRules.HorizontalSizeable)
                        value.Width = Width;
                    if ((behaviorRules & LayoutBehaviorRules.VerticalSizeable) != LayoutBehaviorRules.VerticalSizeable)
                        value.Height = Height;
                }

				SetSize(value);
			}
		}

		#endregion //common position access functions
		#endregion //Layout


        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Rectangle Bounds
		{
			// Bounds are computed lazily. The flags are cleared before RecalculateBounds, so a
			// Bounds read made during the recalculation returns the current m_Bounds instead of
			// recursing.
			get
			{
				if ((m_privateFlags & ElementInternalFlags.RecalculateBounds) == ElementInternalFlags.RecalculateBounds)
				{
					m_privateFlags &= ~(ElementInternalFlags.RecalculateBounds | ElementInternalFlags.ValidAutoSize | ElementInternalFlags.LockOnResized);
					RecalculateBounds();
				}
				return m_Bounds;
			}
			set
			{
				// The host's own panel accepts only rectangles at origin 0,0.
				if (!IsContainersPanel || (value.Left == 0 && value.Top == 0))
				{
                    LayoutBehaviorRules layoutRule = LayoutBehavior;
					// An axis that may not be sized keeps its current length, and LayoutUpdated is
					// set so content is laid out again.
					if ((layoutRule & LayoutBehaviorRules.HorizontalSizeable) != LayoutBehaviorRules.HorizontalSizeable) 
					{
						SetFlags(ElementInternalFlags.LayoutUpdated, true);
						value.Width = Width;
					}
					if ((layoutRule & LayoutBehaviorRules.VerticalSizeable) != LayoutBehaviorRules.VerticalSizeable)
					{
						SetFlags(ElementInternalFlags.LayoutUpdated, true);
						value.Height = Height;
					}
					if ((layoutRule & LayoutBehaviorRules.Moveable) != LayoutBehaviorRules.Moveable)
						value.Location = Location;

					// Only a real difference creates a new layout. The rectangle becomes an
					// absolute Top/Left layout: (10,20,80,30) gives left margin 10, top margin 20
					// and size 80×30.
					if (m_layout.VerticalAlignment != VAlignment.Top ||
						m_layout.HorizontalAlignment != HAlignment.Left ||
						m_layout.LeftMargin != value.Left ||
						m_layout.Width != value.Width ||
						m_layout.TopMargin != value.Top ||
						m_layout.Height != value.Height)
					{
						InvalidateChange(value);
						m_layout = new ElementLayout(value);
						m_privateFlags |= ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds;
						OnLayoutChanged(EventArgs.Empty);
					}
				}
			}
		}

		/// <summary>
		/// Converts a point in this element's content coordinates to its parent's content
		/// coordinates. Example: location (10,5) with content offset (3,3) maps (0,0) to (13,8).
		/// </summary>
		internal virtual void TransformToContainer(ref Point point)
		{
			Point contentLocation = ContentLocation;
			Point location = Bounds.Location;
			point.Offset(location.X + contentLocation.X, location.Y + contentLocation.Y);
		}

		/// <summary>
		/// Inverse of TransformToContainer: subtracts location plus content offset.
		/// </summary>
		internal virtual void TransformFromContainer(ref Point point)
		{
			Point contentLocation = ContentLocation;
			Point location = Bounds.Location;
			point.Offset(-(location.X + contentLocation.X), -(location.Y + contentLocation.Y));
		}

		/// <summary>
		/// Undoes every ancestor's content transform, then this element's own location, turning
		/// host coordinates into element coordinates.
		/// </summary>
		public Point ElementFromContainer(Point containerCoordinates)
		{
			for (UIElement parent = Parent; parent != null; parent = parent.Parent)
				parent.TransformFromContainer(ref containerCoordinates);
			Point ownLocation = Bounds.Location;
			containerCoordinates.Offset(-ownLocation.X, -ownLocation.Y);
			return containerCoordinates;
		}

		public Rectangle ElementFromContainer(Rectangle containerCoordinates)
		{
			Point p = ElementFromContainer(containerCoordinates.Location);
			return new Rectangle(p.X, p.Y, containerCoordinates.Width, containerCoordinates.Height);
		}

		/// <summary>
		/// Returns the element's own rectangle in host coordinates, sized from m_Bounds.
		/// </summary>
		public Rectangle ElementToContainer()
		{
			Point p = ElementToContainer(Point.Empty);
			return new Rectangle(p.X, p.Y, m_Bounds.Width, m_Bounds.Height);
		}

		/// <summary>
		/// Returns the element's rectangle in host coordinates and, through visibleClip, the part
		/// left after clipping by each ancestor's content area. Scroll views also shift both by
		/// ViewOrigin minus ScrollPosition.
		/// </summary>
		internal Rectangle ElementToContainer(ref Rectangle visibleClip)
		{
			Rectangle r = Bounds;
			visibleClip = r;
			if ((m_privateFlags & ElementInternalFlags.AbsoluteBounds) == 0)
			{
				for (UIElement parent = Parent; parent != null; parent = parent.Parent)
				{
					Rectangle content = parent.ContentRectangle;
					Point location = parent.Bounds.Location;
					int dx;
					int dy;
					if (parent is UIScrollView)
					{
						UIScrollView scrollView = (UIScrollView)parent;
						dx = scrollView.ViewOrigin.X - scrollView.ScrollPosition.X;
						dy = scrollView.ViewOrigin.Y - scrollView.ScrollPosition.Y;
						r.Offset(dx, dy);
						visibleClip.Offset(dx, dy);
					}
					// The clip is cut to the parent's content area while still in that parent's
					// content coordinates, before shifting up one level.
					visibleClip.Intersect(new Rectangle(0, 0, content.Width, content.Height));
					dx = location.X + content.Left;
					dy = location.Y + content.Top;
					r.Offset(dx, dy);
					visibleClip.Offset(dx, dy);
					// Stops at an ancestor that is being drawn, because its bounds already hold
					// host coordinates.
					if ((parent.m_privateFlags & ElementInternalFlags.AbsoluteBounds) != 0)
						break;
				}
			}
			return r;
		}

		public Point ElementToContainer(Point point)
		{
			// X is read through Bounds, which recalculates if needed, so reading m_Bounds.Y on the
			// next line gets a fresh value.
			point.X += Bounds.Location.X;
			point.Y += m_Bounds.Y;
			// An element drawn with absolute bounds already has host coordinates, so no ancestors
			// are added.
			if ((m_privateFlags & ElementInternalFlags.AbsoluteBounds) == 0)
			{
				for (UIElement parent = Parent; parent != null; parent = parent.Parent)
				{
					parent.TransformToContainer(ref point);
					// The ancestor's own transform is applied before the loop stops at it, since
					// its bounds are absolute at this point.
					if ((parent.m_privateFlags & ElementInternalFlags.AbsoluteBounds) != 0)
						break;
				}
			}
			return point;
		}

		public Rectangle ElementToContainer(Rectangle r)
		{
			Point p = ElementToContainer(r.Location);
			return new Rectangle(p.X, p.Y, r.Width, r.Height);
		}

		public Rectangle ContentToContainer()
		{
			return ElementToContainer(ContentRectangle);
		}

		public Rectangle ContentToContainer(Rectangle r)
		{
			Point p = ContentToContainer(r.Location);
			return new Rectangle(p.X, p.Y, r.Width, r.Height);
		}

		/// <summary>
		/// point is in this element's content coordinates. This element's transform is applied
		/// first, then every ancestor's, with no stop at absolute bounds.
		/// </summary>
		public Point ContentToContainer(Point point)
		{
			for (UIElement element = this; element != null; element = element.Parent)
				element.TransformToContainer(ref point);
			return point;
		}

		public Rectangle ContentFromContainer(Rectangle containerCoordinates)
		{
			Point p = ContentFromContainer(containerCoordinates.Location);
			return new Rectangle(p.X, p.Y, containerCoordinates.Width, containerCoordinates.Height);
		}

		public Point ContentFromContainer(Point containerCoordinates)
		{
			// Inverse walk: the element's own transform is subtracted first, then each ancestor's.
			for (UIElement element = this; element != null; element = element.Parent)
				element.TransformFromContainer(ref containerCoordinates);
			return containerCoordinates;
		}

		/// <SUMMARY>Gets or sets the padding within an element</SUMMARY>
        [Category("Layout")]
        public Thickness Padding
		{
			get { return m_padding; }
			set
			{
				// A padding change discards the auto size and forces a full relayout, because the
				// content rectangle moves.
				if (m_padding != value)
				{
					m_padding = value;
					ResetAutoSizeValue();
					m_privateFlags |= ElementInternalFlags.LayoutUpdated | ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds;
					OnLayoutChanged(EventArgs.Empty);
				}
			}
		}

		internal int BorderOffset
		{
			// Negative border thickness counts as no border.
			get { int offset = m_baseAppearance.Background.BorderThickness; return offset > 0 ? offset : 0;}
		}


		/// <summary>
		/// Client rectangle relative to the element position.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual Rectangle ContentRectangle
		{
			// Size minus border on both sides and padding. Example: 100×40 with border 1 and
			// uniform padding 2 gives (3,3,94,34). The result is not clamped and can be negative.
			get
			{
				Size size = Size;
				int offset = BorderOffset;
				size.Width -= (2 * offset + m_padding.Horizontal);
				size.Height -= (2 * offset + m_padding.Vertical);
				return new Rectangle(offset + m_padding.Left, offset + m_padding.Top, size.Width, size.Height);
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Point ContentLocation
		{
			get { return ContentRectangle.Location; }
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Size ContentSize
		{
			get { return ContentRectangle.Size; }
		}

		/// <summary>
		/// Inverse of ContentRectangle's shrinking: content 94×34 with border 1 and padding 2 gives
		/// 100×40.
		/// </summary>
		internal Size AddPadding(Size contentSize)
		{
			int border = 2 * BorderOffset;
			contentSize.Width += (m_padding.Horizontal + border);
			contentSize.Height += (m_padding.Vertical + border);
			return contentSize;
		}

		/// <summary>
		/// Sets minimal size of element according alignement set.
		/// </summary>
		internal Size CorrectMeasure(Size contentSize)
		{
			int border = 2 * BorderOffset;
			if (HorizontalAlignment == HAlignment.Stretch)
				contentSize.Width += (m_padding.Horizontal + border);
			else
				contentSize.Width = m_layout.Width;

			if (VerticalAlignment == VAlignment.Stretch)
				contentSize.Height += (m_padding.Vertical + border);
			else
				contentSize.Height = m_layout.Height;
			return contentSize;
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public virtual Size DesiredSize
		{
			// Measured against the parent's content size. Without a parent, DefaultSize is used.
			get
			{
				if (m_parent != null)
				{
					return Measure(m_parent.ContentSize);
				}
				else
					return DefaultSize;
			}
		}

		/// <summary>
		/// A fixed size on both axes is returned without measuring. A hosted element measures with
		/// a graphics object from its host. An unhosted one gets only padding and border on
		/// stretched axes.
		/// </summary>
		public Size Measure(Size desiredArea)
		{
			if (m_layout.HorizontalAlignment != HAlignment.Stretch && m_layout.VerticalAlignment != VAlignment.Stretch)
				return this.Layout.Size;

			if (this.ElementContainer != null)
			{
                Size size;
				using (Graphics gx = this.ElementContainer.CreateGraphics())
				{
					size = Measure(gx, desiredArea);
				}
			    return size;
			}
			return CorrectMeasure(Size.Empty);
		}

		/// <summary>
		/// The base version takes the size the layout would give in desiredArea and passes it
		/// through CorrectMeasure. Overrides measure their content with gx.
		/// </summary>
		protected internal virtual Size Measure(Graphics gx, Size desiredArea)
		{
			Size size = m_layout.GetBounds(desiredArea).Size;
			return CorrectMeasure(size);
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsLayoutSuspended
		{
			// Unhosted elements, elements whose host suspends layout, and disposed elements all
			// count as suspended. RecalculateBounds then skips auto sizing.
			get { return (m_control == null) || m_control.IsLayoutSuspended || m_isDisposed; }
		}

		/// <summary>
		/// Invalidate and also rearrange in template position.
		/// </summary>
        public void UpdateLayout()
		{
			// Only marks and invalidates. DoLayoutUpdate runs at the next DrawElement, SetPosition
			// or SetAutosize.
			m_privateFlags |= ElementInternalFlags.LayoutUpdated;
			Invalidate();
		}

		/// <summary>
		/// Called by the positioning methods with the new bounds size whenever it changes.
		/// </summary>
		protected virtual void OnResize(Size newCtrlSize) { }

        /// <summary>
		/// Gets whether the element or one of its children has capture of the mouse.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool Capture
		{
			// Capture belongs to the host control. Without a host the getter is false and the
			// setter does nothing.
			get { UIElementControl ctrl = ElementContainer; return (ctrl != null) && (ctrl.MouseCapture == this); }
            set 
            { 
                UIElementControl ctrl = ElementContainer;
                if (ctrl != null)
                {
                    if (value)
                        ctrl.SetCapture(this);
                    else
                        ctrl.ReleaseCapture(this);
                }
            }
		}

		#region Event handling
		#region Mouse events
		public event UIMouseEventHandler MouseDown;
        protected internal virtual void OnMouseDown(UIMouseEventArgs e)
		{
			if (MouseDown != null)
				MouseDown(this, e);
		}
		public event UIMouseEventHandler MouseGestureStarted;
        /// <summary>
        /// The gesture direction is not passed on to MouseGestureStarted handlers.
        /// </summary>
        protected internal virtual void OnMouseGestureStarted(UIMouseEventArgs e, GestureDirection gesture)
		{
			if (MouseGestureStarted != null)
				MouseGestureStarted(this, e);
		}

        public event UIMouseEventHandler MouseMove;
        protected internal virtual void OnMouseMove(UIMouseEventArgs e)
		{
			if (MouseMove != null)
				MouseMove(this, e);
		}


		public event UIMouseEventHandler MouseUp;
		protected internal virtual void OnMouseUp(UIMouseEventArgs e)
		{
			if (MouseUp != null)
				MouseUp(this, e);
		}

        public event UIMouseEventHandler Click;
		protected internal virtual void OnClick(UIMouseEventArgs e)
		{
			if (Click != null)
				Click(this, e);
		}

		#endregion //Mouse events
		#region Key events
		public event KeyEventHandler KeyDown;

		protected virtual void OnKeyDown(KeyEventArgs e)
		{
			if (KeyDown != null)
				KeyDown(this, e);
		}

		/// <summary>
		/// Handlers run first. An unhandled arrow key moves focus: Right and Down forward, Left and
		/// Up backward. Tab moves forward, and Shift+Tab backward. Templates never move focus.
		/// </summary>
		internal void ProcessKeyDown(KeyEventArgs e)
		{
			OnKeyDown(e);
			if (!e.Handled && !IsTemplate)
			{
				Keys k = e.KeyCode;
				if (k >= Keys.Left && k <= Keys.Down)
				{
					bool forward = k == Keys.Right || k == Keys.Down;
					if (SelectNextControl(forward))
						e.Handled = true;
				}
				else if (k == Keys.Tab)
				{
					if (SelectNextControl(!e.Shift))
						e.Handled = true;
				}
			}
		}

		public event KeyEventHandler KeyUp;

		protected virtual void OnKeyUp(KeyEventArgs e)
		{
			if (KeyUp != null)
				KeyUp(this, e);
		}

		internal void ProcessKeyUp(KeyEventArgs e)
		{
			OnKeyUp(e);
		}

		public event KeyPressEventHandler KeyPress;

		protected virtual void OnKeyPress(KeyPressEventArgs e)
		{
			if (KeyPress != null)
				KeyPress(this, e);
		}

		internal void ProcessKeyPress(KeyPressEventArgs e)
		{
			OnKeyPress(e);
		}

		/// <SUMMARY>
		/// Activates the next element. If forward is true, selects the next element; otherwise, selects the previous element.
		/// The element specified by ctl is used as the starting point for the search.
		/// Thus, the element that comes after/before ctl is activated.
		/// </SUMMARY>
		/// <PARAM name="ctl">The UIElement where the search starts.</PARAM>
		/// <PARAM name="forward">If true, the next element is selected; otherwise, the previous element is selected.</PARAM>
		/// <PARAM name="tabStopOnly">If true, ignores elements whose TabStop property value is false.</PARAM>
		/// <PARAM name="nested">If true, includes nested (children of) elements.</PARAM>
		/// <PARAM name="wrap">If true, continues searching from the first element if no element is found; otherwise, stops.</PARAM>
		/// <PARAM name="allowOutsideControls">If true, other siblings are also included.</PARAM>
		/// <RETURNS>True if a element receives focus; otherwise, false.</RETURNS>
		public virtual bool SelectNextControl(UIElement ctl, bool forward, bool tabStopOnly, bool nested, bool wrap, bool allowOutsideControls)
		{
			if (m_isDisposed)
				return false;
			// Only panels search their own children. A leaf element goes straight to its parent.
			if (this is UIPanel)
			{
				UIPanel.UIElementCollection children = (this as UIPanel).Children;
				UIElement next = children.GetNextByTabIndex(ctl, forward, tabStopOnly, nested);
				if (next != null)
				{
					next.Focus();
					return true;
				}
			}

			if (m_parent != null)
				return m_parent.SelectNextControl(this, forward, tabStopOnly, nested, wrap, allowOutsideControls);
			else if (m_control != null)
			{
				if (allowOutsideControls)
				{
					Control c = m_control.Parent;
					if (c != null)
						if (c.SelectNextControl(m_control, forward, tabStopOnly, nested, wrap))
							return true;
				}
				// Wrapping restarts at the host's panel with no start element. The check stops
				// that panel from calling itself again with a null start, which would repeat the
				// same search without end.
				if (wrap)
				{
					UIPanel panel = m_control.m_elementCtrl as UIPanel;
					if (panel != null && (panel != this || ctl != null))
						if (panel.SelectNextControl(null, forward, tabStopOnly, nested, wrap, allowOutsideControls))
							return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Short form used by keys and focus handling: tab stops only, nested panels included,
		/// wrapping and moving out to other controls allowed.
		/// </summary>
		public bool SelectNextControl(bool forward)
		{
			if (m_parent != null)
				return m_parent.SelectNextControl(this, forward, true, true, true, true);
			else if (m_control != null)
			{
				Control parent = m_control.Parent;
				if (parent != null)
					return parent.SelectNextControl(m_control, forward, true, true, true);
			}
			return false;
		}

		#endregion //Key events
		#region Focus events

		[Category("Focus")]
		[Description("Occurs when the element is getting focus.")]
		public event CancelEventHandler GettingFocus;
		[Category("Focus")]
		[Description("Occurs when the element gets focus.")]
		public event EventHandler GotFocus;
		[Category("Focus")]
		[Description("Occurs when the element loses focus.")]
		public event EventHandler LostFocus;

        /// <summary>
        /// Handlers can cancel the focus change through the CancelEventArgs.
        /// </summary>
        protected internal virtual void OnGettingFocus(CancelEventArgs e)
		{
			if (GettingFocus != null)
				GettingFocus(this, e);
		}


        /// <summary>
        /// The draw cache is flagged because the element's state now includes Focused. A repaint is
        /// needed only when a focused background exists. EnsureVisible may already repaint, as the
        /// inline note says, and then Invalidate is skipped.
        /// </summary>
        protected internal virtual void OnGotFocus()
		{
			ResetActualDrawObjects(DrawObjects.Flags.DrawChanged);
			if (GotFocus != null)
				GotFocus(this, EventArgs.Empty);
			if (m_baseAppearance.HasBackground(ElementState.Focused))
			{
				if (m_parent is UIPanel && ((UIPanel)m_parent).EnsureVisible(this)) //ensure visible do invalidate if panel is virtualized
                    return;
				Invalidate();
			}
		}

        protected internal virtual void OnLostFocus()
		{
			// Flags the cache for the state change. Only an element with a focused background
			// repaints.
			ResetActualDrawObjects(DrawObjects.Flags.DrawChanged);
			if (LostFocus != null)
				LostFocus(this, EventArgs.Empty);

			if (m_baseAppearance.HasBackground(ElementState.Focused))
				Invalidate();
		}


		#endregion // focus
		#region Focus related members

		/// <SUMMARY>Indicates whether the user can use the TAB key to give focus to the element.</SUMMARY>
		[Category("Behavior")]
		[Description("Indicates whether the user can use the TAB key to give focus to the element.")]
		public bool IsFocusable
		{
			get { return (m_privateFlags & ElementInternalFlags.IsFocusable) == ElementInternalFlags.IsFocusable; }
			set 
			{ 
				// Turning focusability off asks the host to move focus away from this element.
				SetFlags(ElementInternalFlags.IsFocusable, value);
				if (!value && m_control != null)
					m_control.ResetFocus(this);
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool Focused
		{
			// Focus is tracked by the host control, so an unhosted element is never focused.
			get { return (m_control != null) && (m_control.FocusedElement == this); }
		}

		public void Focus()
		{
			if (m_control != null)
				m_control.SetFocusedElement(this);
		}


		/// <summary>
		/// -1 means unassigned. The getter reports 0 for it, and the collection assigns the next
		/// number when the element is added.
		/// </summary>
		private int _TabIndex = -1;

		/// <SUMMARY>Determines the index in the TAB order that this element will occupy.</SUMMARY>
		[Category("Behavior")]
		[Description("Determines the index in the TAB order that this element will occupy.")]
		public int TabIndex
		{
			get { if (_TabIndex >= 0) return _TabIndex; else return 0; }
			set
			{
				// Negative values are rejected, keeping -1 reserved for unassigned.
				if (value < 0)
					throw new ArgumentOutOfRangeException("TabIndex", string.Format("Value of '{0}' is not valid for 'TabIndex'. 'TabIndex' must be greater than or equal to 0.", value));
				_TabIndex = value;
			}
		}

		/// <SUMMARY>Indicates whether the user can use the TAB key to give focus to the element.</SUMMARY>
		[Category("Behavior")]
		[Description("Indicates whether the user can use the TAB key to give focus to the element.")]
		public bool TabStop
		{
			get { return (m_privateFlags & ElementInternalFlags.IsTabStop) == ElementInternalFlags.IsTabStop; }
			set 
			{ 
                SetFlags(ElementInternalFlags.IsTabStop, value); 
			}
		}
		#endregion //Focus



		#endregion //Event handling

		/// <summary>
		/// True only if every bit of flag is set. HasSomeFlag below needs just one.
		/// </summary>
		internal bool HasFlags(ElementInternalFlags flag)
		{
			return (m_privateFlags & flag) == flag;
		}
		internal bool HasSomeFlag(ElementInternalFlags flag)
		{
			return (m_privateFlags & flag) != 0;
		}

		internal ElementInternalFlags GetFlags(ElementInternalFlags mask)
		{
			return m_privateFlags & mask;
		}

		/// <summary>
		/// Replaces the bits under mask with flag. Example: mask Disabled|ParentDisabled with flag
		/// Disabled sets Disabled and clears ParentDisabled. This overload returns true whether or
		/// not anything changed.
		/// </summary>
		internal bool SetFlags(ElementInternalFlags flag, ElementInternalFlags mask)
		{
			if ((m_privateFlags & mask) != flag)
			{
				m_privateFlags &= ~mask; // clear mask flag
				m_privateFlags |= flag; // set flag
				// Disabled, Pressed and ParentDisabled change the drawn state, so the draw cache
				// is flagged.
				if ((mask & (ElementInternalFlags.Disabled | ElementInternalFlags.Pressed | ElementInternalFlags.ParentDisabled)) != 0)
					ResetActualDrawObjects(DrawObjects.Flags.DrawChanged);
			}
			return true;
		}
		/// <summary>
		/// Returns true only when the bit really changed. Enabled and AutoSize rely on this to skip
		/// redundant work.
		/// </summary>
		internal bool SetFlags(ElementInternalFlags flag, bool bSet)
		{
			if (bSet)
			{
				if ((m_privateFlags & flag) == flag)
					return false;
				m_privateFlags |= flag;
			}
			else
			{
				if ((m_privateFlags & flag) == 0)
					return false;
				m_privateFlags &= ~flag;
			}
			if ((flag & (ElementInternalFlags.Disabled | ElementInternalFlags.Pressed | ElementInternalFlags.ParentDisabled)) != 0)
				ResetActualDrawObjects(DrawObjects.Flags.DrawChanged);
			return true;
		}

		internal bool IsEnabledVisible
		{
			// True only when visible and neither disabled nor disabled through the parent. The
			// tab-order search uses it.
			get { return (m_privateFlags & (ElementInternalFlags.VisibilityMask | ElementInternalFlags.Disabled | ElementInternalFlags.ParentDisabled)) == ElementInternalFlags.Visible; }
		}
		#endregion //Focus-realted
		///////////////////////////////////////////////////////////////////////////
		#region for intent of internals

		internal virtual void SetContainer(UIElementControl control, UIControl parent)
		{
			m_parent = parent;
			m_control = control;
			OnParentChanged(EventArgs.Empty);
		}
		/// <summary>
		/// Copies layout, padding, flags, host and corner settings from src. The parent, name, tag
		/// and event handlers are not copied.
		/// </summary>
		internal virtual void Copy(UIElement src)
		{
			m_Bounds = src.m_Bounds;
			m_layout = src.m_layout;
			m_padding = src.m_padding;
			m_privateFlags = src.m_privateFlags;

			m_control = src.m_control;
            m_roundedCornerRadius = src.m_roundedCornerRadius;
            m_roundedCornerStyles = src.m_roundedCornerStyles;

			// A style-driven appearance is shared with the source. An owned one is deep-cloned for
			// this element after this element's own old one, if any, is disposed.
			if (src.VisualizationFromStyle)
				m_baseAppearance = src.m_baseAppearance;
			else
			{
				DisposeAppearence();
				m_baseAppearance = src.m_baseAppearance.Clone(this);
			}
		}

		[Category("Property Changed")]
		[Description("Event raised when the value of the Parent property is changed on Control.")]
		public event EventHandler ParentChanged;
		/// <summary>
		/// An auto-sized element without a valid size recomputes its bounds after moving to a new
		/// parent.
		/// </summary>
		protected virtual void OnParentChanged(EventArgs e)
		{
			if ((m_privateFlags & (ElementInternalFlags.AutoSizeMode | ElementInternalFlags.ValidAutoSize)) == ElementInternalFlags.AutoSizeMode)
				m_privateFlags |= ElementInternalFlags.RecalculateBounds;

			if (ParentChanged != null)
				ParentChanged(this, EventArgs.Empty);
		}

		/// <summary>
		/// Spans below 1 are raised to 1. A UIGridPanel parent is told about the new cell.
		/// </summary>
		internal GridLocation GridLocation // must be invalidated each time control added to panel
		{
			get { return m_gridPosition; }
			set
			{
				if (m_gridPosition != value)
				{
					if (value.ColumnSpan < 1) value.ColumnSpan = 1;
					if (value.RowSpan < 1) value.RowSpan = 1;
					m_gridPosition = value;
					if (Parent is UIGridPanel)
						((UIGridPanel)Parent).UpdateGridPosition(this);
				}
			}
		}

		private GridLocation m_gridPosition = GridLocation.Empty;

		/// <summary>
		/// Returns the available area, with any non-stretched axis replaced by the layout's length.
		/// An auto-sized element is measured first.
		/// </summary>
		internal Size EstimatedSize(Size availableArea)
		{
			Size size = availableArea;
			if ((m_privateFlags & (ElementInternalFlags.AutoSizeMode | ElementInternalFlags.ValidAutoSize)) == ElementInternalFlags.AutoSizeMode)
				SetAutosize();
			if (m_layout.HorizontalAlignment != HAlignment.Stretch)
				size.Width = m_layout.Width;
			if (m_layout.VerticalAlignment != VAlignment.Stretch)
				size.Height = m_layout.Height;
			return size;
		}

		/// <summary>
		/// A cell of zero width or height hides the element through HideInPanel, which also blocks
		/// invalidation. Focus moves to the parent panel.
		/// </summary>
		internal void SetGridPanelPosition(Rectangle parentArea)
		{
			if (parentArea.Width == 0 || parentArea.Height == 0)
			{
				this.SetFlags(ElementInternalFlags.HideInPanel, true);
				m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
				if(Focused && m_parent != null)
					m_parent.Focus();
				return;
			}
			this.SetFlags(ElementInternalFlags.HideInPanel, false);

			Size oldSize = m_Bounds.Size;
			if ((m_privateFlags & (ElementInternalFlags.AutoSizeMode | ElementInternalFlags.ValidAutoSize)) == ElementInternalFlags.AutoSizeMode)
				SetAutosize();
			Rectangle r = m_layout.GetBounds(parentArea);
			if (r != m_Bounds)
			{
				// The flags are cleared before InvalidateChange, whose Size and Location reads go
				// through Bounds, so the old bounds are used instead of a recalculation.
				m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
				InvalidateChange(r);
				m_Bounds = r;
				// OnResize and LayoutUpdated follow only a size change. A pure move keeps the
				// laid-out content.
				if (oldSize != m_Bounds.Size)
				{
					SetFlags(ElementInternalFlags.LayoutUpdated, true);
					OnResize(m_Bounds.Size);
				}
			}
			m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
		}

		/// <summary>
		/// Unlike the grid case, any change of bounds, even a pure move, sets LayoutUpdated and
		/// calls OnResize.
		/// </summary>
		internal void SetWrapPanelPosition(Rectangle parentArea)
		{
			Rectangle r = m_layout.GetBounds(parentArea);
			if (r != m_Bounds)
			{
				m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
				InvalidateChange(r);
				m_Bounds = r;
				SetFlags(ElementInternalFlags.LayoutUpdated, true);
				OnResize(m_Bounds.Size);
			}
			m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
		}

		/// <summary>
		/// In a stack, an element starts where its slot starts on the main axis, and margins are kept
		/// only on the side the cross alignment uses. A stretched element keeps both. For example, a
		/// vertical stack with Left alignment drops the right margin. The measured size is frozen into
		/// the new layout.
		/// </summary>
		internal void SetStackPanelPosition(Rectangle parentArea, bool bVertical)
		{
			Thickness margin = Thickness.Empty;
			// The current size is read before the layout is replaced, then frozen into the new
			// layout.
			Size size = Size;
			// An auto-sized element measured while stretched along the stack is measured again
			// once the stack has placed it.
			bool remeasure = AutoSize && (bVertical ? m_layout.VerticalAlignment == VAlignment.Stretch : m_layout.HorizontalAlignment == HAlignment.Stretch);

			if (bVertical)
			{
				HAlignment halign = m_layout.HorizontalAlignment;
				if (halign == HAlignment.Left || halign == HAlignment.Stretch)
				{
					Thickness thickness = m_layout.Margin;
					margin.Left = thickness.Left;
				}
				if (halign == HAlignment.Right || halign == HAlignment.Stretch)
				{
					Thickness thickness = m_layout.Margin;
					margin.Right = thickness.Right;
				}
				// Example: a vertical stack with Left alignment and margin (4,2,6,2) gives margin
				// (4,0,0,0), top alignment and the frozen size.
				m_layout = new ElementLayout(halign,
					VAlignment.Top, margin, size);
			}
			else
			{
				VAlignment valign = m_layout.VerticalAlignment;
				if (valign == VAlignment.Top || valign == VAlignment.Stretch)
				{
					Thickness thickness = m_layout.Margin;
					margin.Top = thickness.Top;
				}
				if (valign == VAlignment.Bottom || valign == VAlignment.Stretch)
				{
					Thickness thickness = m_layout.Margin;
					margin.Bottom = thickness.Bottom;
				}
				m_layout = new ElementLayout(HAlignment.Left,
					valign, margin, size);
			}
			if (remeasure)
				SetAutosize();
			// The new bounds come from the rebuilt layout inside the slot. A size change sets
			// LayoutUpdated and calls OnResize.
			m_Bounds = m_layout.GetBounds(parentArea);
			if (m_Bounds.Size != size)
			{
				SetFlags(ElementInternalFlags.LayoutUpdated, true);
				OnResize(m_Bounds.Size);
			}
			m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
		}

		internal bool StyleApplying
		{
			// While set, CanInvalidate is false, so repaints requested during style application
			// are dropped.
			get { return (m_privateFlags & ElementInternalFlags.StyleApplying) == ElementInternalFlags.StyleApplying; }
			set { SetFlags(ElementInternalFlags.StyleApplying, value); }
		}
		internal bool IsTemplate
		{
			get { return (m_privateFlags & ElementInternalFlags.Template) != 0; }
		}

		internal bool IsContainersPanel
		{
			// True for the element the host control shows as its root panel. Its size follows the
			// control, and several setters treat it specially.
			get { return (m_control != null) && (m_control.m_elementCtrl == this); }
		}

		///<summary>Gets or sets whether the ScrollView content is clipped to not overlap 
		/// edges of its non-scrollable part (scrollbars).
		/// If ClipContentArea is false and the ScrollView content overlaps edges of its non-scrollable part, 
		/// the content can overdraw the edges.</summary>
		protected internal virtual bool ClipContentArea
		{
			// DrawElement reads this to decide whether OnPaint is clipped to the content
			// rectangle.
			get { return ((m_privateFlags & ElementInternalFlags.ClipContent) == ElementInternalFlags.ClipContent); }
			set { SetFlags(ElementInternalFlags.ClipContent, value); }
		}
		#region private

		/// <summary>
		/// Internal step run when a pending LayoutUpdated is handled. Derived elements override it
		/// to lay out their content.
		/// </summary>
		internal virtual void DoLayoutUpdate() { OnLayoutUpdated(); }
		protected internal virtual void OnLayoutUpdated() 
		{
			// Auto-sized elements without a valid size are marked to recompute bounds after their
			// content layout changes.
			if ((m_privateFlags & (ElementInternalFlags.AutoSizeMode | ElementInternalFlags.ValidAutoSize)) == ElementInternalFlags.AutoSizeMode)
				m_privateFlags |= ElementInternalFlags.RecalculateBounds;
		}

		/// <summary>
		/// Resizes the host control and resets the layout to a fixed size at the origin.
		/// LockOnResized is set for the duration of the host resize.
		/// </summary>
		internal void SetContainerSize(Size sz)
		{
			SetFlags(ElementInternalFlags.LockOnResized, true);
			m_control.Size = sz;
			m_layout = new ElementLayout(HAlignment.Left, VAlignment.Top, Thickness.Empty, sz);
			m_Bounds.Location = Point.Empty;
			m_Bounds.Size = sz;
			SetFlags(ElementInternalFlags.LockOnResized, false);
		}

		private void RearrangePanel()
		{
			// Only a hosted, non-template child of a panel asks for a rearrange. The panel must
			// opt in with RearrangeOnChildLayoutChanged and must not already be rearranging.
			if (m_parent != null && m_parent is UIPanel && (m_privateFlags & ElementInternalFlags.Template) == 0)
			{
				if (m_control != null && ((m_parent.m_privateFlags & (ElementInternalFlags.RearrangeOnChildLayoutChanged | ElementInternalFlags.IsRearranging)) == ElementInternalFlags.RearrangeOnChildLayoutChanged))
					((UIPanel)m_parent).Rearrange(false);
			}
		}

		/// <summary>
		/// With a parent, the element is laid out in the area the parent gives it, then the parent
		/// may rearrange. A hosted child without a parent uses the host's client size. The host's
		/// own panel just matches the control.
		/// </summary>
		internal void RecalculateBounds()
		{
			if (m_parent != null)
			{
				RecalculateBounds(m_parent.GetElementArea(this));
				RearrangePanel();
			}
			else if (m_control != null)
			{
				if (m_control.m_elementCtrl != this)
                    RecalculateBounds(new Rectangle(0, 0, m_control.Width, m_control.Height)); // if added to panel, don't add zero padding
				else
				{
					Size oldSize = m_Bounds.Size;
					m_Bounds = new Rectangle(0, 0, m_control.Size.Width, m_control.Size.Height);
					m_layout = ElementLayout.Empty;
					if (m_Bounds.Size != oldSize)
					{
						SetFlags(ElementInternalFlags.LayoutUpdated, true);
						OnResize(m_Bounds.Size);
					}
					m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
				}
			}
			else
			{
				// A detached element takes its bounds from the layout's location and size.
				// RecalculateBounds stays set, so it is computed again on every Bounds read.
				ElementLayout layout = this.Layout;
				Point p = layout.Location;
				Size sz = layout.Size;
				m_Bounds = new Rectangle(p.X, p.Y, sz.Width, sz.Height);
				SetFlags(ElementInternalFlags.RecalculateBounds, true);
			}
		}

		/// <summary>
		/// Handles any pending layout update first, then stores DesiredSize as the layout size and
		/// marks it valid until the next reset.
		/// </summary>
		internal void SetAutosize()
		{
			if ((m_privateFlags & ElementInternalFlags.LayoutUpdated) != 0)
			{
				DoLayoutUpdate();
				m_privateFlags &= ~(ElementInternalFlags.LayoutUpdated | ElementInternalFlags.LockOnResized | ElementInternalFlags.ValidAutoSize);
			}
			m_layout.Size = DesiredSize;
			m_privateFlags |= ElementInternalFlags.ValidAutoSize;
		}

		internal void RecalculateBounds(Rectangle parentArea)
		{
			Size oldSize = m_Bounds.Size;
			// Measuring is skipped while layout is suspended, so unhosted elements keep their
			// stored size.
			if ((m_privateFlags & (ElementInternalFlags.AutoSizeMode | ElementInternalFlags.ValidAutoSize)) == ElementInternalFlags.AutoSizeMode && !IsLayoutSuspended)
				SetAutosize();
			m_Bounds = m_layout.GetBounds(parentArea);
			if (m_Bounds.Size != oldSize)
			{
				SetFlags(ElementInternalFlags.LayoutUpdated, true);
				// Size changes set LayoutUpdated and call OnResize. The flags are cleared on both
				// paths.
				m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
				OnResize(m_Bounds.Size);
			}
			m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
		}
		/// <summary>
		/// Keeps the host's own panel the same size as the host control, at the origin with an
		/// absolute layout.
		/// </summary>
		internal void OnContainerResized(Size sz)
		{
			bool bResized = Size != sz;
			m_Bounds = new Rectangle(0, 0, sz.Width, sz.Height);
			m_layout = new ElementLayout(HAlignment.Left, VAlignment.Top, Thickness.Empty, sz);
			m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
			if (bResized)
			{
				SetFlags(ElementInternalFlags.LayoutUpdated, true);
				OnResize(sz);
			}
		}

		/// <summary>
		/// Returns false when the layout size is already sz. The host's own panel resizes the
		/// control instead of its layout.
		/// </summary>
		internal bool SetSize(Size sz)
		{
            if (m_layout.Size != sz)
			{
				if (IsContainersPanel)
					SetContainerSize(sz);
				else
				{
					InvalidateChange(new Rectangle(m_Bounds.X, m_Bounds.Y, sz.Width, sz.Height));
					m_layout.Size = sz;
					m_privateFlags |= ElementInternalFlags.LayoutUpdated | ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds;
				}
				OnLayoutChanged(EventArgs.Empty);
				return true;
			}
			return false;
		}

		internal void RegisterAsTemplate(UIControl owner)
		{
			// bCloned is true when the element was already a template. ParentChanged is raised
			// only for a new owner or a first registration.
			bool bCloned = (m_privateFlags & ElementInternalFlags.Template) == ElementInternalFlags.Template;
			UIControl oldOwner = m_parent;
			OnRegisterAsTemplate(owner, true);
			if (oldOwner != owner || !bCloned)
				OnParentChanged(EventArgs.Empty);
		}
		/// <summary>
		/// Moves focus away from an element that becomes a template. It leaves any other panel,
		/// resets the layout rules and takes the owner as parent without joining its Children, with
		/// the owner's host.
		/// </summary>
		internal virtual void OnRegisterAsTemplate(UIControl owner, bool bRegister)
		{
			if (bRegister && Focused)
			{
				if (owner != null)
					owner.Focus();
				else
                    ElementContainer.SetFocusedElement(null);
			}
            UIControl parent = m_parent;
			if (parent != null && parent != owner)
				Parent = null;
			m_layoutRules = LayoutBehaviorRules.MoveableAndSizeable;
			m_parent = owner;
			if (owner != null)
				m_control = owner.ElementContainer;
			if (bRegister)
			{
				m_privateFlags &= ~(ElementInternalFlags.ValidAutoSize | ElementInternalFlags.LockOnResized);
				m_privateFlags |= ElementInternalFlags.Template;
			}
			else
			{
				m_privateFlags |= ElementInternalFlags.RecalculateBounds;
				m_privateFlags &= ~ElementInternalFlags.Template;
			}
		}

		internal void CalculateBounds(Rectangle parentArea)
		{
			// The resize test compares the current size with the area size, not with the laid-out
			// size, and OnResize receives the area size.
			bool bResize = m_Bounds.Size != parentArea.Size;
			m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
			m_Bounds = m_layout.GetBounds(parentArea);
			if (bResize)
				OnResize(parentArea.Size);
		}
		/// <summary>
		/// Places the element absolutely at p through its margin, sized sz, with bounds computed by
		/// GetBounds over sz.
		/// </summary>
		internal void SetRollerPosition(Point p, Size sz)
		{
			bool bResize = m_Bounds.Size != sz;
			m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
			m_layout = new ElementLayout(HAlignment.Left, VAlignment.Top, new Thickness(p.X, p.Y, 0, 0), sz);
			m_Bounds = m_layout.GetBounds(sz);
			if (bResize)
				OnResize(sz);
		}
		internal void SetBounds(Rectangle parentArea)
		{
			// Lays the element out in parentArea. OnResize is called only when the resulting size
			// differs.
			Size oldSize = m_Bounds.Size;
			m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
			m_Bounds = m_layout.GetBounds(parentArea);
			if (oldSize != m_Bounds.Size)
			{
				OnResize(m_Bounds.Size);
			}
		}
		/// <summary>
		/// Lays the element out in an area of size sz at the origin, then moves it by p.
		/// DrawElement(e, areaLocation, areaSize) relies on this before drawing.
		/// </summary>
		internal void SetPosition(Point p, Size sz)
		{
			Size oldSize = m_Bounds.Size;
			m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
			m_Bounds = m_layout.GetBounds(sz);
			if (oldSize != m_Bounds.Size)
				OnResize(m_Bounds.Size);
			m_Bounds.Offset(p);
			// A pending layout update is done here, as DrawElement would, but keeping these
			// bounds: drawing then does not lay the element out again in its parent's area.
			if ((m_privateFlags & ElementInternalFlags.LayoutUpdated) != 0)
			{
				m_privateFlags &= ~(ElementInternalFlags.LayoutUpdated | ElementInternalFlags.LockOnResized | ElementInternalFlags.ValidAutoSize);
				DoLayoutUpdate();
				m_privateFlags &= ~(ElementInternalFlags.RearrangePanel | ElementInternalFlags.RecalculateBounds);
			}
		}
		/// <summary>
		/// Moves only the computed bounds. The layout, and so the next recalculation, is unchanged.
		/// </summary>
		internal void ShiftElement(int shiftX, int shiftY)
		{
			m_Bounds.Offset(shiftX, shiftY);
		}

		#endregion
		#endregion //
		#endregion

		///////////////////////////////////////////////////////////////////////////
		#region Style support

        public bool SaveAppearanceToTheme()
		{
			// Saves into the theme's default style for this element.
			return SaveAppearanceToTheme(null);
		}

        /// <summary>
        /// Reapplies only when the theme already has a style for this element. Otherwise the
        /// current appearance stays.
        /// </summary>
        internal virtual void OnSetTheme(UITheme theme)
        {
            UIStyle style = theme.GetExistingStyle(this);
            if (style != null)
            {
                ResetActualDrawObjects(DrawObjects.Flags.DrawChanged);
                OnInitializeStyle(style, null);
            }
        }

		public bool SaveAppearanceToTheme(string name)
		{
			// Gets or creates the named style (null for the default) in the current theme, then
			// copies this element into it.
			UIStyle style = UIThemeManager.CurrentTheme.GetOrCreateStyle(this, name);
			return OnSaveAppearanceToTheme(style);
		}



		internal virtual bool OnSaveAppearanceToTheme(UIStyle style)
		{
			// Flags the draw cache before the style copies the element's state.
			ResetActualDrawObjects(DrawObjects.Flags.DrawChanged);
			style.ElementToStyle(this);
			return true;
		}
		
		/// <summary>
		/// An explicit style object wins, then a style name, then the current theme's default for
		/// this element.
		/// </summary>
		protected virtual void OnInitializeStyle(UIStyle style, string styleName)
		{
			if (style != null)
				style.ApplyStyle(this);
			else if (styleName != null)
				UIThemeManager.CurrentTheme.ApplyStyle(this, styleName);
			else
				UIThemeManager.CurrentTheme.ApplyStyle(this);

            // If no style supplied an appearance, the element gets its own with defaults. Brush
            // subscriptions are attached for every state value from 0 up to ElementState.Count.
            if (m_baseAppearance == null)
            {
                m_baseAppearance = new UIElementAppearance(this);
                SetDefaultAppearance(m_baseAppearance, UIStyle.Empty);

                for (int i = 0; i < (int)ElementState.Count; i++)
                    AddAppearanceEvents(m_baseAppearance, (ElementState)i);
            }
		}

		/// <summary>
		/// Hook for derived elements to recolor an appearance from theme colors. The base does
		/// nothing.
		/// </summary>
		internal virtual void SetAppearanceStyle(UIElementAppearance appearance, UIThemeStyle colors) { }
		/// <summary>
		/// Hook for derived elements to fill a new appearance with defaults. The base does nothing.
		/// </summary>
		internal virtual void SetDefaultAppearance(UIElementAppearance p, UIStyle style) { }

		///<summary>Gets whether the element is using style to display appearance. If true, another elements can use 
		///the same style object</summary>
		internal bool VisualizationFromStyle
		{
			// True when the appearance is owned by something else, such as a theme style. Any
			// per-element edit then clones it first.
			get { return m_baseAppearance.Owner != this; }
		}
		internal UIStyle Style
		{
			// The style that owns the appearance, or null when the element owns it.
			get { return m_baseAppearance.Owner as UIStyle; }
		}

		/// <summary>
		/// Either this element's own appearance or one shared from a style. Owner tells which.
		/// </summary>
		internal UIElementAppearance m_baseAppearance;
		/// <summary>
		/// Stored as short; the setter and ScaleLayout cast to it.
		/// </summary>
		internal short m_roundedCornerRadius;
        private RoundedCornerStyles m_roundedCornerStyles = RoundedCornerStyles.All;
        private static UIElementAppearance m_invalid;

		/// <summary>
		/// Disposes only an owned appearance, after unsubscribing every state's brush, and returns
		/// true. Shared appearances and the sentinel are left alone. The field is left null, so the
		/// caller must assign a replacement.
		/// </summary>
		internal bool DisposeAppearence()
		{
			if (m_baseAppearance != m_invalid && m_baseAppearance.Owner == this)
			{
				for (int i = 0; i < (int)ElementState.Count; i++)
					RemoveAppearanceEvents(m_baseAppearance, (ElementState)i);
				m_baseAppearance.Dispose();
				m_baseAppearance = null;
				return true;
			}
			return false;
		}

		/// <summary>
		/// Copies Appearance if not already there due to style for this element (called when changing Style to Custom).
		/// </summary>
		internal void CloneElementStyle()
		{
			CloneElementStyle(m_baseAppearance);
		}

		private void CloneElementStyle(UIElementAppearance src)
		{
			// The current appearance's tag is reset to Default before any clone, so a clone starts
			// as Default. SetAppearanceStyle writes its own tag afterwards.
			m_baseAppearance.AppearanceStyle = AppearanceStyle.Default;
			ResetActualDrawObjects(DrawObjects.Flags.DrawChanged);
			// Clones only when the appearance is shared. The clone belongs to this element and its
			// brushes get change subscriptions.
			if (m_baseAppearance.Owner != this)
			{ // clone style from global style
				m_baseAppearance = src.Clone(this);
				for (int i = 0; i < (int)ElementState.Count; i++)
					AddAppearanceEvents(m_baseAppearance, (ElementState)i);
			}
		}

		/// <summary>
		/// The HasPropertyChangedEvent guard keeps each brush from being subscribed more than once.
		/// </summary>
		internal virtual void AddAppearanceEvents(UIElementAppearance appearance, ElementState state)
		{
			UIBrush brush = appearance.GetBackground(state);
			if (brush != null && !brush.HasPropertyChangedEvent)
				brush.PropertyChanged += OnBackgroundChanged;
		}

		/// <summary>
		/// Unsubscribes only brushes that report a subscription, such as those attached by
		/// AddAppearanceEvents or SetBackground.
		/// </summary>
		internal virtual void RemoveAppearanceEvents(UIElementAppearance appearance, ElementState state)
		{
			UIBrush brush = appearance.GetBackground(state);
			if (brush != null && brush.HasPropertyChangedEvent)
				brush.PropertyChanged -= OnBackgroundChanged;
		}

		/// <summary>
		/// Copies padding and corner settings from the style without relayout flags. A size is
		/// applied only to a parent-less element. A style appearance is adopted as shared, after
		/// any owned one is disposed; a null appearance leaves the current one.
		/// </summary>
		protected internal virtual void OnApplyStyle(UIStyle style)
		{
			UIElementAppearance elementAppearance = style.UIBaseAppearance;
			m_padding = style.m_padding;
            m_roundedCornerStyles = style.m_roundedCornerStyles;
            m_roundedCornerRadius = style.m_roundedCornerRadius;
			if (m_parent == null && !style.Size.IsEmpty)
				Size = style.Size;
			if (elementAppearance != null)
			{
				if ((m_baseAppearance != null) && (m_baseAppearance.Owner == this))
					DisposeAppearence();
				m_baseAppearance = elementAppearance;
			}
		}

		#endregion // Style

		///////////////////////////////////////////////////////////////////////////
		#region UIElementCollection

        public class UIElementCollection : UIBaseElementCollection
        {
            /// <summary>
            /// Children of a panel, in drawing and scan order. It assigns tab indexes on insertion,
            /// reorders children, and searches the tab order, descending into nested panels.
            /// </summary>
            public UIElementCollection(UIPanel owner) : base(owner) { }

            protected UIPanel Owner
            {
                get { return (UIPanel) m_owner; }
            }

            /// <summary>
            /// Highest tab index seen so far. It is never lowered when children are removed.
            /// </summary>
            private int m_maxTabIndex = -1;

            /// <summary>
            /// Example: adding A with no tab index gives 0. Adding B with TabIndex 5 raises the
            /// maximum to 5. Adding C with no tab index then gives 6.
            /// </summary>
            public virtual int Add(UIElement value)
            {
                int index = List.Add(value);
                UpdateTabIndex(value);
                return index;
            }

            public void Insert(int index, UIElement value)
            {
                List.Insert(index, value);
                UpdateTabIndex(value);
            }

            public void Remove(UIElement value)
            {
                // Removing an element that is not in the collection does nothing.
                int index = List.IndexOf(value);
                if (index >= 0)
                    RemoveAt(index);
            }
            
            private void UpdateTabIndex(UIElement value)
            {
                if (value._TabIndex < 0)
                    value._TabIndex = (m_maxTabIndex = m_maxTabIndex + 1);
                else
                {
                    if (value._TabIndex > m_maxTabIndex)
                        m_maxTabIndex = value._TabIndex;
                }
            }

            // Navigating through direct children
            internal void BringToFront(UIElement child)
            {
                SetChildIndex(child, Count-1);
            }
            public void SendToBack(UIElement child)
            {
                SetChildIndex(child, 0);
            }
            /// <summary>
            /// Negative indexes are ignored, indexes past the end are clamped to the last slot, and
            /// a missing child or unchanged index does nothing.
            /// </summary>
            public void SetChildIndex(UIElement child, int newIndex)
            {
                int oldIndex = List.IndexOf(child);
                if (newIndex < 0)
                    return;
                if (newIndex >= Count)
                    newIndex = Count - 1;
                if (oldIndex < 0 || oldIndex == newIndex)
                    return;

                int diff = newIndex - oldIndex;
                switch (diff)
                {
					// move element one position to one of direction
                    case 1: case -1: 
						// For a move of one slot, the neighbor is copied into the old slot before
						// the child is stored in the new one, swapping the two.
						InnerList[oldIndex] = InnerList[newIndex];
                        break;

					// move element more positions to one of direction
                    default: // more positions
                        int srcIndex = 0;
                        int destIndex = 0;

                        // For longer moves, Copy is asked to move diff items by one slot. Example:
                        // [A,B,C,D] moving A from 0 to 3 gives srcIndex 1, destIndex 0 and diff 3,
                        // so B,C,D go down one and A is stored at 3.
                        if (diff>0) // up
                        {
                            srcIndex = oldIndex+1;
                            destIndex = oldIndex;
                        }
                        else // down
                        {
                            srcIndex = newIndex;
                            destIndex = newIndex+1;
                            diff = -diff;
                        }
                        Copy(this, srcIndex, this, destIndex, diff);
                        break;
                }
                
                InnerList[newIndex] = child;
                // The owning panel is asked to rearrange, and the child is repainted in its new
                // order.
                child.RearrangePanel();
                child.Invalidate();
            }


            // search through nested structure
            public int GetChildIndex(UIElement child, out UIElement.UIElementCollection nestedCollection)
            {
                int index = List.IndexOf(child);
                if (index < 0)
                {
                    foreach (UIElement e in List)
                    {
                        if (e is Renvaren.UIElements.UIPanel)
                        {
                            index = ((Renvaren.UIElements.UIPanel)e).Children.GetChildIndex(child, out nestedCollection);
                            if (index >= 0)
                                return index;
                        }
                    }
                }
                nestedCollection = this; // found in direct children
                return index;
            }

            #region TAD index handling
            private static bool HigherTabIndex(UIElement e, UIElement elemToCompare)
            {
                return (e.TabIndex > elemToCompare.TabIndex);
            }
            private static bool LowerTabIndex(UIElement e, UIElement elemToCompare)
            {
                return (e.TabIndex < elemToCompare.TabIndex);
            }

            /// <summary>
            /// With a start element, picks the nearest tab index beyond it in the chosen direction,
            /// or an equal index that comes after it in scan order. Without one, picks the lowest
            /// (forward) or highest (backward) tab index. Ties keep the first candidate scanned.
            /// </summary>
            public UIElement GetNextByTabIndex(UIElement element, bool forward, bool tabStopOnly, bool nested)
            {
                Func<UIElement, UIElement, bool> f0, f1;
                int start, end, step;
                if (forward)
                {
                    f0 = HigherTabIndex;
                    f1 = LowerTabIndex;
                    start = 0;
                    end = Count;
                    step = 1;
                }
                else
                {
                    f1 = HigherTabIndex;
                    f0 = LowerTabIndex;
                    start = Count - 1;
                    end = -1;
                    step = -1;
                }
                UIElement res = null;
                if (element != null)
                {
                    bool passed = false;
                    for (int i = start; i != end; i += step)
                    {
                        UIElement ctl = this[i];
                        if (ctl.IsEnabledVisible)
                        {
                            // Candidates must be enabled and visible, and focusable (a tab stop
                            // when required). Nested panels are included as well so that they can
                            // be entered.
                            if ((ctl.IsFocusable && (!tabStopOnly || ctl.TabStop)) ||
                                (nested && (ctl is UIPanel)))
                            {
                                // Example: forward from A, with tab indexes A0, B2 and C1: B and C
                                // qualify, and C wins as the nearer index. passed is set after the
                                // check, so the start element never qualifies itself.
                                if (f0(ctl, element) || (ctl.TabIndex == element.TabIndex && passed != false))
                                {
                                    if (res != null && !f1(ctl, res))
                                        continue;
                                    else
                                        res = ctl;
                                }
                            }
                        }
                        if (ctl == element)
                            passed = true;
                    }
                }
                else
                {
                    for (int i = start; i != end; i += step)
                    {
                        UIElement ctl = this[i];
                        if (ctl.IsEnabledVisible)
                            if ((ctl.IsFocusable && (!tabStopOnly || ctl.TabStop)) || (nested && (ctl is UIPanel)))
                                if (res == null || f1(ctl, res))
                                    res = ctl;
                    }
                }
                // A chosen panel is entered at its first (or last) child. An empty panel makes the
                // search continue past it at this level.
                if (nested && res is UIPanel)
                {
                    UIElement child = ((UIPanel)res).Children.GetNextByTabIndex(null, forward, tabStopOnly, nested);
                    if (child == null)
                        child = GetNextByTabIndex(res, forward, tabStopOnly, nested);
                    return child;
                }
                return res;
            }
            #endregion //
            public UIElement this[int index]
            {
                // Out-of-range indexes give null on read and are ignored on write.
                get { return (index >= 0 && index < List.Count) ? (UIElement)InnerList[index] : null; }
                set { if (index >= 0 && index < List.Count) List[index] = value; }
            }

			protected override void OnInsert(int index, object value)
			{
				UIElement e = value as UIElement;
				if (e != null)
				{
					// An element joining this panel is first removed from any other panel, so it
					// is never in two collections at once.
					if ((e.Parent != null) && e.Parent != m_owner && (e.Parent is Renvaren.UIElements.UIPanel))
						((UIPanel)e.Parent).Children.Remove(e);
				}
				base.OnInsert(index, value);
			}
			/// <summary>
			/// Forwards additions to the owning panel's OnControlAdded.
			/// </summary>
			internal override void OnElementAdded(UIElement e)
			{
				((UIPanel)m_owner).OnControlAdded(new UIElementEventArgs(e));
			}
			/// <summary>
			/// Forwards removals to the owning panel's OnControlRemoved.
			/// </summary>
			internal override void OnElementRemoved(UIElement e)
			{
				((UIPanel)m_owner).OnControlRemoved(new UIElementEventArgs(e));
			}
        }
		#endregion // UIElementCollection


		///////////////////////////////////////////////////////////////////////////
	}

#pragma warning restore 1591
}
