/*
 * Builds a roller background bitmap. It draws one frame line at the top and one at the bottom,
 * then fills rows in mirrored pairs from both edges toward the middle. Each row gets a gray from a
 * circular curve between the style's start and end levels, with a side strip and shadow. An
 * optional glass image is copied into the middle band, and every pixel is made opaque. RollerBkgnd
 * makes the bitmap on the first RollerBmp read, SetBrushImage hands it to a UIBrush, and Dispose
 * drops it so the next read rebuilds it.
 */
using System;
using System.Drawing;
using Renvaren.Drawing;

namespace Renvaren.UIElements
{
    /// <summary>
    /// Gray levels are single bytes; CreateRollerBitmap24 repeats each one into the red, green and
    /// blue channels of a pixel.
    /// </summary>
    internal class UIRollerStyle
    {
        public byte StartGradientGray;
        public byte EndGradientGray;
        public byte HorizontalFrames;
        public byte HorizontalFrameSize;
        public byte VerticalFrames;
        public bool HasGlass;

        /// <summary>
        /// Shared default style: a gradient from 0 to 239, with the frame defaults set by the
        /// constructor below.
        /// </summary>
        public static UIRollerStyle Empty = new UIRollerStyle(0, 239);

        public UIRollerStyle(byte start, byte end)
        {
            StartGradientGray = start;
            EndGradientGray = end;
            VerticalFrames = 0; // white strip in magnifying glass (all)
            HorizontalFrames = 82; // white borders next to magnifying glass (top and bottom)
            HorizontalFrameSize = 1;
            HasGlass = true;
        }

        /// <summary>
        /// Copies every field; RollerBkgnd uses it to take its style from a caller's object.
        /// </summary>
        public UIRollerStyle(UIRollerStyle src)
        {
            StartGradientGray = src.StartGradientGray;
            EndGradientGray = src.EndGradientGray;
            VerticalFrames = src.VerticalFrames;
            HorizontalFrames = src.HorizontalFrames;
            HorizontalFrameSize = src.HorizontalFrameSize;
            HasGlass = src.HasGlass;
        }
    }
}

namespace Renvaren.UIElements.Themes
{
    internal class RollerBkgnd : UIRollerStyle
    {
        /// <summary>
        /// Height is in device pixels; Size converts it back to unscaled units.
        /// </summary>
        private int Height;
        private Bitmap m_rollerBmp;

        public RollerBkgnd(int height, UIRollerStyle style)
            : base(style)
        {
            Height = height;
        }

        /// <summary>
        /// Adopts a ready bitmap, so nothing is built until Dispose clears it. After that,
        /// RollerBmp regenerates it using the default 0 to 239 style and this bitmap's height.
        /// </summary>
        public RollerBkgnd(Bitmap rollerBkgnd)
            : base(0, 239)
        {
            m_rollerBmp = rollerBkgnd;
            Height = rollerBkgnd.Height;
        }

        public void Dispose()
        {
            if (m_rollerBmp != null)
            {
                m_rollerBmp.Dispose();
                m_rollerBmp = null;
            }
        }

        /// <summary>
        /// The brush is reset and pointed at the bitmap only when a bitmap exists; with none, the
        /// brush is left as it was and null is returned. bShareBitmap is passed straight into
        /// SharedImage.
        /// </summary>
        public Image SetBrushImage(UIBrush brs, bool bShareBitmap)
        {
            Bitmap bmp = RollerBmp;
            if (bmp != null)
            {
                int width = bmp.Width;
                brs.ResetFill();
                brs.BackColor = Color.Black;
                brs.Image = bmp;
                brs.ImageLayout = ImageLayout.None;
                brs.SharedImage = bShareBitmap;
                brs.SetImageBrushPropertiesAsScaled(new ImageBrushProperties(width / 2, 0, width - 2 * Constants.DPIScaleX(5), 0));
            }
            return bmp;
        }

