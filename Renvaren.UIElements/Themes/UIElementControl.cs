/*
 * Provides lazily created theme objects and the touch-scrolling engine of a UIScrollView.
 * ScrollParams holds one axis's limits, its snapping and its settle target. Autoscroll models a
 * fling whose distance grows as v0*(1 - Friction^-t). TouchScrollHelper turns pointer moves into
 * drags through OnMouseMove and OnDragMove, then turns the release into a fling or a settle in
 * OnDragEnd. After that, a background thread posts ThreadMove to the UI thread every FrameDelay
 * until Close. m_flags is shared by all of these steps and records the chosen axes, the thread
 * mode, the gesture end and the closing state.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.Controls;
using Renvaren.UIElements.Controls;
using System.Threading;

namespace Renvaren.UIElements.Themes
{
    public static class UIThemeManager
    {
		static UITheme m_currentTheme;
        static ResourceImages m_resourceImages;

        public static UITheme CurrentTheme
        {
            get 
            {
                // Created on first read; setting null makes the next read build a fresh default
                // UITheme.
                if (m_currentTheme == null)
                {
                    m_currentTheme = new UITheme();
                }
                return m_currentTheme; 
            }
            set { m_currentTheme = value; }
        }

        internal static ResourceImages ResourceImages
        {
            get
            {
                if (m_resourceImages == null)
                {
                    m_resourceImages = new ResourceImages();
                }
                return m_resourceImages;
            }
        }
	}
}

namespace Renvaren.UIElements.Internals
{
	#region struct ScrollParams
	/// <summary>
	/// Per-axis scroll limits: MaxScrollPos is the highest resting position, [minDragPos,
	/// maxDragPos] is how far a drag may go, snapSize is the snapping step and FinishPos is where a
	/// scroll settles.
	/// </summary>
	internal struct ScrollParams
	{									   
		/// <summary>
		/// In RecalculateOrigin, easing steps smaller than this jump straight to FinishPos.
		/// </summary>
		private const int MIN_TOUCH_DIFF = 2;

		private AutoScrollFlags m_flags;
		public int MaxScrollPos;
		public int FinishPos;
		
		private int maxDragPos;
		private int minDragPos;
		private int rDisplaySize;
		private int snapSize;

		

		public ScrollParams(UIScrollView view, Size contentSize, bool bHorizontal)
		{
			ScrollSnapMode snap = view.SnapMode; 
			ScrollDirection mode = view.TouchScrollDirection;
			Size gridSize = view.GridSize;
			bool bScrollInHandV = (mode == ScrollDirection.Both || mode == ScrollDirection.BothSingle);
			m_flags = AutoScrollFlags.NONE;
			// Zeroed first, so an axis that cannot scroll has an empty range and does no snapping.
			FinishPos = MaxScrollPos = snapSize = minDragPos = maxDragPos = 0;
			if (view.CanScrollInLoop())
			{
				m_flags |= AutoScrollFlags.EnableLoopScroll;
			}
			if (bHorizontal)
			{
				rDisplaySize = contentSize.Width;
				if (bScrollInHandV || mode == ScrollDirection.Horizontal)
				{
					m_flags |= AutoScrollFlags.CanScroll;
				}
				if (snap == ScrollSnapMode.SnapToPage)
				{
					// A page is the visible extent rounded down to whole cells: width 250 with a
					// 40 px grid gives 6 cells, so snapSize is 240.
					snapSize = (rDisplaySize / gridSize.Width);
					snapSize *= gridSize.Width;
					m_flags |= AutoScrollFlags.CanSnapToPage;
				}
				else if (snap == ScrollSnapMode.SnapToGrid && gridSize.Width > 1)
				{
					snapSize = gridSize.Width;
					m_flags |= AutoScrollFlags.CanSnap;
				}
				if ((m_flags & AutoScrollFlags.CanScroll) != 0)
				{
					BounceMode bounce = view.BounceMode;
					int xOrigin = view.ViewOrigin.X;
					int cx = view.DocumentSize.Width;
					int xBegin = xOrigin;
					// Cells needed to cover the document, rounded up: 1000 px with 40 px cells
					// gives 25.
					int count = (cx + gridSize.Width - 1) / gridSize.Width;
					if (xOrigin > 0)
					{
						MaxScrollPos = (count - 1) * gridSize.Width;
					}
					else
					{
						// With no origin offset, the last position is the document length minus
						// the whole cells that fit on screen: display 250, grid 40 gives 6 cells,
						// so MaxScrollPos is 1000-240=760.
						int restSize = rDisplaySize - xBegin;
						int restPoints = restSize / gridSize.Width;
						if (restPoints > count) restPoints = count;
						MaxScrollPos = cx - (restPoints * gridSize.Width);
					}
					bool bi = (bounce & BounceMode.AlwaysHorizontal) == BounceMode.AlwaysHorizontal;
					if ((BounceMode.Horizontal & bounce) == BounceMode.Horizontal && cx > rDisplaySize)
					{
						bi = true;
					}
					// With bounce, the drag may overshoot each end by up to half a cell less than
					// a screen. For document 1000, grid 40, display 250 and origin 0, the range is
					// -230..980.
					if (bi)
					{
						int r = gridSize.Width / 2;
						maxDragPos = ((cx - r) + xBegin);
						minDragPos = -((rDisplaySize - r) - xBegin);
					}
					else
					{
						maxDragPos = cx;
						minDragPos = 0;
						// Without bounce, an axis that has nothing to scroll loses CanScroll.
						if (MaxScrollPos <= 0)
						{
							m_flags &= ~(AutoScrollFlags.CanScroll);
						}
					}
				}
			}
			else 
			{
				// Same computation as the horizontal branch, using heights and ViewOrigin.Y.
				rDisplaySize = contentSize.Height;
				if (bScrollInHandV || mode == ScrollDirection.Vertical)
				{
					m_flags |= AutoScrollFlags.CanScroll;
				}
				if (snap == ScrollSnapMode.SnapToPage)
				{
					snapSize = (rDisplaySize / gridSize.Height);
					snapSize *= gridSize.Height;
					m_flags |= AutoScrollFlags.CanSnapToPage;
				}
				else if (snap == ScrollSnapMode.SnapToGrid && gridSize.Height > 1)
				{
					snapSize = gridSize.Height;
					m_flags |= AutoScrollFlags.CanSnap;
				}
				if ((m_flags & AutoScrollFlags.CanScroll) != 0)
				{
					BounceMode bounce = view.BounceMode;
					int yOrigin = view.ViewOrigin.Y; 
					int cx = view.DocumentSize.Height;
					int yBegin = yOrigin;
					int count = (cx + gridSize.Height - 1) / gridSize.Height;
					if (yOrigin > 0)
					{
						MaxScrollPos = (count - 1) * gridSize.Height;
					}
					else
					{
						int restSize = rDisplaySize - yBegin;
						int restPoints = restSize / gridSize.Height;
						if (restPoints > count) restPoints = count;
						MaxScrollPos = cx - (restPoints * gridSize.Height);
					}
					bool bi = (bounce & BounceMode.AlwaysVertical) == BounceMode.AlwaysVertical;
					if ((BounceMode.Vertical & bounce) == BounceMode.Vertical && cx > rDisplaySize)
					{
						bi = true;
					}
					if (bi)
					{
						int r = gridSize.Height / 2;
						maxDragPos = ((cx - r) + yBegin);
						minDragPos = -((rDisplaySize - r) - yBegin);
					}
					else 
					{
						maxDragPos = cx;
						minDragPos = 0;
						if (MaxScrollPos <= 0)
						{
							m_flags &= ~(AutoScrollFlags.CanScroll);
						}
					}
				}
			}
		}

		public bool CanScroll
		{
			get 
			{
				return (m_flags & AutoScrollFlags.CanScroll) != 0;
			}
		}

		public bool EnableLoopScroll
		{
			get
			{
				return (m_flags & AutoScrollFlags.EnableLoopScroll) != 0;
			}
		}

		/// <summary>
		/// Eases iPos halfway toward FinishPos on each frame. From 0 toward 100 it goes 50, 75, 87,
		/// 93, 96, 98 and then 100, where the step falls under MIN_TOUCH_DIFF. It returns false
		/// once the target is reached.
		/// </summary>
		public bool RecalculateOrigin(ref int iPos, int delay)
		{
			int	cnt = delay / TouchScrollHelper.FrameDelay;
			// Less than one frame of time left means jump straight to the target.
			if (delay <= 0 || cnt == 0)
			{
				iPos = FinishPos;
				return false;
			}
			int diff = 0;
			if (iPos < FinishPos)
			{
				diff = (FinishPos - iPos) / 2;
			}
			else if (iPos > FinishPos)
			{
				diff = -(iPos - FinishPos) / 2;
			}
			if (Math.Abs(diff) < MIN_TOUCH_DIFF)
			{
				iPos = FinishPos;
			}
			else
			{
				iPos += diff;
			}
			return iPos != FinishPos;
		}

		/// <summary>
		/// A DPI-scaled distance, 20 px at the base scale, used by IsAtFinishPos to derive a settle
		/// speed.
		/// </summary>
		static private int FinishConst = Constants.DPIScaleX(20); 
		public int ValidatePos(int pos)
		{
			if (pos < minDragPos)
			{
				pos = minDragPos;
			}
			else if (pos > maxDragPos)
			{
				pos = maxDragPos;
			}
			return pos;
		}

		/// <summary>
		/// Rounds p to the nearest multiple of snapSize. If that lands back on startPoint, it goes
		/// one more step in the direction of the move, so a fling always advances at least one
		/// cell: with snap 40, p=55 and start 40, the result is 80, not 40.
		/// </summary>
		public int GetNearestSnapPoint(int p, int startPoint)
		{
			if (snapSize > 0)
			{
				int diff = p % snapSize;
				if (diff != 0)
				{
					int np = (diff < snapSize / 2) ? p - diff : p + (snapSize - diff);
					if (np == startPoint)
					{
						np = (p > startPoint) ? np + snapSize : np - snapSize;
					}
					p = np;
				}
			}
			return p;
		}

		/// <summary>
		/// Computes FinishPos for position y and reports whether y is already there. Grid snapping
		/// rounds down only when the speed is zero or negative and the remainder is under half a
		/// step; otherwise it rounds up (y=130 with snap 40 gives 120 at rest and 160 when moving
		/// forward). Page snapping follows the sign of the speed.
		/// </summary>
		public bool IsAtFinishPos(int y, double speedY)
		{
			int iOrigin = y;
			int diff;
			if (snapSize > 0)
			{
				diff = (y % snapSize);
				if (diff != 0)
				{
					if ((m_flags & AutoScrollFlags.CanSnapToPage) != AutoScrollFlags.CanSnapToPage)
					{
						if (speedY <= 0.0 && diff < snapSize / 2)
						{
							y -= diff;
						}
						else
						{
							y += (snapSize - diff);
						}
					}
					else if (y < 0)
					{
						y = 0;
					}
					else
					{
						if (speedY < 0)
						{
							y -= diff;
						}
						else
						{
							y += snapSize - diff;
						}
					}
				}
			}
			FinishPos = y;
			// A looping axis keeps its target unclamped.
			if (!EnableLoopScroll)
			{
				if (y < 0)
				{
					FinishPos = 0;
				}
				else if (y > MaxScrollPos)
				{
					FinishPos = MaxScrollPos;
				}
			}
			if ((y = iOrigin - FinishPos) == 0)
			{
				return true;
			}
			int d = Math.Abs(y);
			speedY =  (d > FinishConst * 2) ? d / FinishConst : 3;
			return false;
		}
	}
	#endregion
	#region struct Autoscroll
	/// <summary>
	/// Fling model: the distance travelled is v0*(1 - Friction^-t). It approaches v0, so after
	/// StartAutoScroll the Speed fields hold total travel distances, not speeds.
	/// </summary>
	internal struct Autoscroll							
	{
		/// <summary>
		/// Speed cap in px/s; ClampSpeed scales both components by the same factor, so the
		/// direction is kept.
		/// </summary>
		private const int MOTION_MAX = 4000;
		public Thread AutoThread;
		public double SpeedX, SpeedY; //pixel / second
		public Point StartPos;
		public uint EndTime, StartTime, NextTime;
		public int Friction;

		public Autoscroll(double speed)
		{
			AutoThread = null;
			StartPos = Point.Empty;
			SpeedX = SpeedY = speed;
			EndTime = StartTime = NextTime = 0;
			Friction = 10;
		}

        public void Reset()
        {
            SpeedX = SpeedY = 0; 
            StartPos = Point.Empty;
            EndTime = StartTime = NextTime = 0;
        }

        //Main method to calculation of auto-scroll movement
		public bool StartAutoScroll(Point startPos, double speedX, double speedY, uint recTime)
		{
            uint TickCount = (uint)Environment.TickCount;
            SpeedX = speedX;
            SpeedY = speedY;
            ClampSpeed();
            double speed = Math.Sqrt(SpeedX * SpeedX + SpeedY * SpeedY);
            // No fling when the last pointer sample is more than 300 ms old or the speed is under
            // 15 px/s. The uint subtraction stays correct across a TickCount wrap.
            if (TickCount - recTime > 300 || speed < 15)
            {
                return false;
            }
			StartTime = TickCount;
			StartPos = startPos;
			
			// Friction 10 and speed 1000 give a travel of 1000*1.6/ln 10 ≈ 695 px and a duration
			// of ln(1000/30)/ln 10 ≈ 1.52 s.
			double c = Math.Log((double)Friction);
			SpeedX = SpeedX *1.6 / c;
			SpeedY = SpeedY * 1.6 / c;
			double t1 = Math.Log(speed / 30) / c; //30 is minimal speed (pixes / sec)
			// Abs keeps the duration positive for speeds between 15 and 30, where the logarithm is
			// negative.
			EndTime = StartTime + (uint)(Math.Abs(RoundOff(t1 * 1000)));
			NextTime = StartTime;
			return true;
		}

		public Point CalcPositionInTime(uint uTime)
		{
			Point p = StartPos;
			int dx = 0;
			int dy = CalcDistance(SpeedY, uTime);
			if (Math.Abs(SpeedX) > 0.001) 
				dx = CalcDistance(SpeedX, uTime);
			p.X += dx; p.Y += dy;
			return p;
		}

		public Point CalcLastPosition()
		{
			// The curve is evaluated at the last whole frame, not at EndTime.
			return CalcPositionInTime(LastFrameTime);
		}

		private int CalcDistance(double v0, uint now)
		{
			double t = (now - StartTime) / 1000.0;
			double motion = v0 * (1 - Math.Pow(Friction, -t));
			return (int)motion;
		}

		/// <summary>
		/// Whole frames only: 1523 ms gives 60 frames, so LastFrameTime is StartTime+1500.
		/// </summary>
		public uint Frames
		{
			get { return (EndTime - StartTime) / (uint)TouchScrollHelper.FrameDelay; }
		}

		public uint LastFrameTime
		{
			get { return StartTime + Frames * (uint)TouchScrollHelper.FrameDelay; }
		}

		public uint NextFrameTime()
		{
			NextTime = (uint)Environment.TickCount;
			return NextTime;
		}

		/// <summary>
		/// Solves the distance formula for v0, so the curve ends exactly on the snapped endpoint at
		/// LastFrameTime. Only the axes whose endpoint moved are adjusted.
		/// </summary>
		public void CorrectSpeed(Point readEndPos,  Point oldEnd)
		{
			uint TickCount = LastFrameTime;
			if (readEndPos.Y != oldEnd.Y)
			{
				SpeedY = CalcSpeed(readEndPos.Y - StartPos.Y, TickCount);
			}
			if (readEndPos.X != oldEnd.X)
			{
				SpeedX = CalcSpeed(readEndPos.X - StartPos.X, TickCount);
			}
		}

		private double CalcSpeed(int pos, uint time)
		{
			double t = (time - StartTime) / 1000.0;
			return pos / (1 - Math.Pow(Friction, -t));
		}

		private double RoundOff(double fVal)
		{
		    // Rounds half away from zero.
		    return (fVal < 0) ? (int)(fVal - 0.5) : (int)(fVal + 0.5);
		}

        private void ClampSpeed()
        {
            double absSpeedX = Math.Abs(SpeedX);
            double absSpeedY = Math.Abs(SpeedY);

            // The larger component sets the factor: X=8000 and Y=2000 become 4000 and 1000.
            if(absSpeedX >= MOTION_MAX && absSpeedX >= absSpeedY) //X direction
            {
                double coof = MOTION_MAX / absSpeedX;
                SpeedX *= coof;
                SpeedY *= coof;
            }
            else if(absSpeedY >= MOTION_MAX) //Y direction
            {
                double coof = MOTION_MAX / absSpeedY;
                SpeedX *= coof;
                SpeedY *= coof;
            }
        }
	}
	#endregion	
	#region class TouchScrollHelper 
	/// <summary>
	/// Drives one touch gesture on a view: pointer moves become drags, and the release becomes a
	/// fling or a settle that a worker thread animates on the UI thread.
	/// </summary>
	internal class TouchScrollHelper : IDisposable	
	{
		public const int FrameDelay = 25; //milliseconds
		public const uint BoundsFinishing = 300; //milliseconds
		/// <summary>
		/// Incremented in the constructor and decremented in Dispose(true); NoActiveScrollers reads
		/// it.
		/// </summary>
		private static int m_scrollerCounter = 0;

		private AutoScrollFlags m_flags;
		private UIScrollView m_ScrollView;
		private ScrollParams m_hSizes, m_vSizes;
		private Autoscroll m_autoscroll;
		/// <summary>
		/// Reference point for drag deltas, taken from the gesture tracker.
		/// </summary>
		private Point pLastPosition;
		private uint bLastTouchScrolling;
		private bool _Disposed = false;
		
		public event EventHandler ScrollFinished;
		/// <summary>
		/// LastPositionTime of a continued gesture that matched the running fling. Within 200 ms of
		/// it, AnotherShortMove makes moves be ignored, so the fling keeps running.
		/// </summary>
		private uint m_continueTimeout;
		

		public TouchScrollHelper(UIScrollView view, ScrollDirection mode, int friction)
		{
			Size docSize = view.ContentRectangle.Size;
			ScrollSnapMode snap = view.SnapMode;
			m_scrollerCounter++;
			m_ScrollView = view;
			m_autoscroll = new Autoscroll(0);
			m_hSizes = new ScrollParams(view, docSize, true);
			m_vSizes = new ScrollParams(view, docSize, false);
			m_autoscroll.Friction = friction;
			
			// OnMouseMove lets the drag switch axes only while this is set; OnGestureStarted and
			// OnContinueScroll clear it.
			if (m_vSizes.CanScroll && m_hSizes.CanScroll)
			{
				m_flags |= AutoScrollFlags.CanScrollInHorV;
			}
			// Only ScrollDirection.Both moves both axes at once. Otherwise TestMoveChange keeps
			// the dominant axis and OnChangePos zeroes the other delta.
			if (view.TouchScrollDirection == Renvaren.UIElements.ScrollDirection.Both)
			{
				m_flags |= AutoScrollFlags.CanScrollInHandV;
			}
			if (snap == ScrollSnapMode.SnapToPage)
			{
				m_flags |= AutoScrollFlags.CanSnapToPage;
			}
			else if (snap != ScrollSnapMode.None)
			{
				m_flags |= AutoScrollFlags.CanSnap;
			}

			this.pLastPosition = UIElementControl.MouseGesture.DownPosition;
		}
		
		#region IDisposable implementation

		~TouchScrollHelper()
		{
			Dispose(false);
		}

		public virtual void Dispose()
		{
		   Dispose(true);
		}

		/// <summary>
		/// The disposing path marks the helper disposed, which ends the worker loop, and closes
		/// without the end-of-scroll notification. The finalizer path only drops the thread
		/// reference, which also ends the loop.
		/// </summary>
		protected void Dispose(bool disposing)
		{			   
			if (disposing)
			{
				_Disposed = true;
				m_scrollerCounter--;
				Close(true);
			}
			else if (m_autoscroll.AutoThread != null)
			{
				m_autoscroll.AutoThread = null;
			}
		} 
		#endregion

		/// <summary>
		/// Idempotent through IsClosing. Afterwards m_flags holds only IsClosing, so IsScrolling is
		/// false and the worker stops. Without scrollerDisposing, the view is first settled and
		/// ScrollFinished is raised.
		/// </summary>
		public void Close(bool scrollerDisposing)
		{
			if ((m_flags & AutoScrollFlags.IsClosing) != 0)
			{
				return;
			}
			m_flags |= AutoScrollFlags.IsClosing;
			if (m_autoscroll.AutoThread != null)
			{
				_Disposed = true;
				GC.SuppressFinalize(this);
				m_autoscroll.AutoThread = null;
			}
			if (!scrollerDisposing)
			{
				if (IsScrolling)
				{
					// Runs while the scroll flags are still set; SetScrollPos(End) moves the view
					// to the computed FinishPos if it is not there.
					SetScrollPos(m_ScrollView.ScrollPosition, ScrollType.End);
				}
                m_flags = AutoScrollFlags.IsClosing;
                m_hSizes.FinishPos = m_vSizes.FinishPos = 0;
				if (ScrollFinished != null)
				{
					//Used fot calculation of motion in external/parent scrollable controls
					ScrollFinished(this, EventArgs.Empty);
				}
			}

			m_flags = AutoScrollFlags.IsClosing; 
		}

		/// <summary>
		/// Drops the touch axes and the worker, moves the view straight to the finish position that
		/// IsAtFinishPos computes, and then clears the fling state.
		/// </summary>
		internal void StopCurrentScroll()
		{
			m_continueTimeout = 0;
			if (IsScrolling)
			{
				m_flags &= ~(AutoScrollFlags.TouchMove);
				if (m_autoscroll.AutoThread != null)
				{
					GC.SuppressFinalize(this);
					m_autoscroll.AutoThread = null;
				}
				if (!IsAtFinishPos())
				{
					m_ScrollView.SetScrollPosition(new Point(m_hSizes.FinishPos, m_vSizes.FinishPos), ScrollType.End);
				}
			}
			m_autoscroll.Reset();
		}

		/// <summary>
		/// The first non-End call sends Start with this position and sets ScrollStarted; an End
		/// before any start is dropped. End moves to FinishPos, or repeats the current position
		/// when already there.
		/// </summary>
		internal void SetScrollPos(Point pos, ScrollType type)
		{
			if ((m_flags & AutoScrollFlags.ScrollStarted) == 0)
			{
				if (type != ScrollType.End)
				{
					m_flags |= AutoScrollFlags.ScrollStarted;
					m_ScrollView.SetScrollPosition(pos, ScrollType.Start);
				}
				return;
			}
			if (type == ScrollType.End)
			{
				if (!IsAtFinishPos())
				{
					m_ScrollView.SetScrollPosition(new Point(m_hSizes.FinishPos, m_vSizes.FinishPos), type);
				}
				else
				{
					m_ScrollView.SetScrollPosition(m_ScrollView.ScrollPosition, type);
				}
				m_flags &= ~(AutoScrollFlags.IS_AT_FINISH);					
			}
			else
			{
				m_ScrollView.SetScrollPosition(pos, ScrollType.Scroll);
			}
		}

		public bool CanScrollHorizontal()
		{
			return m_hSizes.CanScroll;
		}

		public bool CanScrollVertical()
		{
			return m_vSizes.CanScroll;
		}

		/// <summary>
		/// Subtracts the finger delta from the current position (ScrollPosition.X 100, diffX 30
		/// gives 70) and clamps it to the drag range unless the axis loops. Only the axes with
		/// touch bits are updated, and the result tells whether the position changed.
		/// </summary>
		public bool OnChangePos(ref Point org, int diffX, int diffY)
		{							  
			if (diffX == 0 && diffY == 0)
			{
				return false;
			}
			if ((m_flags & AutoScrollFlags.CanScrollInHandV) == 0)
			{
				if (!IsScrollingHorizontally)
				{
					diffX = 0;
				}
				if (!IsScrollingVertically)
				{
					diffY = 0;
				}
			}
			if (IsScrollingHorizontally)
			{
				org.X = m_ScrollView.ScrollPosition.X - diffX;
				if (!m_hSizes.EnableLoopScroll)
				{
					org.X = m_hSizes.ValidatePos(org.X);
				}
			}
			if (IsScrollingVertically)
			{
				org.Y = m_ScrollView.ScrollPosition.Y - diffY;
				if (!m_vSizes.EnableLoopScroll)
				{
					org.Y = m_vSizes.ValidatePos(org.Y);
				}
			}
			return org != m_ScrollView.ScrollPosition;
		}

		public bool IsScrolledOutside()
		{
			// Vertical looping turns the bounds check off for both axes.
			if (m_vSizes.EnableLoopScroll)
			{
				return false;
			}
			Point p = m_ScrollView.ScrollPosition; 
			return p.Y < 0 || p.X < 0 || p.Y > m_vSizes.MaxScrollPos || p.X > m_hSizes.MaxScrollPos;
		}

		private bool IsAtFinishPos()
		{
			Point p = m_ScrollView.ScrollPosition;
			// Both axes are evaluated before combining, so both FinishPos values are refreshed.
			bool b = m_hSizes.IsAtFinishPos(p.X, m_autoscroll.SpeedX);
			bool b2 = m_vSizes.IsAtFinishPos(p.Y, m_autoscroll.SpeedY);	
			return b && b2;
		}

		#region properties
		public static bool NoActiveScrollers
		{
			get { return m_scrollerCounter == 0; }
		}                              

		private AutoScrollFlags ScrollDirection
		{
			get
			{
				return (m_flags & AutoScrollFlags.TouchMove);
			}
		}  																

		private AutoScrollFlags ThreadMoveType
		{
			get
			{
				return (m_flags & AutoScrollFlags.THREAD_MOVE_MASK);
			}
		}

		public bool IsScrolling
		{
			get
			{
				return (m_flags & AutoScrollFlags.TouchMove) != 0;
			}
		}

		public bool IsScrollingHorizontally
		{
			get
			{
				return (m_flags & AutoScrollFlags.HorizontalTouch) == AutoScrollFlags.HorizontalTouch;
			}
		}

		public bool IsScrollingVertically
		{
			get
			{
				return (m_flags & AutoScrollFlags.VerticalTouch) == AutoScrollFlags.VerticalTouch;
			}
		}
		#endregion

		/// <summary>
		/// A fresh gesture allows touch moves again and forbids switching axes.
		/// </summary>
		public void OnGestureStarted(UIMouseEventArgs e, GestureDirection gesture)
		{
			m_flags &= ~(AutoScrollFlags.IGNORE_TOUCH_MOVE | AutoScrollFlags.CanScrollInHorV);
			this.pLastPosition = UIElementControl.MouseGesture.LastPosition;
		}
					 
		/// <summary>
		/// When a new stroke goes in the same direction as a running fling, its time is recorded
		/// and the fling continues. Any other stroke is handled as a normal move.
		/// </summary>
		public void OnContinueScroll(UIMouseEventArgs e, GestureDirection gesture)
		{
			m_continueTimeout = 0;
			m_flags &= ~AutoScrollFlags.CanScrollInHorV;
			bLastTouchScrolling = (uint)ScrollDirection;
			this.pLastPosition = UIElementControl.MouseGesture.LastPosition;
			if (m_autoscroll.AutoThread != null && IsScrolling)
			{
				UIElement scrollElement;
				AutoScrollFlags dir = TestMoveChange(out scrollElement);
				if (dir == this.ScrollDirection)
				{
					m_continueTimeout = UIElementControl.MouseGesture.LastPositionTime;
					return;
				}
			}
			OnMouseMove(e);
		}

		/// <summary>
		/// For an axis this view can't scroll, a clearly dominant move (over 10 px with no cross
		/// movement, or over four times the cross movement) is handed to a scrollable parent. When
		/// no parent is found, ExternCtrlTested stops further lookups on that axis. Otherwise the
		/// scrollable moving axes are returned, and without CanScrollInHandV only the larger one is
		/// kept, vertical on a tie.
		/// </summary>
		private AutoScrollFlags TestMoveChange(out UIElement scrollElement)
		{
			scrollElement = null;
			AutoScrollFlags flags = m_flags & AutoScrollFlags.TouchMove;
			if (flags == AutoScrollFlags.TouchMove)
			{
				return flags;
			}
																
			int hVector = 0, vVector = 0;
			bool canScrollHorizontal = CanScrollHorizontal();
			bool canScrollVertical = CanScrollVertical();
			UIElementControl.MouseGesture.GetMoveVectors(ref hVector, ref vVector);
			if ((m_flags & AutoScrollFlags.ExternCtrlTestedH) == 0 && !canScrollHorizontal)
			{
				if (hVector > (vVector == 0 ? 10 : vVector * 4))
				{
					UIScrollView scrollable = UIElementControl.GetScrollableParent(this.m_ScrollView.Parent, GestureDirection.HorizontalTouch);
					scrollElement = scrollable;
					if (scrollable != null)
					{
						return AutoScrollFlags.HorizontalTouch;
					}
					m_flags |= AutoScrollFlags.ExternCtrlTestedH;
				}
			}
			if ((m_flags & AutoScrollFlags.ExternCtrlTestedV) == 0 && !canScrollVertical)
			{
				if (vVector > (hVector == 0 ? 10 : hVector * 4))
				{
					UIScrollView scrollable = UIElementControl.GetScrollableParent(this.m_ScrollView.Parent, GestureDirection.VerticalTouch);
					scrollElement = scrollable;
					if (scrollable != null)
					{
						return AutoScrollFlags.VerticalTouch;
					}
					m_flags |= AutoScrollFlags.ExternCtrlTestedV;
				}
			}
			AutoScrollFlags dir = AutoScrollFlags.NONE;
			if (canScrollHorizontal && hVector > 0)
			{
				dir |= AutoScrollFlags.HorizontalTouch;
			}
			if (canScrollVertical && vVector > 0)
			{
				dir |= AutoScrollFlags.VerticalTouch;
			}
			if (dir == AutoScrollFlags.TouchMove && (m_flags & AutoScrollFlags.CanScrollInHandV) == 0)
			{
				//select the greater vector
				if (vVector < hVector)
				{
					dir &= ~AutoScrollFlags.VerticalTouch;
				}
				else
				{
					dir &= ~AutoScrollFlags.HorizontalTouch;
				}
			}
			return dir;
		}

		//continue to scroll curve in same case as another short move
		private bool AnotherShortMove
		{
			// The uint difference measures the time since the continued stroke.
			get { return m_continueTimeout > 0 && UIElementControl.MouseGesture.LastPositionTime - m_continueTimeout < 200; }
		}

		public void OnMouseMove(UIMouseEventArgs e)
		{
			// After mouse up, or in the continue window, moves are ignored.
			if (AnotherShortMove || (m_flags & AutoScrollFlags.MouseEventEnded) != 0)
			{
				return;
			}
			UIElement scrollElement = null;
			AutoScrollFlags dir = TestMoveChange(out scrollElement);
			m_flags &= ~AutoScrollFlags.IGNORE_TOUCH_MOVE;
			// Hands the gesture over to the parent: this helper closes, the event is retargeted,
			// the click is cancelled and the parent's gesture starts on that axis.
			if (scrollElement != null)
			{
				Close(false);
				e.SetNewActiveElement(scrollElement);
				e.ClickCanceled = true;
				scrollElement.OnMouseGestureStarted(e, (dir == AutoScrollFlags.HorizontalTouch) ? GestureDirection.HorizontalTouch : GestureDirection.VerticalTouch);
				return;
			}
			AutoScrollFlags old = this.ScrollDirection;
			if (old == AutoScrollFlags.NONE)
			{
				if (dir == AutoScrollFlags.NONE)
				{
					return;
				}
				m_flags |= dir;
				e.ClickCanceled = true;
				m_ScrollView.OnTouchScrollDirectionChanged();
				// ScrollStarted is still unset here, so this call sends Start.
				SetScrollPos(m_ScrollView.ScrollPosition, ScrollType.Scroll);
			}
			else if (dir != AutoScrollFlags.NONE && old != dir && (m_flags & AutoScrollFlags.CanScrollInHorV) != 0)
			{
				e.ClickCanceled = true;
				StopCurrentScroll();
				m_flags &= ~AutoScrollFlags.TouchMove;
				m_flags |= dir;
				m_ScrollView.OnTouchScrollDirectionChanged();
			}
			if (IsScrolling)
			{
				OnDragMove(UIElementControl.MouseGesture.LastPosition);
			}
		}

		public void OnMouseUp(UIMouseEventArgs e)
		{
			m_flags |= AutoScrollFlags.MouseEventEnded;
			// A release with no touch movement, or a cancelled release, only closes, which settles
			// the view and raises ScrollFinished.
			if (e.UpEventCanceled || e.HasTouchMove == 0)
			{
                Close(false);
				return;
			}
            if (IsScrolling)
            {
                OnDragEnd(UIElementControl.MouseGesture.LastPosition);
            }
            // This covers a release with movement but no chosen axis; after OnDragEnd has closed,
            // the IsClosing check makes it a no-op.
            if (!IsScrolling)
            {
                Close(false);
            }
		}
											  
		//Main method to drag
		private void OnDragMove(Point curPos)
		{
			Point newPos = m_ScrollView.ScrollPosition;
			int diffX = curPos.X - pLastPosition.X;
			int diffY = curPos.Y - pLastPosition.Y;
			// pLastPosition advances only when the view moves, so deltas blocked by the clamp
			// accumulate.
			if (OnChangePos(ref newPos, diffX, diffY))
			{ 
				this.pLastPosition = curPos;
				SetScrollPos(newPos, ScrollType.Scroll);
			}																		 
		}

		//Main method to check calculation of auto-scroll movement
		private void OnDragEnd(Point curPos)
		{       
			if (!AnotherShortMove)
			{
				OnDragMove(curPos);
			}
            m_autoscroll.Reset();
			if (IsScrollingOutside())
			{
				return;
			}
			uint recTime = UIElementControl.MouseGesture.LastPositionTime; 
			CalculateInitialSpeed(ref m_autoscroll.SpeedX, ref m_autoscroll.SpeedY); 
			if ((m_flags & AutoScrollFlags.CanSnapToPage) == AutoScrollFlags.CanSnapToPage)
			{
				OnFinishScroll();
			}
			else 
			{
				if (!m_autoscroll.StartAutoScroll(m_ScrollView.ScrollPosition, m_autoscroll.SpeedX, m_autoscroll.SpeedY, recTime))
				{
					OnFinishScroll();
					return;
				}
				if ((m_flags & AutoScrollFlags.CanSnap) != 0)
				{		
					Point last = m_autoscroll.CalcLastPosition();
					Point newEnd = Point.Empty;
					newEnd.X = m_hSizes.GetNearestSnapPoint(last.X, m_autoscroll.StartPos.X);
					newEnd.Y = m_vSizes.GetNearestSnapPoint(last.Y, m_autoscroll.StartPos.Y);			
					m_autoscroll.CorrectSpeed(newEnd, last);
				}
				// With no thread mode set, a fling starts. Otherwise m_flags is passed, and
				// DoScrollLoop keeps only its thread bits.
				DoScrollLoop((ThreadMoveType == AutoScrollFlags.NONE) ? AutoScrollFlags.THREAD_MOVE : m_flags);  
			}
		}

		private void CalculateInitialSpeed(ref double SpeedX, ref double SpeedY)
		{
			if (IsScrollingHorizontally)
			{
				SpeedX = UIElementControl.MouseGesture.CalcSpeed(true);
			}
			else
			{
				SpeedX = 0;
			}
			if (IsScrollingVertically)
			{
				SpeedY = UIElementControl.MouseGesture.CalcSpeed(false);
			}
			else
			{
				SpeedY = 0;
			}
		}

		/// <summary>
		/// Out of range, the helper either closes when already at the clamped target or starts a
		/// settle animation; true tells the caller not to fling.
		/// </summary>
		private bool IsScrollingOutside()
		{
			if (IsScrolledOutside())
			{
				if (IsAtFinishPos())
				{
					Close(false);
				}
				else
				{
					DoScrollLoop(AutoScrollFlags.THREAD_FINISHING);
				}
				return true;
			}
			return false;
		}

		private bool OnFinishScroll()
		{
			if (IsScrolling)
			{
				if (!IsAtFinishPos())
				{
					// Grid snapping settles with THREAD_FINISHING, and other modes use
					// THREAD_SCROLL_PAGE.
					DoScrollLoop(((m_flags & AutoScrollFlags.CanSnap) != 0) ?
						AutoScrollFlags.THREAD_FINISHING : AutoScrollFlags.THREAD_SCROLL_PAGE);
					return true;
				}
				else
				{
					Close(false);
					return false;
				}
			}
			return false;
		}

		/// <summary>
		/// Replaces the move mode. A settle gets a deadline BoundsFinishing ms away. A single
		/// worker is started when none runs; a running one picks up the new mode on its next tick.
		/// </summary>
		private void DoScrollLoop(AutoScrollFlags mode)
		{
			m_flags &= ~(AutoScrollFlags.MAIN_MOVE_MASK);
			m_flags |= mode & AutoScrollFlags.THREAD_MOVE_MASK;
			if ((m_flags & AutoScrollFlags.THREAD_FINISHING) == AutoScrollFlags.THREAD_FINISHING)
			{
				m_autoscroll.EndTime = (uint)(Environment.TickCount + BoundsFinishing);
			}
			if (m_autoscroll.AutoThread == null)
			{
				m_autoscroll.AutoThread = new Thread(new ThreadStart(ScrollLoopThreadWorker));
				m_autoscroll.AutoThread.IsBackground = true;
				m_autoscroll.AutoThread.Priority = ThreadPriority.Normal;
				m_autoscroll.AutoThread.Start();
			}
		}

		/// <summary>
		/// Every FrameDelay it posts ThreadMove to the UI thread and waits for it to finish, so
		/// frames never queue up. It stops when the helper is disposed, scrolling ends, or the
		/// thread reference is cleared or points to another thread. In the finally block the
		/// reference is cleared only when it still points to this thread or the helper is disposed,
		/// so a newer worker's reference is kept.
		/// </summary>
		private void ScrollLoopThreadWorker()
		{
			int id = Thread.CurrentThread.ManagedThreadId;
			try
			{
				while (!_Disposed && IsScrolling
					&& m_autoscroll.AutoThread != null 
					&& id == m_autoscroll.AutoThread.ManagedThreadId
					)
				{
					IAsyncResult invokeHandler = m_ScrollView.ElementContainer.BeginInvoke(new Action(ThreadMove));
					Thread.Sleep(FrameDelay);
					if (!invokeHandler.IsCompleted)
					{
						invokeHandler.AsyncWaitHandle.WaitOne();
					}
				}
			}
			catch { }
			finally
			{		
				if (m_autoscroll.AutoThread != null && (_Disposed || id == m_autoscroll.AutoThread.ManagedThreadId))
				{
					m_autoscroll.AutoThread = null;
				}
			}
		}
		
		private void ThreadMove()
		{
            // The mode is read first and the move bits cleared; each branch must set its bit again
            // to get another tick.
            AutoScrollFlags moveMode = ThreadMoveType;
			m_flags &= ~AutoScrollFlags.MAIN_MOVE_MASK;
			if (moveMode == AutoScrollFlags.THREAD_FINISHING)
			{
				if (IsScrolling)    
				{
					Point currPos = m_ScrollView.ScrollPosition;
					uint now = (uint)Environment.TickCount;
					int iX = currPos.X, iY = currPos.Y; 
					int rest = (int)(m_autoscroll.EndTime - now);
					// Both axes ease toward the FinishPos values that the last IsAtFinishPos call
					// stored, and stop when less than one frame of time remains.
					bool bMoveY = m_vSizes.RecalculateOrigin(ref iY, rest);
					bool bMoveX = m_hSizes.RecalculateOrigin(ref iX, rest);
					if (bMoveX || bMoveY)
					{//finishing check
						m_flags |= AutoScrollFlags.THREAD_FINISHING;
						SetScrollPos(new Point(iX, iY), ScrollType.Scroll);
					}
					else
					{
						Close(false);
					}
				}
			}
			else if (moveMode == AutoScrollFlags.THREAD_MOVE)
			{
				uint thr = m_autoscroll.NextFrameTime();
				// Once the fling time is over, the helper closes when it is on target; otherwise
				// it switches to a BoundsFinishing settle.
				if (thr >= m_autoscroll.EndTime)
				{ //after the travel is finished
					if (IsAtFinishPos())
					{
						Close(false);
					}
					else
					{
						m_autoscroll.EndTime = (uint)(Environment.TickCount + BoundsFinishing);
						m_flags |= AutoScrollFlags.THREAD_FINISHING;
					}
					return;
				}
				else if (!IsScrollingOutside())
				{
					if (thr >= m_autoscroll.EndTime)
					{
						thr = m_autoscroll.EndTime;
					}
					else
					{
						// Keeps the next tick in fling mode.
						m_flags |= AutoScrollFlags.THREAD_MOVE; //time of thread moves determines really
					}
					Point p = m_autoscroll.CalcPositionInTime(thr);
					SetScrollPos(p, ScrollType.Scroll);
				}
				// No mode was set again, for example after IsScrollingOutside closed the helper,
				// so the scroll is finished or settled.
				if ((m_flags & AutoScrollFlags.THREAD_MOVE_MASK) == 0)
				{
					OnFinishScroll();
				}
			}
		}
	}
	#endregion
}
