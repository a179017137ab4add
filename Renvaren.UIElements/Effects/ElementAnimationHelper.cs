/*
 * Plays a transition between two captured images of an element's area, using a shared virtual back
 * buffer. Init works out the area in container coordinates, clipped to the primary screen, and
 * gets graphics for the back buffer. The two Save methods copy that area into source and
 * destination bitmaps, and DoAnimation, which needs both, runs the effect frame by frame and
 * finally draws the destination. Dispose releases only the two captured bitmaps.
 */
using System;
using System.Drawing;
using Renvaren.Drawing;
using System.Windows.Forms;
using Renvaren.UIElements.Controls;

namespace Renvaren.UIElements.Effects
{
    class ElementAnimationHelper : IDisposable
    {
        /// <summary>
        /// Shared buffer fetched by the name "BackBuffer" from VirtualBackBufferManager; this
        /// helper does not dispose it.
        /// </summary>
        private VirtualBackBuffer m_backBuffer;
        private UIElementControl m_ctrl;

        private VirtualBitmap m_src;
        private VirtualBitmap m_dst;

        private Graphics m_bbGrp;

        private UIElement m_element;

        /// <summary>
        /// Area in the container's client coordinates. An empty area, or one clipped away entirely,
        /// makes both Save methods return false.
        /// </summary>
        private Rectangle m_animationArea;

        /// <summary>
        /// True when the most recent capture was the source, meaning the buffer still holds the
        /// source picture, so DoAnimation does not redraw it.
        /// </summary>
        private bool m_bSrcInBuffer;

        public ElementAnimationHelper(UIElement element)
        {
            Init(element, Rectangle.Empty);
        }

        public ElementAnimationHelper(UIElement element, Rectangle rect)
        {
            Init(element, rect);
        }

        /// <summary>
        /// When the element is null or hidden, or has no container or back buffer, the graphics
        /// stay null and DoAnimation returns false.
        /// </summary>
        private void Init(UIElement element, Rectangle area)
        {
            m_element = element;
            if (element != null && element.Visible)
            {
                UIElementControl elementControl = m_ctrl = element.ElementContainer;
                if (elementControl != null)
                {
                    m_backBuffer = VirtualBackBufferManager.GetBackBuffer("BackBuffer");
                    if (m_backBuffer != null)
                    {
                        m_bbGrp = m_backBuffer.GetGraphics(elementControl);



                        // Rectangle.Empty selects the whole element; any other rectangle is
                        // treated as being in the element's content coordinates.
                        if (area == Rectangle.Empty)
                        {
                            //area to blit from the backbuffer
                            m_animationArea = element.ElementToContainer();
                        }
                        else
                        {
                            m_animationArea = element.ContentToContainer(area);
                        }
                        //  if graphics are acquired through the native interface it is impossible to read a screen area outside the bounds of the window
                        //  make sure that rectangle to animate lies on the screen
                        Rectangle bounds = elementControl.RectangleToScreen(m_animationArea);
                        Rectangle screen = Screen.PrimaryScreen.Bounds;
                        bounds.Intersect(screen);
                        // For example, with the control at screen x = -50 and an area from client
                        // x 0 to 200, the screen bounds run from -50 to 150. These are cut to 0 to
                        // 150, which back in client terms is x 50 with width 150.
                        m_animationArea = elementControl.RectangleToClient(bounds);
                    }
                }
            }
        }

        public virtual void Dispose()
        {
            if (m_src != null)
            {
                m_src.Dispose();
                m_src = null;
            }
            if (m_dst != null)
            {
                m_dst.Dispose();
                m_dst = null;
            }
        }


