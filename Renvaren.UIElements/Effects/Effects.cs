using System;
using System.Drawing;
using Renvaren.Drawing;
using Renvaren.UIElements.Internals;

namespace Renvaren.UIElements.Effects
{
	#region Animation functions
	/// <summary>
	/// Positive sinus animation function.
	/// </summary>
	public struct PositiveSinFunc : IEffectMath
	{
		///<<summary>
		/// Evaluates positive sinus function.
		///</summary>
		public float Function(float t)
		{
			// Maps 0..1 to 1 - cos(t*pi/2): starts flat and accelerates, e.g. t=0.5 gives about
			// 0.29 and t=1 gives 1.
			return ((float)-Math.Cos((double)t*Math.PI/2)) + 1;
		}
	}

	/// <summary>
	/// Negative sinus animation function.
	/// </summary>
	public struct NegativeSinFunc : IEffectMath
	{
		///<<summary>
		/// Evaluates negative sinus function.
		///</summary>
		public float Function(float t)
		{
			// Returns the sine, so the result runs from 0 up to 1 as t goes from 0 to
			// 1; callers get a value in 0..1.
			return (float)Math.Sin((double)t*Math.PI/2);
		}
	}

	/// <summary>
	/// Symetric sinus animation function.
	/// </summary>
	public struct SinFunc : IEffectMath
	{
		///<<summary>
		/// Evaluates symetric sinus function.
		///</summary>
		public float Function(float t)
		{
			// The 1 is subtracted from the cosine of pi*t, so the curve maps t=0 to 0
			// and t=1 to 1.
			return -0.5f * ((float)Math.Cos(Math.PI * t) - 1);
		}
	}

	/// <summary>
	/// Positive exponential animation function.
	/// </summary>
	public struct PositiveExponentialFunc : IEffectMath
	{
		///<<summary>
		/// Evaluates positive exponential function.
		///</summary>
		public float Function(float t)
		{
			// Returns exactly 0 at the start, because 2^(10*(0-1)) would give about 0.001 instead.
			if(t == 0)
				return 0;
			return (float)Math.Pow(2, 10 * (t - 1) );
		}
	}

	/// <summary>
	/// Negative exponential animation function.
	/// </summary>
	public struct NegativeExponentialFunc : IEffectMath
	{
		///<<summary>
		/// Evaluates negative exponential function.
		///</summary>
		public float Function(float t)
		{
			if(t == 0)
				return 0;
			// 1 - 2^(-10t) starts near 0 just after t=0 and rises toward 1, so apart from the t=0
			// case the result lies in 0..1.
			return -(float)Math.Pow(2, -10 * t) + 1;
		}
	}

	/// <summary>
	/// Exponential animation function.
	/// </summary>
	public struct ExponentialFunc : IEffectMath
	{
		///<<summary>
		/// Evaluates exponential animation effect.
		///</summary>
		public float Function(float t)
		{
			// Both ends are pinned so the curve returns exactly 0 and 1 at the boundaries; the
			// exponential halves only approach them.
			if(t == 0)
				return 0;
			if(t == 1)
				return 1;
			// After doubling, t below 1 selects the accelerating first half and t of 1 or more the
			// decelerating second half; each half is scaled by 0.5 so they meet at 0.5 when t=0.5.
			t *= 2;
			if (t < 1) return 0.5f * (float)Math.Pow(2, 10 * (t - 1) );
			return 0.5f * (-(float)Math.Pow(2, -10 * (t - 1)) + 2);
		}
	}
	#endregion

	/// <summary>
	/// Implements alpah blend effect.
	/// </summary>
	internal class AlphaBlendAnimationEffect : IAnimationEffect
	{
		#region constructor
		/// <summary>
		/// Initializes animation class.
		/// </summary>
		public AlphaBlendAnimationEffect()
		{
		}
		#endregion

