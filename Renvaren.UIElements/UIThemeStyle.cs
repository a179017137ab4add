/*
 * Holds the palette colours that theme elements draw with. The parameterless constructor takes
 * them from system colours and leaves several Disabled, Focused and Pressed entries transparent.
 * The Color constructor derives a full palette from one base colour. It does so by shifting all
 * three channels by signed offsets that are clamped to 0–255.
 */
using System.Drawing;

using Renvaren.Drawing;
using Renvaren.UIElements.Internals;

namespace Renvaren.UIElements
{
	#region Theme Style

    /// <summary>
	/// Theme style contains all color values configurable in theme files
	/// </summary>
	internal class UIThemeStyle
    {
        public UIRollerStyle Roller = UIRollerStyle.Empty;
        public Color Window;
        public Color WindowText;
        public Color Control;
        public Color Border;
        public Color Text;
        public Color DisabledBorder;
        public Color DisabledText;
        public Color FocusedBorder;
        public Color SelectedBkgnd;
        public Color SelectedText;

        public Color DisabledBkgnd = Color.Transparent;
        public Color FocusedBkgnd = Color.Transparent;
        public Color FocusedText = Color.Transparent;
        public Color PressedBkgnd = Color.Transparent;
        public Color PressedBorder = Color.Transparent;
        public Color PressedText = Color.Transparent;
        public int RoundCornerRadius = -1;

        public AppearanceStyle Style = AppearanceStyle.Default;

        public UIThemeStyle()
        {
            Control = SystemColors.Control;
            Window = SystemColors.Window;
            Border = SystemColors.WindowFrame;
            Text = SystemColors.ControlText;
            WindowText = SystemColors.WindowText;
            DisabledBorder = SystemColors.InactiveBorder;
            DisabledText = SystemColors.GrayText;
            FocusedBorder = SystemColors.Highlight;

            PressedBkgnd = SystemColors.WindowText;
            PressedBorder = Color.Transparent;
            PressedText = SystemColors.Window;

            SelectedBkgnd = SystemColors.Highlight;
            SelectedText = SystemColors.HighlightText;
        }

        public static UIThemeStyle Default = new UIThemeStyle();

        /// <summary>
        /// Average channel intensity decides the shifts. Very dark bases (below 40) are lightened
        /// by 48 and very bright ones (above 210) darkened by 48, leaving room for the offsets
        /// below. Example: (20,30,40) has intensity 30 and becomes (68,78,88) with intensity 78.
        /// Text is then shifted by +128 to (196,206,216).
        /// </summary>
        public UIThemeStyle(Color baseColor)
        {
            int intensity = (baseColor.R + baseColor.G + baseColor.B) / 3;
            if (intensity < 40)
            {
                baseColor = GetColor(48, baseColor);
                intensity += 48;
            }
            else if (intensity > 210)
            {
                baseColor = GetColor(-48, baseColor);
                intensity -= 48;
            }

            Control = baseColor;
            Border = GetColor(-128, baseColor);
            // Text goes away from the base brightness: darker on light bases, lighter on dark
            // ones.
            Text = intensity > 128 ? GetColor(-128, baseColor) : GetColor(128, baseColor);
            Window = Color.White;
            WindowText = Border;
            DisabledText = Color.DarkGray;
            DisabledBorder = Color.Transparent;
            FocusedBkgnd = GetColor(-37, baseColor);
            FocusedBorder = FocusedBkgnd;
            PressedBkgnd = FocusedBkgnd;
            PressedBorder = Color.Transparent;
            SelectedBkgnd = GetColor(-64, baseColor);
            SelectedText = GetColor(128, baseColor);
        }

        public Color GetColor(int alpha)
        {
            return GetColor(alpha, Control);
        }

        /// <summary>
        /// Adds the same signed offset to each channel and clamps it, giving an opaque colour. For
        /// example, (200,100,10) with -128 gives (72,0,0).
        /// </summary>
        internal static Color GetColor(int alpha, Color BaseColor)
        {
            int red = BaseColor.R + alpha;
            int green = BaseColor.G + alpha;
            int blue = BaseColor.B + alpha;

            if (red < 0) red = 0;
            else if (red > 255) red = 255;
            if (green < 0) green = 0;
            else if (green > 255) green = 255;
            if (blue < 0) blue = 0;
            else if (blue > 255) blue = 255;

            return Color.FromArgb(red, green, blue);
        }
    }
	#endregion
}