        /// <summary>
        /// Replaces any earlier destination bitmap with a copy of the area from the back buffer,
        /// placed at 0,0. Exceptions are swallowed, and the result reports whether a destination
        /// bitmap exists.
        /// </summary>
        public bool SaveBufferAsDestinationScene()
        {
            Size bounds = m_animationArea.Size;
            if (bounds.Width <= 0 || bounds.Height <= 0)
            {
                return false;
            }
            if (m_dst != null)
            {
                m_dst.Dispose();
                m_dst = null;
            }
            try {
                m_dst = new VirtualBitmap(bounds.Width, bounds.Height);
                if (m_dst != null)
                {
                    m_dst.BlitFrom(m_bbGrp, m_animationArea, 0, 0);
                }
                // The buffer now holds the destination, so DoAnimation must draw the source back
                // in before it starts.
                m_bSrcInBuffer = false;
            } catch (Exception) {                
            }
            return m_dst != null;
        }

        public bool SaveBufferAsSourceScene()
        {
            Size bounds = m_animationArea.Size;
            if (bounds.Width <= 0 || bounds.Height <= 0)
            {
                return false;
            }
            if (m_src != null)
            {
                m_src.Dispose();
                m_src = null;
            }
            try {
                m_src = new VirtualBitmap(bounds.Width, bounds.Height);
                if (m_src != null)
                {
                    m_src.BlitFrom(m_bbGrp, m_animationArea, 0, 0);
                }
                m_bSrcInBuffer = true;
            } catch (Exception) {
            }
            return m_src != null;
        }


        /// <summary>
        /// Returns false without drawing unless both scenes and back buffer graphics exist, the
        /// control is alive, and effect.OnInit accepts the setup.
        /// </summary>
        public bool DoAnimation(IAnimationEffect effect, uint duration, IEffectMath math)
        {
            if (m_bbGrp == null || m_src == null || m_dst == null || m_ctrl.IsDisposed)
            {
                return false;
            }

            if (!effect.OnInit(m_bbGrp, m_animationArea, m_src, m_dst))
            {
                return false;
            }

            if (math == null)
            {
                // Without an easing function, a LinearFunc built with 1 is used.
                math = new LinearFunc(1);
            }

            VirtualBitmap backBufferImage = m_backBuffer.GetImage(m_ctrl);
            Rectangle srcInBackBuffer = new Rectangle(0, 0, m_animationArea.Width, m_animationArea.Height);

            // Progress on each frame is the eased elapsed time times 100 divided by the eased
            // duration. For example, an eased elapsed value that is half of durationCoef gives
            // nTime 50.
            float durationCoef = math.Function(duration);
            m_element.SetFlags(ElementInternalFlags.IsAnimating, true);
            uint lastCount = (uint)Environment.TickCount;
            Graphics screenGraphics = m_ctrl.CreateGraphics();
            try
            {
                if (!m_bSrcInBuffer)
                {
                    // Before the first frame, the source is drawn into the back buffer at the
                    // animation area.
                    m_bbGrp.DrawImageEx(m_src, m_animationArea, srcInBackBuffer);
                }

                int nTime = 1;
                // nTime starts at 1 and the loop stops once it reaches 98 or the control is
                // disposed; negative values are clamped to 0.
                while (nTime < 98 && !m_ctrl.IsDisposed)
                {
                    if (nTime < 0)
                    {
                        nTime = 0;
                    }
                    if (effect.PrepareScene(nTime))
                    {
                        // The back buffer area is copied to the screen only for frames where
                        // PrepareScene returns true.
                        screenGraphics.DrawImageEx(backBufferImage, m_animationArea.X, m_animationArea.Y, m_animationArea);
                    }
                    float nTimeTemp = math.Function((uint)Environment.TickCount - lastCount);
                    nTime = (int)((nTimeTemp * 100) / durationCoef);
                }
                // The destination is drawn and shown after the loop, so the final picture is exact
                // wherever the loop stopped.
                m_bbGrp.DrawImageEx(m_dst, m_animationArea.X, m_animationArea.Y);
                screenGraphics.DrawImageEx(backBufferImage, m_animationArea.X, m_animationArea.Y, m_animationArea);
            }
            finally
            {
                if (screenGraphics != null)
                {
                    screenGraphics.Dispose();
                }
            }
            m_element.SetFlags(ElementInternalFlags.IsAnimating, false);
            return true;
        }

    }
}