		#region cached resources
		protected VirtualBitmap m_src;
		protected VirtualBitmap m_dst;
		protected VirtualBitmap m_out;
		protected Rectangle m_animationArea;

		/// <summary>
		/// Last progress percentage drawn, 0..100; frames only advance when a larger value arrives.
		/// </summary>
		protected int m_perc;
		#endregion

		#region IAnimationEffect members
		public bool OnInit(Graphics g, Rectangle rect, VirtualBitmap src, VirtualBitmap dst)
		{
			if(src == null || dst == null)
				return false;
			// Zero-width bitmaps are rejected, so later drawing never works on an empty surface.
			if(src.Width == 0 || dst.Width == 0)
				return false;
			int w,h;
			w = rect.Width;
			h = rect.Height;
			// Both bitmaps must cover the whole animation rectangle and share a pixel format,
			// because they are blended pixel for pixel.
			if(src.Width < w || dst.Width < w ||
				src.Height < h || dst.Height < h ||
				src.PixelFormat != dst.PixelFormat)
				return false;
			m_perc = 0;

			m_src = src;
			m_dst = dst;
			m_out = GraphicsEx.GetVirtualBackBufferImage(g);
			m_animationArea = rect;
			// Initialisation fails when the graphics object has no virtual back buffer to blend
			// into.
			return (m_out != null);
		}
	
		public bool PrepareScene(int perc)
		{
			// Progress only moves forward; a repeated or lower percentage draws nothing but still
			// reports true until 100 is reached.
			if(perc > m_perc)
			{
				Rectangle r = m_animationArea;
				// The blend factor is computed from the stored percentage before it is updated, so
				// each frame uses the previous step's level, e.g. 50% gives 127.
				int diff = (m_perc*255)/100;
				r.X = r.Y = 0;
				m_perc = perc;
				GraphicsEx.DrawImageEx(m_out, m_dst, m_src, m_animationArea, Point.Empty, Point.Empty, diff);
				return true;
			}
			else if(m_perc < 100)
				return true;
			// Returns false only once the effect has reached 100 and no further progress arrives,
			// which tells the caller the animation is done.
			return false;

		}
		#endregion
	}

	/// <summary>
	/// Implements move left effect.
	/// </summary>
	internal class MoveLeftAnimationEffect : IAnimationEffect
	{
		#region constructor
		/// <summary>
		/// Initializes animation class.
		/// </summary>
		public MoveLeftAnimationEffect() : base()
		{
		}
		#endregion

		#region cached resources
		protected VirtualBitmap m_src;
		protected VirtualBitmap m_dst;
		protected Graphics m_graphics;
		protected Rectangle m_animationArea;

		protected int m_perc;
		protected int m_curPos;
		protected int m_oldPos;
		#endregion

		#region IAnimationEffect members
		public bool OnInit(Graphics g, Rectangle rect, VirtualBitmap src, VirtualBitmap dst)
		{
			if(src == null || dst == null)
				return false;
			if(src.Width == 0 || dst.Width == 0)
				return false;
			int w,h;
			w = rect.Width;
			h = rect.Height;
			if(src.Width < w || dst.Width < w ||
				src.Height < h || dst.Height < h ||
				src.PixelFormat != dst.PixelFormat)
				return false;
			// Both positions start at 0, so the first frame scrolls by the full offset reached at
			// that percentage.
			m_curPos = m_oldPos = 0;
			m_perc = 0;

			m_src = src;
			m_dst = dst;
			m_graphics = g;
			m_animationArea = rect;
			return true;
		}
	
		public bool PrepareScene(int perc)
		{
			int diff;
			if((diff = perc - m_perc) > 0)
			{
				m_perc = perc;
				bool ret = OnPrepareScene(diff);
				// The old position is updated only after the subclass has drawn, because the
				// subclass uses it as the start of the strip it reveals.
				m_oldPos = m_curPos;

				return ret;
			}
			else if(m_perc < 100)
				return true;
			return false;
		}