        public Bitmap RollerBmp
        {
            get
            {
                if (m_rollerBmp == null)
                {
                    Bitmap glass = null;
                    // Glass is loaded only when the style asks for it; without glass the gradient
                    // rows run all the way to the middle.
                    if (HasGlass)
                        glass = UIThemeManager.ResourceImages.LoadImage(ResourceImagesName.RollerGlass);
                    m_rollerBmp = CreateRollerBitmap24(Height, glass);
                }
                return m_rollerBmp;
            }
        }

        /// <summary>
        /// Width is fixed at 40, and height is divided by Y_DPIScale; for example, Height 60 at a
        /// scale of 1.5 gives 40.
        /// </summary>
        public Size Size
        {
            get { return new Size(40, (int)(Height / Constants.Y_DPIScale)); }
        }

        private Bitmap CreateRollerBitmap(int height, Bitmap glass)
        {
            return CreateRollerBitmap24(height, glass);
        }

        /// <summary>
        /// Picks a circle whose radius is the integer part of h times the square root of 2, so
        /// minGray (the circle's half-width at distance h from its center) is about h. The gray
        /// range is then spread over radius minus minGray. For h 10: radius 14, radius2 196,
        /// minGray sqrt(96) about 9.80, and cnst 239 / 4.20 about 56.9 for the 0 to 239 style. With
        /// h 0 the divisor is zero, but the caller then draws no gradient rows.
        /// </summary>
        private int CalculareRollerR2(int h, out double cnst, out double minGray)
        {
            int h2 = h * h;
            int radius = (int)Math.Sqrt(2 * h2);
            int radius2 = radius * radius;
            minGray = Math.Sqrt(radius2 - h2);
            cnst = (EndGradientGray - StartGradientGray) / (radius - minGray);
            return radius2;
        }

