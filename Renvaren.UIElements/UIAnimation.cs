using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Renvaren.UIElements.Effects;
namespace Renvaren.UIElements
{
    /// <summary>
    /// The Element animation.
    /// </summary>
    public class UIAnimation
    {
        static IEffectMath m_effectMath = new LinearFunc(1f);
        static uint m_animDelay = 300;

        /// <summary>
        /// Gets or sets the default <see cref="IEffectMath"/> for Renvaren.UIElements.UIAnimation.
        /// </summary>
        public static IEffectMath DefaultEffectMath
        {
            get{ return m_effectMath;}
            set{ m_effectMath = value;}
        } 

        /// <summary>
        /// Gets or sets the default duration for Renvaren.UIElements.UIAnimation.
        /// </summary>
        public static uint DefaultAnimationDelay
        {
            get{return m_animDelay;}
            set{m_animDelay = value;} 
        } 

        private static IAnimationEffect CreateAnimation(AnimationEffect type) 
        {
            switch (type) 
            {
                case AnimationEffect.MoveLeft: return new MoveLeftAnimationEffect();
                case AnimationEffect.MoveRight: return new MoveRightAnimationEffect();
                case AnimationEffect.MoveUp: return new MoveUpAnimationEffect();
                case AnimationEffect.MoveDown: return new MoveDownAnimationEffect();
                case AnimationEffect.AlphaBlend: return new AlphaBlendAnimationEffect();
            }
            return null;
        }

        private static void Show(bool bShow, UIElement e, AnimationEffect effect, IEffectMath effectMath, uint duration) {
            // Nothing happens if the element is already in the requested state, and no animation
            // runs.
            if(bShow == e.Visible)
                return;
            UIElement parent = e.Parent;            
            // The animation needs a visible parent attached to a container. Otherwise, or with a
            // zero duration, visibility changes at once.
            if(duration > 0 && effect != AnimationEffect.None && parent != null && parent.Visible && parent.ElementContainer != null)
            {
                // Pending paints are flushed first, so the back buffer holds the current screen
                // before it is captured.
                parent.ElementContainer.Update();

                using (ElementAnimationHelper anim = new ElementAnimationHelper(parent, e.Bounds))
                {
                    // The order matters: capture the screen before the change, change visibility,
                    // repaint into the buffer, then capture the result.
                    anim.SaveBufferAsSourceScene(); // for dest scene
                    e.Visible = bShow; // layout e 

                    // repaint parent + e, save result to buffer
                    parent.ElementContainer.UpdateBackBuffer(parent);

                    anim.SaveBufferAsDestinationScene();	// for source scene

                    IAnimationEffect af = CreateAnimation(effect);
                    anim.DoAnimation(af, duration, effectMath);
                    af = null;
                }

            }
            else
            {
                e.Visible = bShow;                
            }
        }

        /// <summary>
        /// Show element with animation effect.
        /// </summary>
        public static void Show(UIElement e, AnimationEffect effect, IEffectMath effectMath, uint duration) 
        {
            Show(true, e, effect, effectMath, duration);
        }
        /// <summary>
        /// Show element with animation effect.
        /// </summary>
        public static void Show(UIElement e, AnimationEffect effect) 
        {
            Show(true, e, effect, m_effectMath, m_animDelay);
        } 
        /// <summary>
        /// Show element with animation effect.
        /// </summary>
        public static void Show(UIElement e) 
        {
            Show(true, e, AnimationEffect.AlphaBlend, m_effectMath, m_animDelay);
        }

        /// <summary>
        /// Hide element with animation effect.
        /// </summary>
        public static void Hide(UIElement e, AnimationEffect effect, IEffectMath effectMath, uint duration) 
        {
            Show(false, e, effect, effectMath, duration);
        }
        /// <summary>
        /// Hide element with animation effect.
        /// </summary>
        public static void Hide(UIElement e, AnimationEffect effect) 
        {
            Show(false, e, effect, m_effectMath, m_animDelay);
        } 
        /// <summary>
        /// Hide element with animation effect.
        /// </summary>
        public static void Hide(UIElement e) 
        {
            Show(false, e, AnimationEffect.AlphaBlend, m_effectMath, m_animDelay);
        }

        /// <summary>
        /// Show e2 and hide e1.
        /// </summary>
        public static void Exchange(UIElement e1, UIElement e2, AnimationEffect effect, IEffectMath effectMath, uint duration) 
        {
            UIElement parent = e1.Parent;            

            // Nothing happens only when e1 is already hidden and e2 already shown.
            if(!e1.Visible && e2.Visible)
                return;

            // e2 takes e1's grid cell and layout, so it appears where e1 was.
            e2.GridLocation = e1.GridLocation;
            e2.Layout = e1.Layout;

            // This checks that e2 shares e1's parent and, like Show, that ElementContainer
            // is not null. The animated area is e1's bounds only.
            if(duration > 0 && effect != AnimationEffect.None && parent != null && parent.Visible && e2.Parent == parent && parent.ElementContainer != null)
            {
                parent.ElementContainer.Update();

                using (ElementAnimationHelper anim = new ElementAnimationHelper(parent, e1.Bounds))
                {
                    anim.SaveBufferAsSourceScene(); // for dest scene

                    e1.Visible = false;     // layout e1 and e2
                    e2.Visible = true; 

                    // repaint parent + e, save result to buffer
                    parent.ElementContainer.UpdateBackBuffer(parent);

                    anim.SaveBufferAsDestinationScene();	// for source scene

                    IAnimationEffect af = CreateAnimation(effect);
                    anim.DoAnimation(af, duration, effectMath);
                    af = null;
                }
            }
            else
            {
                e1.Visible = false;
                e2.Visible = true;
            }
        }
        /// <summary>
        /// Show e2 and hide e1.
        /// </summary>
        public static void Exchange(UIElement e1, UIElement e2, AnimationEffect effect) 
        {
            Exchange(e1, e2, effect, m_effectMath, m_animDelay);
        } 
    }
}
