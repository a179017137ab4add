/*
 * Bit flags for auto-scroll and touch-scroll state, marked [Flags] so the values combine with
 * bitwise or.
 */
using Renvaren.Controls.OutlookControls;
using System;
using Renvaren.TouchGestures;
using Renvaren.Drawing;
using Renvaren.UIElements.Controls;
using Renvaren.Input;
namespace Renvaren.UIElements.Internals
{
	[Flags]
	internal enum AutoScrollFlags : int
	{
		NONE = 0,  
		THREAD_MOVE = 1,
		THREAD_FINISHING = 2,
		/// <summary>
		/// THREAD_MOVE_MASK is 3, both thread bits. MAIN_MOVE_MASK and THREAD_SCROLL_PAGE share
		/// values with existing members, so testing either one tests those bits.
		/// </summary>
		THREAD_MOVE_MASK = THREAD_FINISHING | THREAD_MOVE,
		MAIN_MOVE_MASK = THREAD_MOVE_MASK,
		THREAD_SCROLL_PAGE = THREAD_MOVE,
		IGNORE_TOUCH_MOVE = 256,
		IS_AT_FINISH = 512,
		HorizontalTouch = 16,
		VerticalTouch = 32,
		/// <summary>
		/// TouchMove is 48, the horizontal and vertical bits together.
		/// </summary>
		TouchMove = HorizontalTouch | VerticalTouch,
		ExternCtrlTestedH = 64,
		ExternCtrlTestedV = 128,
		EnableLoopScroll = 0x10000,
		CanScrollInHorV = 0x20000,
		CanScrollInHandV = 0x40000,
		ScrollStarted = 0x80000,
		IsClosing = 0x100000,
		CanScroll = 0x200000,
		CanSnap = 0x400000,
		/// <summary>
		/// CanSnapToPage is 0xC00000 and includes the CanSnap bit, so setting it sets CanSnap too,
		/// and clearing it clears CanSnap.
		/// </summary>
		CanSnapToPage = 0x800000 | CanSnap,
		MouseEventEnded = 0x1000000,
		MultyMovements = 0x2000000
	}
}
