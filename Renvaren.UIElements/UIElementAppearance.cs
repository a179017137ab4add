/*
 * Stores an element's visual style for each state. UIAppearance pairs a background brush with a
 * text style. UIElementAppearance keeps four such entries indexed by the ElementState value cast
 * to int. Slot 0, which NormalStyle and Background treat as the normal state, is built with both
 * parts in the constructor; other slots are created on demand by the Valid*, Set* and Copy/Move
 * methods. The Set*Apparence methods fill the normal, disabled, focused and pressed slots from
 * UIThemeStyle colours, then raise OnPropertyChanged on the normal background to force a refresh.
 * Dispose releases every brush and text object and drops the array.
 */
using System;

using System.Drawing;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Either part may be null, meaning the state does not define it.
	/// </summary>
	internal class UIAppearance
	{
		public UIBrush Background;
		public UIText Text;

		public UIAppearance()
		{
		}

		/// <summary>
		/// Deep copy: the background is rebuilt through Copy and the text through Clone; a
		/// background that UIBrush.IsNull reports as null stays null. obj must not be null.
		/// </summary>
		public UIAppearance(UIAppearance obj)
		{
			if (!UIBrush.IsNull(obj.Background))
			{
				this.Background = new UIBrush();
				this.Background.Copy(obj.Background);
			}
			if (obj.Text != null)
				this.Text = obj.Text.Clone();
		}

		/// <summary>
		/// Clears both parts in place and keeps the objects rather than setting them to null.
		/// </summary>
		public void Reset()
		{
			if (this.Background != null)
				this.Background.MakeNULL();
			if (this.Text != null)
				this.Text.Reset();
		}

		/// <summary>
		/// For each part: if the source lacks it, the own part is cleared in place; if only the
		/// target lacks it, the part is created and then moved into; if both lack it, the part is
		/// skipped.
		/// </summary>
		public void Move(UIAppearance obj)
		{
			if (this.Background != null || obj.Background != null)
			{
				if (obj.Background == null)
					this.Background.MakeNULL();
				else
				{
					if (this.Background == null)
						this.Background = new UIBrush();
					this.Background.Move(obj.Background);
				}
			}
			if (this.Text != null || obj.Text != null)
			{
				if (obj.Text == null)
					this.Text.Reset();
				else
				{
					if (this.Text == null)
						this.Text = new UIText();
					this.Text.Move(obj.Text);
				}
			}
		}

		/// <summary>
		/// Same per-part rules as Move, using Copy on the parts.
		/// </summary>
		public void Copy(UIAppearance obj)
		{
			if (this.Background != null || obj.Background != null)
			{
				if (obj.Background == null)
					this.Background.MakeNULL();
				else
				{
					if (this.Background == null)
						this.Background = new UIBrush();
					this.Background.Copy(obj.Background);
				}
			}
			if (this.Text != null || obj.Text != null)
			{
				if (obj.Text == null)
					this.Text.Reset();
				else
				{
					if (this.Text == null)
						this.Text = new UIText();
					this.Text.Copy(obj.Text);
				}
			}
		}
	}

	internal class UIElementAppearance : IDisposable
	{
		/// <summary>
		/// ElementState values are used directly as indexes and must be below this count.
		/// </summary>
		const int m_stateCount = 4;
		private AppearanceStyle m_appearanceStyle = AppearanceStyle.Default;		
		private UIAppearance[] m_state = new UIAppearance[m_stateCount];

		/// <summary>
		/// Constructor
		/// </summary>
		public UIElementAppearance(object owner)
		{
			this.Owner = owner;

			// Because slot 0 always exists, NormalStyle, Background and Scale dereference it
			// without a null check.
			m_state[0] = new UIAppearance();			
			m_state[0].Text = new UIText();
			m_state[0].Background = new UIBrush();
		}

		public void Dispose()
		{
			if (m_state != null)
			{
				foreach (UIAppearance style in m_state)
				{
					if (style != null)
					{
						if (style.Background != null)
							style.Background.Dispose();
						if (style.Text != null)
							style.Text.Dispose();
					}
				}

				// After Dispose, only Scale and Dispose tolerate the null array; every other
				// member indexing m_state throws a NullReferenceException.
				m_state = null;
			}
		}

		/// <summary>
		/// Owner
		/// </summary>
		public object Owner
		{
			get;
			private set;
		}

		/// <summary>
		/// Scale
		/// </summary>
		public void Scale(float dx, float dy)
		{
			if (m_state != null)
			{
				// Scaling happens only when the normal brush is missing or has bit 1 of
				// m_internalFlags clear; if that bit is set, no state's background is scaled.
				if (m_state[0].Background == null || ((byte)m_state[0].Background.m_internalFlags & 1) == 0)
				{
					foreach (UIAppearance style in m_state)
						if (style != null && style.Background != null)
							style.Background.Scale(dx, dy);
				}
			}
		}

		/// <summary>
		/// Clone
		/// </summary>
		public UIElementAppearance Clone(object owner)
		{
			// The constructor fills slot 0, which is then replaced by a copy of this slot 0; slots
			// that are null here stay null in the clone.
			UIElementAppearance other = new UIElementAppearance(owner);
			for (int state = 0; state < m_stateCount; state++)
			{
				if (m_state[state] != null)
					other.m_state[state] = new UIAppearance(m_state[state]);
			}

			return other;
		}

		internal void Move(UIElementAppearance apparence)
		{
			for (int state = 0; state < m_stateCount; state++)
			{
				UIAppearance obj = apparence.m_state[state];
				UIAppearance style = m_state[state];
				// A slot that is null in the source resets the target slot in place; a slot
				// missing only in the target is created first.
				if (style != null || obj != null)
				{
					if (obj == null)
						style.Reset();
					else
					{
						if (style == null)
							style = m_state[state] = new UIAppearance();
						style.Move(obj);
					}
				}
			}
		}

		internal void Copy(UIElementAppearance apparence)
		{
			for (int state = 0; state < m_stateCount; state++)
			{
				UIAppearance obj = apparence.m_state[state];
				UIAppearance style = m_state[state];
				if (style != null || obj != null)
				{
					if (obj == null)
						style.Reset();
					else
					{
						if (style == null)
							style = m_state[state] = new UIAppearance();
						style.Copy(obj);
					}
				}
			}
		}

		/// <summary>
		/// NormalStyle
		/// </summary>
		public UIAppearance NormalStyle { get { return m_state[0]; } }

		/// <summary>
		/// Style
		/// </summary>
		public UIAppearance Style(ElementState state)
		{
			// No range check is made here; the enum value is the index.
			return m_state[(int)state];
		}

		#region Text

		/// <summary>
		/// GetText
		/// </summary>
		public UIText GetText(ElementState state)
		{
			UIAppearance texture = m_state[(int)state];
			return texture == null ? null : texture.Text;
		}

		/// <summary>
		/// SetText
		/// </summary>
		public void SetText(ElementState state, UIText txt)
		{
			if (m_state[(int)state] == null)
				m_state[(int)state] = new UIAppearance();
			m_state[(int)state].Text = txt;
		}
		#endregion Text

		#region Background
		/// <summary>
		/// HasBackground
		/// </summary>
		public bool HasBackground(ElementState state)
		{
			// False when the slot is missing or its brush counts as null per UIBrush.IsNull.
			return this.m_state[(int)state]!=null && !UIBrush.IsNull(m_state[(int)state].Background);
		}

		/// <summary>
		/// GetBackground
		/// </summary>
		public UIBrush GetBackground(ElementState state)
		{
			UIAppearance texture = m_state[(int)state];
			return texture==null ? null : texture.Background;
		}

		/// <summary>
		/// ValidBackground
		/// </summary>
		public UIBrush ValidBackground(ElementState state)
		{
			// Creates the slot and the brush on demand; a brush created here is constructed with
			// -1, unlike the parameterless brush used for slot 0.
			if (m_state[(int)state] == null)
				m_state[(int)state] = new UIAppearance();
			if (m_state[(int)state].Background == null)
				m_state[(int)state].Background = new UIBrush(-1);
			return m_state[(int)state].Background;
		}
		#endregion Background

		/// <summary>
		/// SetBrush
		/// </summary>
		public void SetBrush(ElementState state, Color col, Color border, int thickness)
		{
			// A visible fill or border creates the slot and brush as needed. Fully transparent
			// colours only update a brush that already exists, passing thickness -1 instead of the
			// requested one. For example, a transparent fill and transparent border on a slot that
			// was never created leave it absent.
			if (col.A > 0 || border.A > 0)
			{
				ValidBackground(state).SetBrush(col, border, thickness, false);
			}
			else if (m_state[(int)state] != null)
			{
				UIBrush obj = m_state[(int)state].Background;
				if (obj != null)
					obj.SetBrush(col, border, -1, false);
			}
		}

		/// <summary>
		/// SetBrush
		/// </summary>
		public void SetBrush(ElementState state, Renvaren.Drawing.GradientColor col, Color border, int thickness)
		{
			ValidBackground(state).SetBrush(col, border, thickness, false);
		}

		/// <summary>
		/// SetTransparent
		/// </summary>
		public void SetTransparent()
		{
			// Clears every existing background in place; text styles are untouched.
			UIBrush obj;
			for (int state = 0; state < m_stateCount; state++)
			{
				if (m_state[state] != null)
					if ((obj = m_state[state].Background) != null)
						obj.MakeNULL();
			}
		}

		#region Text

		/// <summary>
		/// ValidText
		/// </summary>
		public UIText ValidText(ElementState state)
		{
			if (m_state[(int)state] == null)
				m_state[(int)state] = new UIAppearance();
			if (m_state[(int)state].Text == null)
				m_state[(int)state].Text = new UIText();
			return m_state[(int)state].Text;
		}

		/// <summary>
		/// SetForeColor
		/// </summary>
		public void SetForeColor(ElementState state, Color col)
		{
			// Same rule as SetBrush: a visible colour creates the text style, and a transparent
			// colour only updates an existing one.
			if (col.A > 0)
			{
				ValidText(state).ForeColor = col;
			}
			else if (m_state[(int)state] != null && m_state[(int)state].Text!=null)
			{
				m_state[(int)state].Text.ForeColor = col;
			}
		}

		/// <summary>
		/// SetText
		/// </summary>
		public void SetText(ElementState state, Font fnt, Color col)
		{
			// A font or a visible colour creates the text style. Otherwise the font is null and
			// the colour transparent, so only the colour of an existing text style is set and its
			// font is kept.
			if (col.A > 0 || fnt != null)
			{
				UIText txt = ValidText(state);
				txt.ForeColor = col;
				txt.Font = fnt;
			}
			else if (m_state[(int)state] != null && m_state[(int)state].Text != null)
			{
				m_state[(int)state].Text.ForeColor = col;
			}
		}
		#endregion Text

		/// <summary>
		/// SetBackground
		/// </summary>
		public void SetBackground(ElementState state, UIBrush stateBkgnd)
		{
			// Stores the brush by reference and may store null, which the Background getter later
			// replaces.
			if (m_state[(int)state] == null)
				m_state[(int)state] = new UIAppearance();
			m_state[(int)state].Background = stateBkgnd;
		}

		/// <summary>
		/// Background
		/// </summary>
		public UIBrush Background
		{
			get
			{
				// A normal brush removed through SetBackground is recreated here, and an owning
				// UIElement is asked to reapply its normal background.
				if (m_state[0].Background == null)
				{
					m_state[0].Background = new UIBrush();
					if (Owner != null && Owner is UIElement)
						((UIElement)Owner).SetBackground(ElementState.Normal);
				}
				return m_state[0].Background;
			}
		}

		/// <summary>
		/// AppearanceStyle
		/// </summary>
		public AppearanceStyle AppearanceStyle
		{
			get { return this.m_appearanceStyle; }
			internal set { this.m_appearanceStyle = value; }
		}

		/// <summary>
		/// SetControlApparence
		/// </summary>
		public void SetControlApparence(UIThemeStyle colors, int border, bool bFocusable)
		{
			// The current thickness is captured before any change; the final refresh adds
			// BorderThickness only if border differs from it. Reading Background can itself create
			// the normal brush.
			int borderThickness = Background.BorderThickness;
			// ColorizedGradient fills downward from GetColor(37) to GetColor(-37); Vista uses a
			// gradient built from the single Control colour; other styles go through SetBrush and
			// its transparency rule.
			if (colors.Style == AppearanceStyle.ColorizedGradient)
				ValidBackground(ElementState.Normal).SetBrush(
						new Renvaren.Drawing.GradientColor(colors.GetColor(37), colors.GetColor(-37), Renvaren.Drawing.FillDirection.Down),  
					   colors.Border, border, false);
			else if (colors.Style == AppearanceStyle.Vista)
				ValidBackground(ElementState.Normal).SetBrush(new Renvaren.Drawing.GradientColor(
					colors.Control, Renvaren.Drawing.FillDirection.Down ), colors.Border, border, false);
			else
				SetBrush(ElementState.Normal, colors.Control, colors.Border, border);
			SetForeColor(ElementState.Normal, colors.Text);

			SetBrush(ElementState.Disabled, colors.DisabledBkgnd, colors.DisabledBorder, border);
			SetForeColor(ElementState.Disabled, colors.DisabledText);
			// The focused state gets a transparent fill and a border twice as thick, for example 2
			// for border 1. Afterwards the normal background receives FillColor, plus
			// BorderThickness when the thickness changed, for example from 1 to 2.
			if (bFocusable)
				SetBrush(ElementState.Focused, Color.Transparent, colors.FocusedBorder, border*2);

			//force refresh
			Background.OnPropertyChanged(BrushProperty.FillColor| (border != borderThickness ? BrushProperty.BorderThickness : BrushProperty.None));
		}

		//drawing of colorized Progressbar overrides style
		public void SetProgressApparence(UIThemeStyle colors, UIRoundedBrush fill, int border)
		{
			// Same as SetControlApparence but with the colorized gradient reversed, running from
			// GetColor(-37) to GetColor(37), and with no focused state.
			int borderThickness = Background.BorderThickness;
			if (colors.Style == AppearanceStyle.ColorizedGradient)
				ValidBackground(ElementState.Normal).SetBrush(
						new Renvaren.Drawing.GradientColor(colors.GetColor(-37), colors.GetColor(37), Renvaren.Drawing.FillDirection.Down),
					   colors.Border, border, false);
			else if (colors.Style == AppearanceStyle.Vista)
				ValidBackground(ElementState.Normal).SetBrush(new Renvaren.Drawing.GradientColor(
					colors.Control, Renvaren.Drawing.FillDirection.Down), colors.Border, border, false);
			else
				SetBrush(ElementState.Normal, colors.Control, colors.Border, border);
			SetForeColor(ElementState.Normal, colors.Text);

			SetBrush(ElementState.Disabled, colors.DisabledBkgnd, colors.DisabledBorder, border);
			SetForeColor(ElementState.Disabled, colors.DisabledText);

			if (fill != null)
			{
				// The fill is derived from fixed green: ColorizedGradient uses a gradient from
				// GetColor(80) to GetColor(-80), Default uses plain green, other styles use
				// GetColor(-48); none draws a border.
				Color col = Color.Green;
				if (colors.Style == AppearanceStyle.ColorizedGradient)
					fill.SetBrush(new Renvaren.Drawing.GradientColor(UIThemeStyle.GetColor(80, col), UIThemeStyle.GetColor(-80, col), Renvaren.Drawing.FillDirection.Down), Color.Transparent, 0, false);
				else if (colors.Style == AppearanceStyle.Default)
					fill.SetBrush(col, Color.Transparent, 0, false);
				else
					fill.SetBrush(UIThemeStyle.GetColor(-48, col), Color.Transparent, 0, false);
			}

			//force refresh
			Background.OnPropertyChanged(BrushProperty.FillColor | (border != borderThickness ? BrushProperty.BorderThickness : BrushProperty.None));
		}

		/// <summary>
		/// SetButtonApparence
		/// </summary>
		public void SetButtonApparence(UIThemeStyle colors, int border)
		{
			//First override pressed (becouse of new colorized style)
			//if normal style is colorized gradient then I swap gradient color
			//if normal style is normal then pressed doesn't override normal state

			SetForeColor(ElementState.Pressed, colors.PressedText);

			// Called after the pressed text colour is set; it overwrites the normal state and,
			// being focusable, also sets the focused border.
			SetControlApparence(colors, border, true);///!!!overrides normal property

			if (colors.Style == AppearanceStyle.ColorizedGradient)
			{
				// Reads the gradient just set by SetControlApparence, so the pressed state gets
				// the same colours reversed.
				Renvaren.Drawing.GradientColor col = Background.Gradient;
				SetBrush(ElementState.Pressed, new Renvaren.Drawing.GradientColor(col.EndColor, col.StartColor, Renvaren.Drawing.FillDirection.Down),
					Color.Transparent, -1);//hack for no border in style
			}
			else
				SetBrush(ElementState.Pressed, colors.PressedBkgnd, colors.PressedBorder, -1);				
		}

		/// <summary>
		/// SetChecBoxApparence
		/// </summary>
		public void SetChecBoxApparence(UIThemeStyle colors)
		{
			// The normal border colour is remembered so that BorderColor change is raised only
			// when it actually changed. Every fill here is transparent, so a slot is created only
			// where the border colour is visible.
			Color c=Background.BorderColor;

			SetBrush(ElementState.Normal, Color.Transparent, colors.Border, 0);
			SetForeColor(ElementState.Normal, colors.WindowText);

			SetBrush(ElementState.Disabled, Color.Transparent, colors.DisabledBorder, 0);
			SetForeColor(ElementState.Disabled, colors.DisabledText);

			SetBrush(ElementState.Focused, Color.Transparent, colors.FocusedBorder, 2);

			if (c != Background.BorderColor)
				Background.OnPropertyChanged(BrushProperty.BorderColor);
		}


		/// <summary>
		/// SetWindowApparence
		/// </summary>
		public void SetWindowApparence(UIThemeStyle colors, int border, bool bFocusable)
		{
			int borderThickness = Background.BorderThickness;
			SetBrush(ElementState.Normal, colors.Window, colors.Border, border);
			SetForeColor(ElementState.Normal, colors.WindowText);

			// The disabled state keeps only its border colour with thickness -1, under SetBrush's
			// transparency rule.
			SetBrush(ElementState.Disabled, Color.Transparent, colors.DisabledBorder, -1);
			SetForeColor(ElementState.Disabled, colors.DisabledText);

			// The focused border is twice the normal thickness; the refresh that follows mirrors
			// SetControlApparence.
			if (bFocusable)
				SetBrush(ElementState.Focused, Color.Transparent, colors.FocusedBorder, 2*border);

			//force refresh
			Background.OnPropertyChanged(BrushProperty.FillColor| (border != borderThickness ? BrushProperty.BorderThickness : BrushProperty.None));
		}
	}
}
