using System;
using Renvaren.Controls.ExtendedControls;
using System.Windows.Forms;

namespace Renvaren.UIElements.Internals
{
	/// <summary>
	/// Contains the X and Y pixel position of the finger or pen over the device's touch screen.
	/// </summary>
	internal struct TouchInfo
	{
		/// <summary>
		/// Horizontal Pixel Position
		/// </summary>
		public int X;
		/// <summary>
		/// Vertical Pixel Position
		/// </summary>
		public int Y;
		
		/// <summary>
		/// Timestamp (milliseconds).
		/// </summary>
		public uint time;
		
		/// <summary>
		/// Empty instance.
		/// </summary>
		public static TouchInfo Empty = new TouchInfo(0, 0);

		/// <summary>
		/// Creates a new instance from specified point.
		/// </summary>
		/// <param name="_x">Horizontal pixel position.</param>
		/// <param name="_y">Vertical pixel position.</param>
		public TouchInfo(int _x, int _y)
		{
			// Time stays 0; Set(x, y) is what stamps a real time.
			X = _x;
			Y = _y;
			time = 0;
		}

		/// <summary>
		/// Sets values to the struct and current time as timestamp.
		/// </summary>
		/// <param name="x">Horizontal pixel position.</param>
		/// <param name="y">Vertical pixel position.</param>
		public void Set(int x, int y)
		{
			this.X = x;
			this.Y = y;
			// TickCount wraps around about every 49.7 days; the uint cast keeps later differences
			// such as ClickDuration correct across the wrap.
			this.time = (uint)Environment.TickCount;
		}

		/// <summary>
		/// Sets all struct' values.
		/// </summary>
		/// <param name="x">Horizontal pixel position.</param>
		/// <param name="y">Vertical pixel position.</param>
		/// <param name="t">Timestamp (milliseconds)</param>
		public void Set(int x, int y, uint t)
		{
			this.X = x;
			this.Y = y;
			this.time = t;
		}
	}

	/// <summary>
	/// Stores finger or pen move history.
	/// </summary>
	internal struct TouchScrollGesture
	{
		private const int FLICK_TIME_BACK = 70;

		private TouchInfo[] history;
		
		private TouchInfo m_mouseDown;
		private TouchInfo m_lastMousePos;
		private TouchInfo m_firstMousePos;

		private MouseFlags m_flags;

		#region members

		private int DEFAULT_CAPACITY;

		#endregion

		private int historyCount;
		private int historyHead;
		private int m_moveTreshold;
		
		/// <summary>
		/// Creates a new instance of <see cref="TouchScrollGesture"/>.
		/// </summary>
		/// <param name="bufferSize">Number of positions kept in the history.</param>
		public TouchScrollGesture(int bufferSize)
		{
			this.historyCount = 0;
			this.historyHead = 0;
			this.DEFAULT_CAPACITY = bufferSize;
			this.m_flags = MouseFlags.None;
			// A buffer size of 0 leaves nothing to store; Add would then write to index 0 of an
			// empty array and throw.
			this.history = new TouchInfo[DEFAULT_CAPACITY];
			this.m_mouseDown = new TouchInfo();
			this.m_lastMousePos = new TouchInfo();
			this.m_firstMousePos = new TouchInfo();
			this.m_moveTreshold = DefaultMoveTreshold;
		}

		/// <summary>
		/// Sets down flag to position.
		/// </summary>
		/// <param name="x">Horizontal pixel position.</param>
		/// <param name="y">Vertical pixel position.</param>
		public void MouseDown(int x, int y)
		{
			Reset();
			this.Add(x, y);
			// Add has just stamped the position, so down, first and last start out as the same
			// point and time.
			this.m_mouseDown = this.m_lastMousePos;
			this.m_firstMousePos = this.m_lastMousePos;
		}


