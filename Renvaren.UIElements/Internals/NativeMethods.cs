/*
 * Declares Win32 constants and a structure, and imports each native function twice, once from
 * coredll.dll and once from user32.dll. It exposes one wrapper per function that chooses the
 * library at call time by testing UnderCE, so callers never pick a DLL themselves. On top of the
 * wrappers sit helpers that read keyboard state, peek key messages from the queue and show popup
 * windows. GWL.WNDPROC, SetWindowLong, CallWindowProc and WndProcDelegate together let a window's
 * procedure be replaced, with messages forwarded to the previous procedure.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Renvaren.UIElements.Internals
{
	internal static class NativeMethods
	{
		#region declarations

		#region enums
		/// <summary>
		/// WNDPROC (-4) is the SetWindowLong index that replaces a window's procedure address. The
		/// previous address is returned, and CallWindowProc needs it to pass messages on.
		/// </summary>
		public enum GWL : int
		{
			WNDPROC = -4,
		}

		/// <summary>
		/// Message codes are the standard Win32 values. PeekKeyMsg filters the queue on the range
		/// WM_KEYDOWN (0x0100) to WM_KEYUP (0x0101).
		/// </summary>
		public enum WM : int
		{
			WM_ACTIVATE = 0x0006,
			WM_NCACTIVATE = 0x0086,
			WM_SETFOCUS = 0x0007,
			WM_KILLFOCUS = 0x0008,
			WM_PAINT = 0x000F,
			WM_CANCELMODE = 0x001F,
			WM_WINDOWPOSCHANGED = 0x0047,
			WM_CAPTURECHANGED = 0x0215,
			WM_KEYDOWN = 0x0100,
			WM_KEYUP = 0x0101,
			WM_CHAR = 0x0102,
		}

		public enum ShowWindowFlags : int
		{
			SW_HIDE = 0,
			SW_SHOWNORMAL = 1,
			SW_SHOW = 5,
			SW_SHOWNA = 8,
		}

		/// <summary>
		/// Flags combine with bitwise OR. ShowPopup uses SWP_NOSIZE | SWP_NOMOVE | SWP_SHOWWINDOW
		/// so that only z-order and visibility change.
		/// </summary>
		[Flags]
		public enum SetWindowPosFlags : uint
		{
			None = 0x0000,
			SWP_NOSIZE = 0x0001,
			SWP_NOMOVE = 0x0002,
			SWP_NOZORDER = 0x0004,
			SWP_NOACTIVATE = 0x0010,
			SWP_FRAMECHANGED = 0x0020,
			SWP_SHOWWINDOW = 0X0040,
			SWP_HIDEWINDOW = 0x0080,
			SWP_NOOWNERZORDER = 0x200,
			SWP_NOSTARTUP = 0x04000000,
			SWP_STARTUP = 0x08000000,
		}

		[Flags]
		public enum ExtWndStyle : uint
		{
			WS_EX_TOPMOST = 0x00000008,
			WS_EX_TOOLWINDOW = 0x00000080,
			WS_EX_ABOVESTARTUP = 0x20000000,
		}

		[Flags]
		public enum WndStyle : uint
		{
			WS_CHILD = 0x40000000,
			WS_VISIBLE = 0x10000000,
			WS_CLIPSIBLINGS = 0x04000000,
			WS_CLIPCHILDREN = 0x02000000,
			WS_BORDER = 0x00800000,
			WS_POPUP = 0x80000000,
		}
		public enum SHFullScreenFlags : int
		{
			HIDETASKBAR = 0x0002,
		}
		#endregion

		// message structure
		public struct MSG
		{
			/// <summary>
			/// Field order mirrors the Win32 MSG structure, with its POINT flattened into ptX and
			/// ptY. PeekMessage fills the struct by reference, so reordering the fields would
			/// misread every message.
			/// </summary>
			public IntPtr hwnd;
			public uint message;
			public IntPtr wParam;
			public IntPtr lParam;
			public uint time;
			public int ptX;
			public int ptY;
		}

		/// <summary>
		/// Signature for a managed window procedure. An instance handed to native code must stay
		/// referenced while the window can call it; otherwise the garbage collector may reclaim it.
		/// </summary>
		public delegate int WndProcDelegate(IntPtr hWnd, WM msg, int wParam, int lParam);

		/// <summary>
		/// These are special insert-after handles for SetWindowPos. HWND_TOP (0) places a window at
		/// the top of the z-order, HWND_TOPMOST (-1) places it above all non-topmost windows, and
		/// HWND_BOTTOM (1) places it at the bottom.
		/// </summary>
		public static readonly IntPtr HWND_DESKTOP = IntPtr.Zero;
		public static readonly IntPtr HWND_TOP = IntPtr.Zero;
		public static readonly IntPtr HWND_TOPMOST = (IntPtr)(-1);
		public static readonly IntPtr HWND_BOTTOM = (IntPtr)1;

		const string DllNameCE = "coredll.dll";
		const string DllNameW32 = "user32.dll";

		#region DllImport

		/// <summary>
		/// Each function is imported under a suffixed managed name, with EntryPoint naming the real
		/// export; the wrappers further down choose between each pair.
		/// </summary>
		[DllImport(DllNameCE, EntryPoint = "GetAsyncKeyState")]
		public static extern ushort GetAsyncKeyStateWCE(int vKey);

		[DllImport(DllNameW32, EntryPoint = "GetAsyncKeyState")]
		public static extern ushort GetAsyncKeyStateW32(int vKey);

		[DllImport(DllNameCE, EntryPoint = "ShowWindow")]
		public static extern int ShowWindowCE(IntPtr hWnd, ShowWindowFlags flags);

		[DllImport(DllNameW32, EntryPoint = "ShowWindow")]
		public static extern int ShowWindowW32(IntPtr hWnd, ShowWindowFlags flags);

		[DllImport(DllNameCE, EntryPoint = "GetFocus")]
		public static extern IntPtr GetFocusCE();

		[DllImport(DllNameW32, EntryPoint = "GetFocus")]
		public static extern IntPtr GetFocusW32();

		[DllImport(DllNameCE, EntryPoint = "SetFocus")]
		public static extern IntPtr SetFocusCE(IntPtr hWnd);

		[DllImport(DllNameW32, EntryPoint = "SetFocus")]
		public static extern IntPtr SetFocusW32(IntPtr hWnd);

		/// <summary>
		/// The Unicode CharSet marshals the class and window names as UTF-16 strings.
		/// </summary>
		[DllImport(DllNameCE, CharSet = System.Runtime.InteropServices.CharSet.Unicode, EntryPoint = "CreateWindowEx")]
		public static extern IntPtr CreateWindowExCE(ExtWndStyle dwExStyle, string lpClassName, string lpWindowName, WndStyle dwStyle, int X, int Y, int nWidth, int nHeight, IntPtr hWndParent, IntPtr hMenu, IntPtr hInstance, IntPtr lpParam);

		[DllImport(DllNameW32, CharSet = System.Runtime.InteropServices.CharSet.Unicode, EntryPoint = "CreateWindowEx")]
		public static extern IntPtr CreateWindowExW32(ExtWndStyle dwExStyle, string lpClassName, string lpWindowName, WndStyle dwStyle, int X, int Y, int nWidth, int nHeight, IntPtr hWndParent, IntPtr hMenu, IntPtr hInstance, IntPtr lpParam);

		[DllImport(DllNameCE, EntryPoint = "DestroyWindow")]
		public static extern int DestroyWindowCE(IntPtr hWnd);

		[DllImport(DllNameW32, EntryPoint = "DestroyWindow")]
		public static extern int DestroyWindowW32(IntPtr hWnd);

		[DllImport(DllNameCE, EntryPoint = "SetParent")]
		public static extern IntPtr SetParentCE(IntPtr hwnd, IntPtr hwndParent);

		[DllImport(DllNameW32, EntryPoint = "SetParent")]
		public static extern IntPtr SetParentW32(IntPtr hwnd, IntPtr hwndParent);

		[DllImport(DllNameCE, EntryPoint = "GetParent")]
		public static extern IntPtr GetParentCE(IntPtr hwnd);

		[DllImport(DllNameW32, EntryPoint = "GetParent")]
		public static extern IntPtr GetParentW32(IntPtr hwnd);

		[DllImport(DllNameCE, EntryPoint = "SetWindowPos")]
		public static extern int SetWindowPosCE(IntPtr hwnd, IntPtr hwndInsertAfter, int x, int y, int dx, int dy, SetWindowPosFlags fuFlags);

		[DllImport(DllNameW32, EntryPoint = "SetWindowPos")]
		public static extern int SetWindowPosW32(IntPtr hwnd, IntPtr hwndInsertAfter, int x, int y, int dx, int dy, SetWindowPosFlags fuFlags);

		[DllImport(DllNameCE, EntryPoint = "SetWindowLong")]
		public static extern IntPtr SetWindowLongCE(IntPtr hWnd, GWL cmd, IntPtr val);

		[DllImport(DllNameW32, EntryPoint = "SetWindowLong")]
		public static extern IntPtr SetWindowLongW32(IntPtr hWnd, GWL cmd, IntPtr val);

		[DllImport(DllNameCE, EntryPoint = "CallWindowProc")]
		public static extern int CallWindowProcCE(IntPtr prevWndFunc, IntPtr hWnd, WM msg, int wParam, int lParam);

		[DllImport(DllNameW32, EntryPoint = "CallWindowProc")]
		public static extern int CallWindowProcW32(IntPtr prevWndFunc, IntPtr hWnd, WM msg, int wParam, int lParam);

		[DllImport(DllNameCE, EntryPoint = "PeekMessage")]
		public static extern int PeekMessageWCE(ref MSG msg, IntPtr hWnd, uint msgMin, uint msgMax, uint removeMsg);

		[DllImport(DllNameW32, EntryPoint = "PeekMessage")]
		public static extern int PeekMessageW32(ref MSG msg, IntPtr hWnd, uint msgMin, uint msgMax, uint removeMsg);

		#endregion

		#endregion


		// this property is used to identify platform specific functions
		public static bool UnderCE
		{
			get
			{
				// Read on every call. Each wrapper below branches on it and sends every platform
				// other than Windows CE to user32.dll.
				return Environment.OSVersion.Platform == PlatformID.WinCE;
			}
		}

		// user32/coredll exist only on Windows; elsewhere (Mono on Linux) the managed replacements run
		public static bool IsWindows
		{
			get
			{
				return Environment.OSVersion.Platform == PlatformID.Win32NT || UnderCE;
			}
		}

		// returns info whether the shift key is pressed
		public static bool ShiftState
		{
			get
			{
				// GetAsyncKeyState sets the high bit 0x8000 while the key is held, so masking with
				// it tests whether Shift is down at this moment.
				return (GetAsyncKeyState(16/*Keys.ShiftKey*/) & 0x8000) != 0;
			}
		}

		/// <summary>
		/// Every wrapper follows this shape: it calls the user32 import unless running under
		/// Windows CE, in which case it calls coredll. The native return value is passed back
		/// unchanged.
		/// </summary>
		public static ushort GetAsyncKeyState(int vKey)
		{
			if (!UnderCE)
				return GetAsyncKeyStateW32(vKey);
			else
				return GetAsyncKeyStateWCE(vKey);
		}

		public static int ShowWindow(IntPtr hWnd, ShowWindowFlags flags)
		{
			if (!UnderCE)
				return ShowWindowW32(hWnd, flags);
			else
				return ShowWindowCE(hWnd, flags);
		}

		public static IntPtr GetFocus()
		{
			if (!UnderCE)
				return GetFocusW32();
			else
				return GetFocusCE();
		}

		public static IntPtr SetFocus(IntPtr hWnd)
		{
			if (!UnderCE)
				return SetFocusW32(hWnd);
			else
				return SetFocusCE(hWnd);
		}

		public static IntPtr CreateWindowEx(ExtWndStyle dwExStyle, string lpClassName, string lpWindowName, WndStyle dwStyle, int X, int Y, int nWidth, int nHeight, IntPtr hWndParent, IntPtr hMenu, IntPtr hInstance, IntPtr lpParam)
		{
			if (!UnderCE)
				return CreateWindowExW32(dwExStyle, lpClassName, lpWindowName, dwStyle, X, Y, nWidth, nHeight, hWndParent, hMenu, hInstance, lpParam);
			else
				return CreateWindowExCE(dwExStyle, lpClassName, lpWindowName, dwStyle, X, Y, nWidth, nHeight, hWndParent, hMenu, hInstance, lpParam);
		}

		public static int DestroyWindow(IntPtr hWnd)
		{
			if (!UnderCE)
				return DestroyWindowW32(hWnd);
			else
				return DestroyWindowCE(hWnd);
		}

		public static IntPtr SetParent(IntPtr hwnd, IntPtr hwndParent)
		{
			if (!UnderCE)
				return SetParentW32(hwnd, hwndParent);
			else
				return SetParentCE(hwnd, hwndParent);
		}

		public static IntPtr GetParent(IntPtr hwnd)
		{
			if (!UnderCE)
				return GetParentW32(hwnd);
			else
				return GetParentCE(hwnd);
		}

		public static int SetWindowPos(IntPtr hwnd, IntPtr hwndInsertAfter, int x, int y, int dx, int dy, SetWindowPosFlags fuFlags)
		{
			if (!UnderCE)
				return SetWindowPosW32(hwnd, hwndInsertAfter, x, y, dx, dy, fuFlags);
			else
				return SetWindowPosCE(hwnd, hwndInsertAfter, x, y, dx, dy, fuFlags);
		}


		/// <summary>
		/// With GWL.WNDPROC this installs a new window procedure and returns the old one, which
		/// must be kept for later CallWindowProc calls.
		/// </summary>
		public static IntPtr SetWindowLong(IntPtr hWnd, GWL cmd, IntPtr val)
		{
			if (!UnderCE)
				return SetWindowLongW32(hWnd, cmd, val);
			else
				return SetWindowLongCE(hWnd, cmd, val);
		}

		public static int CallWindowProc(IntPtr prevWndFunc, IntPtr hWnd, WM msg, int wParam, int lParam)
		{
			if (!UnderCE)
				return CallWindowProcW32(prevWndFunc, hWnd, msg, wParam, lParam);
			else
				return CallWindowProcCE(prevWndFunc, hWnd, msg, wParam, lParam);
		}

		// returns boolean value, whether an available message peeked
		public static int PeekMessage(ref MSG msg, IntPtr hWnd, uint msgMin, uint msgMax, uint removeMsg)
		{
			if (!UnderCE)
				return PeekMessageW32(ref msg, hWnd, msgMin, msgMax, removeMsg);
			else
				return PeekMessageWCE(ref msg, hWnd, msgMin, msgMax, removeMsg);
		}

		// returns key, that was pressed, if available; returns Keys.None if message queue is empty
		public static Keys PeekKeyMsg(IntPtr hWnd)
		{
			MSG msg = new MSG();
			// A removeMsg of 0 (PM_NOREMOVE) leaves the message in the queue, so the key is still
			// delivered normally. For key messages, wParam holds the virtual-key code, which is
			// cast straight to Keys.
			if (PeekMessage(ref msg, hWnd, (int)WM.WM_KEYDOWN, (int)WM.WM_KEYUP, 0) != 0)
				return (Keys)(int)msg.wParam;
			return Keys.None;
		}

		public static Keys CheckKeyState(Keys[] keySet)
		{
			// Keys are tested in array order and the first one held down is returned. An empty
			// array, or no key held, gives Keys.None; for {Left, Right} with both held, Left is
			// returned.
			foreach (Keys key in keySet)
			{
				if ((NativeMethods.GetAsyncKeyState((int)key) & 0x8000) != 0)
					return key;
			}
			return Keys.None;
		}

		public static void ShowPopup(IntPtr hWnd, bool onCreate)
		{
			// On creation, a single SetWindowPos call moves the window to the top of the z-order
			// and shows it without changing its size or position. Later calls only show it with
			// SW_SHOW.
			if (onCreate)
			{
				IntPtr hwndInsertAfter = NativeMethods.HWND_TOP;
				NativeMethods.SetWindowPos(hWnd, hwndInsertAfter, 0, 0, 0, 0, NativeMethods.SetWindowPosFlags.SWP_NOSIZE | NativeMethods.SetWindowPosFlags.SWP_NOMOVE | NativeMethods.SetWindowPosFlags.SWP_SHOWWINDOW);
			}
			else
			{
				NativeMethods.ShowWindow(hWnd, NativeMethods.ShowWindowFlags.SW_SHOW);
			}
		}
	}
}
