using Renvaren.Drawing;
namespace Renvaren.UIElements
{
    /// <summary>
    /// Helpers for scaling pixel values to the current screen resolution.
    /// </summary>
    internal class Constants
    {
        /// <summary>
        /// Gets the horizontal scale factor relative to 96 DPI.
        /// </summary>
        public static float X_DPIScale
        {
            get
            {
                // CurrentDpi.Width is divided by 96f, so the result keeps fractions; at 120 DPI it
                // is 1.25.
                return GraphicsEx.CurrentDpi.Width / 96f;
            }
        }

        /// <summary>
        /// Gets the vertical scale factor relative to 96 DPI.
        /// </summary>
        public static float Y_DPIScale
        {
            get
            {
                return GraphicsEx.CurrentDpi.Height / 96f;
            }
        }

        /// <summary>
        /// Gets whether the horizontal resolution is 96 DPI.
        /// </summary>
        public static bool IsQVGA
        {
            get
            {
                return GraphicsEx.CurrentDpi.Width == 96;
            }
        }

        /// <summary>
        /// Scales a horizontal value from 96 DPI to the current resolution.
        /// </summary>
        public static int DPIScaleX(int x)
        {
            // This is integer maths with the multiply done first, so the result truncates: 15 at
            // 120 DPI gives 1800 / 96 = 18.
            return x * GraphicsEx.CurrentDpi.Width / 96;
        }

        /// <summary>
        /// Scales a vertical value from 96 DPI to the current resolution.
        /// </summary>
        public static int DPIScaleY(int y)
        {
            return y * GraphicsEx.CurrentDpi.Height / 96;
        }

        /// <summary>
        /// Scales a horizontal value from the current resolution back to 96 DPI.
        /// </summary>
        public static int DPIUnscaleX(int x)
        {
            // Unscaling also truncates, so a scale followed by an unscale can lose a pixel; 18 at
            // 120 DPI gives 14, not 15.
            return x * 96 / GraphicsEx.CurrentDpi.Width;
        }

        /// <summary>
        /// Scales a vertical value from the current resolution back to 96 DPI.
        /// </summary>
        public static int DPIUnscaleY(int y)
        {
            return y * 96 / GraphicsEx.CurrentDpi.Height;
        }
    }
}