		private void Reset()
		{
			historyCount = 0;
			historyHead = 0;
			m_flags = MouseFlags.None;
			// An off-screen sentinel makes sure the next Add never looks like a repeated position
			// and is always recorded.
			m_lastMousePos.X = m_lastMousePos.Y = -1000;
			m_moveTreshold = DefaultMoveTreshold;
			for (int i = 0; i < DEFAULT_CAPACITY; i++)
			{
				history[i] = TouchInfo.Empty;
			}
		}


		/// <summary>
		/// Gets or sets finger or pen move threshold.
		/// </summary>
		public int MoveTreshold
		{
			get
			{
				return this.m_moveTreshold;
			}
			set
			{
				this.m_moveTreshold = value;
			}
		}
		
		/// <summary>
		/// Gets start observed position.
		/// </summary>
		public System.Drawing.Point DownPosition
		{
			get
			{
				return new System.Drawing.Point(this.m_mouseDown.X, this.m_mouseDown.Y);
			}
		}

		/// <summary>
		/// Gets last observed position time.
		/// </summary>
		public uint LastPositionTime
		{
			get
			{
				return this.m_lastMousePos.time;
			}
		}
		
		/// <summary>
		/// Gets last observed position.
		/// </summary>
		public System.Drawing.Point LastPosition
		{
			get
			{
				return new System.Drawing.Point(this.m_lastMousePos.X, this.m_lastMousePos.Y);
			}
		}
		
		/// <summary>
		/// Gets time difference in milliseconds (Last position time - Down position time).
		/// </summary>
		public int ClickDuration
		{
			get
			{
				// Unsigned subtraction then cast to int; a last time before the down time comes
				// out negative.
				return (int)(this.m_lastMousePos.time - this.m_mouseDown.time);
			}
		}

		/// <summary>
		/// Checks if move treshold is within plus minus 10px.
		/// </summary>
		/// <returns>True if move treshold is within plus minus 10px, otherwize false.</returns>
		public bool IsClick()
		{
			// A tap allows up to 10 pixels of drift on either axis, scaled for DPI.
			int maxSize = Constants.DPIScaleX(10);
			
			System.Drawing.Point p = this.DownPosition;
			
			int x = Math.Abs(this.m_mouseDown.X - this.m_lastMousePos.X);
			int y = Math.Abs(this.m_mouseDown.Y - this.m_lastMousePos.Y);
			return Math.Max(x, y) <= maxSize;
		}

		/// <summary>
		/// Gets difference between first and second witnessed position.
		/// </summary>
		/// <param name="vectorX">Horizontal pixels difference.</param>
		/// <param name="vectorY">Vertical pixels difference.</param>
		public void GetMoveVectors(ref int vectorX, ref int vectorY)
		{
			vectorX = Math.Abs(this.m_firstMousePos.X - this.m_lastMousePos.X);
			vectorY = Math.Abs(this.m_firstMousePos.Y - this.m_lastMousePos.Y);

			// Each axis below the threshold counts as 0, so small jitter is not reported as
			// movement.
			if (vectorX < this.m_moveTreshold)
				vectorX = 0;
			if (vectorY < this.m_moveTreshold)
				vectorY = 0;
		}

		/// <summary>
		/// Checks if touch move direction was detected.
		/// </summary>
		public GestureDirection HasTouchMove
		{
			get
			{
				// Flags set earlier take precedence over the current distance; TouchMove needs
				// both axis bits.
				if ((this.m_flags & MouseFlags.TouchMove) != 0)
				{
					if ((this.m_flags & MouseFlags.TouchMove) == MouseFlags.TouchMove)
						return GestureDirection.TouchMove;
					else if ((this.m_flags & MouseFlags.HorizontalTouchMove) == MouseFlags.HorizontalTouchMove)
						return GestureDirection.HorizontalTouch;
					else
						return GestureDirection.VerticalTouch;
				}
				int x = Math.Abs(this.m_lastMousePos.X - this.m_firstMousePos.X);
				int y = Math.Abs(this.m_lastMousePos.Y - this.m_firstMousePos.Y);
		
				// Both axes past the threshold gives a free move; the test is a strict
				// greater-than, unlike GetMoveVectors.
				if ((x > this.m_moveTreshold) && (y > this.m_moveTreshold))
					return GestureDirection.TouchMove;
				else if (x > this.m_moveTreshold)
					return GestureDirection.HorizontalTouch;
				else if (y > this.m_moveTreshold)
					return GestureDirection.VerticalTouch;

				return GestureDirection.None;
			}
		}