		protected virtual bool OnPrepareScene(int diff)
		{
			int w = m_animationArea.Width;
			int h = m_animationArea.Height;

			// Converts the percentage into pixels, e.g. width 240 at 25% gives 60; integer
			// division can leave the same position on consecutive percentages.
			m_curPos = (w*m_perc)/100;
			int curDiff = m_curPos - m_oldPos;
			// No pixel movement this step, so there is no scroll and nothing to redraw.
			if(curDiff == 0)
				return false;
			Rectangle invalidRect = m_animationArea;
			// Scrolls the existing pixels left by the step size and fills only the uncovered strip
			// from the destination bitmap, taken from the old position.
			if(ScrollDCApi.ScrollDC(m_graphics, -curDiff, 0, m_animationArea, m_animationArea, out invalidRect))
				GraphicsEx.DrawImageEx(m_graphics, m_dst, invalidRect, new Rectangle(m_oldPos, 0, invalidRect.Width, h));
			return true;
		}
		#endregion
	}

	/// <summary>
	/// Implements move right effect.
	/// </summary>
	internal class MoveRightAnimationEffect : MoveLeftAnimationEffect
	{
		/// <summary>
		/// Initializes animation class.
		/// </summary>
		public MoveRightAnimationEffect() : base()
		{
		}

		protected override bool OnPrepareScene(int diff)
		{
			int w = m_animationArea.Width;
			int h = m_animationArea.Height;

			m_curPos = (w*m_perc)/100;
			int curDiff = m_curPos - m_oldPos;
			if(curDiff == 0)
				return false;
			Rectangle invalidRect = m_animationArea;
			if(ScrollDCApi.ScrollDC(m_graphics, curDiff, 0, m_animationArea, m_animationArea, out invalidRect))
				GraphicsEx.DrawImageEx(m_graphics, m_dst, invalidRect, new Rectangle(w - m_curPos, 0, invalidRect.Width, h));
			return true;
		}
	}

	/// <summary>
	/// Implements move down effect.
	/// </summary>
	internal class MoveDownAnimationEffect : MoveLeftAnimationEffect
	{
		/// <summary>
		/// Initializes animation class.
		/// </summary>
		public MoveDownAnimationEffect() : base()
		{
		}

		protected override bool OnPrepareScene(int diff)
		{
			int w = m_animationArea.Width;
			int h = m_animationArea.Height;

			m_curPos = (h*m_perc)/100;
			int curDiff = m_curPos - m_oldPos;
			if(curDiff == 0)
				return false;
			Rectangle invalidRect = m_animationArea;
			if(ScrollDCApi.ScrollDC(m_graphics, 0, curDiff, m_animationArea, m_animationArea, out invalidRect))
				GraphicsEx.DrawImageEx(m_graphics, m_dst, invalidRect, new Rectangle(0, h - m_curPos, w, invalidRect.Height));
			return true;
		}
	}

	/// <summary>
	/// Implements move up effect.
	/// </summary>
	internal class MoveUpAnimationEffect : MoveLeftAnimationEffect
	{
		/// <summary>
		/// Initializes animation class.
		/// </summary>
		public MoveUpAnimationEffect() : base()
		{
		}

		protected override bool OnPrepareScene(int diff)
		{
			int w = m_animationArea.Width;
			int h = m_animationArea.Height;

			m_curPos = (h*m_perc)/100;
			int curDiff = m_curPos - m_oldPos;
			if(curDiff == 0)
				return false;
			Rectangle invalidRect = m_animationArea;
			if(ScrollDCApi.ScrollDC(m_graphics, 0, -curDiff, m_animationArea, m_animationArea, out invalidRect))
				GraphicsEx.DrawImageEx(m_graphics, m_dst, invalidRect, new Rectangle(0, m_oldPos, w, invalidRect.Height));
			return true;
		}
	}

}