        private unsafe Bitmap CreateRollerBitmap24(int height, Bitmap glass)
        {
            // The width comes from the glass when there is one, because ApplyGlass24 copies only
            // on equal widths. It is then rounded down to a multiple of 4, for example 42 to 40.
            int bmpWidth = glass != null ? glass.Width : Constants.DPIScaleX(40);
            bmpWidth = bmpWidth / 4 * 4;
            Bitmap bmp = new Bitmap(bmpWidth, height, System.Drawing.Imaging.PixelFormat.Format32bppRgb);
            if (bmp != null)
            {
                int width = bmp.Width;
                int bmpHeight = bmp.Height;
                // half counts the rows on each side; the two pointers fill a top row and its
                // bottom mirror together.
                int half = bmpHeight / 2;
                System.Drawing.Imaging.BitmapData bd = bmp.LockBits(new Rectangle(0, 0, width, bmpHeight), System.Drawing.Imaging.ImageLockMode.ReadWrite, System.Drawing.Imaging.PixelFormat.Format32bppRgb);
                // Stride is converted to pixels because rows are addressed through uint pointers.
                int stride = bd.Stride / 4;
                uint* pTop = (uint*)(void*)bd.Scan0;
                uint* pBottom = pTop + (bmpHeight - 1) * stride;
                uint* p1 = pTop;
                uint* p2 = pBottom;
                uint frameColor = HorizontalFrames;
                uint stripColor = VerticalFrames;
                uint gray = StartGradientGray;
                int count = width;
                int border = Constants.DPIScaleX(1);
                // Each gray byte is copied into the red, green and blue bytes to form a gray
                // pixel.
                stripColor = stripColor << 16 | stripColor << 8 | stripColor;
                frameColor = frameColor << 16 | frameColor << 8 | frameColor;

                // top and bottom frame lines
                while (count-- > 0)
                    *p1++ = *p2++ = frameColor;

                // Steps past the frame rows and takes that row off each side's count.
                pTop += stride;
                pBottom -= stride;
                half--;
                // Each side writes three pixels per border unit (strip, shadow, shadow), so taking
                // 6 borders off keeps every row exactly the bitmap width.
                width -= 6 * border;
                if (glass != null)
                {
                    // Takes the glass band out of the gradient rows. Example: height 100 gives
                    // half 49 after the frame; a glass 40 high with border 1 removes 17, leaving
                    // 32 gradient rows per side and rows 33 to 66 for the glass. A negative result
                    // draws no rows.
                    int glassHeight = glass.Height;
                    half -= glassHeight / 2 - border * 3;
                }

                double cnst, minGray;
                int radius2 = CalculareRollerR2(half, out cnst, out minGray);
                while (half-- > 0)
                {
                    p1 = pTop;
                    p2 = pBottom;
                    // The shadow is 32 levels darker than the row's gray, floored at 0.
                    uint shadow = gray >= 32 ? gray - 32 : 0u;
                    shadow = shadow << 16 | shadow << 8 | shadow;
                    for (int i = 0; i < border; i++)
                    {
                        *p1++ = *p2++ = stripColor;
                        *p1++ = *p2++ = shadow;
                        *p1++ = *p2++ = shadow;
                    }
                    count = width;
                    while (count-- > 0)
                        *p1++ = *p2++ = gray << 16 | gray << 8 | gray;
                    for (int i = 0; i < border; i++)
                    {
                        *p1++ = *p2++ = shadow;
                        *p1++ = *p2++ = shadow;
                        *p1++ = *p2++ = stripColor;
                    }
                    pTop += stride;
                    pBottom -= stride;
                    // The row just drawn used the previous value; this sets the gray for the next
                    // row. As half falls toward 0, the gray rises from the start level at the
                    // edges to near the end level in the middle. In the h 10 example, half 9 gives
                    // 52 and half 1 gives 236.
                    double d = Math.Sqrt(radius2 - half * half) - minGray;
                    gray = (byte)(d * cnst + StartGradientGray);
                }

                if (glass != null)
                {
                    // The glass is locked as 24-bit so that ApplyGlass24 can read three bytes per
                    // pixel.
                    System.Drawing.Imaging.BitmapData glassBd = glass.LockBits(new Rectangle(0, 0, glass.Width, glass.Height), System.Drawing.Imaging.ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                    ApplyGlass24(bd, bmp.Width, bmp.Height, glassBd, glass.Width, glass.Height);
                    glass.UnlockBits(glassBd);
                }
                // GDI ignores the fourth byte of Format32bppRgb; libgdiplus (Mono) takes it as
                // alpha when it stretches the bitmap, so it is made opaque.
                uint* pAll = (uint*)(void*)bd.Scan0;
                // Covers the whole locked buffer, stride padding included, setting the top byte of
                // every pixel.
                for (int i = bd.Stride / 4 * bmpHeight; i-- > 0; )
                    pAll[i] |= 0xFF000000;
                bmp.UnlockBits(bd);
            }
            return bmp;
        }

        /// <summary>
        /// Copies the glass only when its width equals the roller's; otherwise nothing is written.
        /// Rows start vertically centered, shifted down by DPIScaleY(1), and each BGR byte triple
        /// becomes a 0x00RRGGBB pixel. The caller sets the alpha byte afterwards.
        /// </summary>
        private unsafe void ApplyGlass24(System.Drawing.Imaging.BitmapData dstBD, int dstW, int dstH, System.Drawing.Imaging.BitmapData glassBD, int glassW, int glassH)
        {
            if (dstW == glassW)
            {
                uint* pDst = (uint*)(void*)dstBD.Scan0;
                byte* pGlass = (byte*)(void*)glassBD.Scan0;
                int dstStride = dstBD.Stride / 4;
                int glassStride = glassBD.Stride;
                pDst += ((dstH - glassH) / 2 + Constants.DPIScaleY(1)) * dstStride;
                while (glassH-- > 0)
                {
                    uint* pd = pDst;
                    byte* pg = pGlass;
                    int count = glassW;
                    while (count-- > 0)
                    {
                        *pd++ = (uint)pg[2] << 16 | (uint)pg[1] << 8 | pg[0];
                        pg += 3;
                    }
                    pDst += dstStride;
                    pGlass += glassStride;
                }
            }
        }
    }
}