		/// <summary>
		/// Adds position to the queue.
		/// </summary>
		/// <param name="x">Horizontal pixel position.</param>
		/// <param name="y">Vertical pixel position.</param>
		public void Add(int x, int y)
		{
			// Repeated identical positions are skipped, so each history entry marks a real move
			// with its own time.
			if (m_lastMousePos.X != x || m_lastMousePos.Y != y)
			{
				m_lastMousePos.Set(x, y);
				int index;
				if (historyCount < DEFAULT_CAPACITY)
				{
					index = historyCount;
					historyCount++;
				}
				else
				{
					// When full, the oldest slot is overwritten and the head moves on, making the
					// array a ring buffer.
					index = historyHead;
					historyHead++;
					if (historyHead == DEFAULT_CAPACITY)
					{
						historyHead = 0;
					}
				}
				history[index] = m_lastMousePos;
			}
		}

		/// <summary>
		/// Gets most recently added position.
		/// </summary>
		/// <returns><see cref="TouchInfo"/> instance.</returns>
		public TouchInfo GetRecent()
		{
			// Index 0 is the oldest entry; with an empty history this reads historyHead - 1 and
			// throws.
			return GetAtIndex(historyCount - 1);
		}

		private TouchInfo GetAtIndex(int index)
		{
			int i = historyHead + index;
			if (i >= DEFAULT_CAPACITY)
			{
				i -= DEFAULT_CAPACITY;
			}
			return history[i];
		}
		
		/// <summary>
		/// Calculates normalized speed for specified direction.
		/// </summary>
		/// <param name="xDirection">True if calculates X (horizontal) direction, false for Y (vertical) direction.</param>
		/// <returns>Normalized XY speed.</returns>
		public double CalcSpeed(bool xDirection)
		{
			TouchInfo recent = this.GetRecent();
			double px = 0;
			int count = 0;
			// Walks backward from newest through adjacent pairs, using only samples within 300 ms
			// of the latest.
			for (int i = this.historyCount - 1; i > 0; i--)
			{
				TouchInfo currMove = this.GetAtIndex(i - 1);
				TouchInfo nextMove = this.GetAtIndex(i);
				if (recent.time - currMove.time > 300)
					break;
				double xmove;
				if (xDirection)
				{
                    xmove = nextMove.X - currMove.X;
				}
				else
				{
                    xmove = nextMove.Y - currMove.Y;
                }
				uint time = nextMove.time - currMove.time;
				// Steps under 10 ms count as 10 ms so a burst of events cannot blow up the speed;
				// e.g. 30 px in 2 ms gives 3000 px/s, not 15000.
				if (time < 10)
					time = 10;
				xmove = xmove * 1000.0 / time;
				if (count > 0)
				{
					// A sign change means the finger turned around, so older samples stop
					// counting.
					if (xmove * px < 0)
						break;
					px += xmove;
				}
				else
				{
					px = xmove;
				}
				// At most six pairs are averaged, counting the first.
				if (count++ > 4)
					break;
			}
			if (count > 0)
			{
				// The average is negated so the speed points opposite the finger's travel, the way
				// content should scroll.
				px /= -count;
			}
			if (px == 0)
			{
				if (xDirection)
				{
					px = (this.m_lastMousePos.X - this.m_firstMousePos.X);
				}
				else
				{
					px = (this.m_lastMousePos.Y - this.m_firstMousePos.Y);
                }
				uint time = this.m_firstMousePos.time - this.m_firstMousePos.time;
				px = time > 0 ? (px * 1000.0 / time) : 0;
			}
			return px;
		}

		private static int DefaultMoveTreshold = Constants.DPIScaleX(15);
	}
}
