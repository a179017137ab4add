using System;

using Renvaren.Drawing;
using Renvaren.UIElements;

namespace Renvaren.UIElements
{
	#region UISwitchButton
	/// <summary>
	/// Represents a switch button control. Single specialization of <see cref="UICheckBox"/> class. Designed in segmented style.
	/// </summary>
	public class UISwitchButton : UICheckBox
	{
		/// <summary>
		/// Creates a new instance of the UISwitchButton class.
		/// </summary>
        public UISwitchButton():base()
        {
            // The switch checks itself on click and sizes itself automatically.
            SetFlags(
                ElementInternalFlags.AutoCheck |
                ElementInternalFlags.AutoSizeMode, true);
            m_layoutRules = LayoutBehaviorRules.Moveable;
            m_boxAlignment = Renvaren.Drawing.Alignment.Left;
            // Bitmaps are taken from the theme current at construction. A later theme change does
            // not update an existing button.
            m_bitmap = Renvaren.UIElements.Themes.UIThemeManager.CurrentTheme.SwitchButtonBitmaps;
        }
    }
    #endregion
}
