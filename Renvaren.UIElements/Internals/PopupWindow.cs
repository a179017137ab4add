/*
 * Hosts a child control in a popup that floats above other windows and hides itself when
 * activation, capture or mouse input goes elsewhere. On Windows, Show creates a topmost native
 * tool window, reparents the child into it and subclasses its window procedure. Otherwise Show
 * uses a borderless Form together with a message filter. Bounds, Location and Size keep the
 * rectangle in _Bounds and push changes to whichever window exists, so values set before Show size
 * the window it creates. Deactivation raises Deactivated and then hides the popup.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using Renvaren.Drawing;
using Renvaren.UIElements.Drawing;
using Renvaren.UIElements.Resources;
using Renvaren.UIElements.Themes;


namespace Renvaren.UIElements.Internals
{
    // this class overlaps some controls for tooltips and list popup implementation
	internal class PopupWindow : IDisposable, IMessageFilter
	{
		private IntPtr		_hWnd  = IntPtr.Zero;
		private IntPtr		_hOwnerWnd;

		private bool		_Visible;

		private Rectangle	_Bounds;

		private Control		_ChildCtrl;

		/// <summary>
		/// The GCHandle keeps the subclassing delegate alive, so the function pointer held by the
		/// native window stays callable. _OldWndProc receives every message afterwards.
		/// </summary>
		private GCHandle	_WndProcHandle;
		private IntPtr		_OldWndProc;

		// without user32/coredll (Mono) the popup is this borderless top-level form
		private Form		_Form;
		private Form		_OwnerForm;

		public PopupWindow(Control ctrl, Control ownerCtrl)
		{
			SetChildCtrl(ctrl, ownerCtrl);
		}

		~PopupWindow()
		{
			this.Dispose(false);
		}

		public void Dispose()
		{
			Dispose(true);
		}

		/// <summary>
		/// Child, window, form and handle are released only when disposing is true; the finalizer
		/// path just clears fields. The handle is freed after DestroyWindow, so messages sent
		/// during destruction still reach a live delegate.
		/// </summary>
		protected virtual  void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (_ChildCtrl != null)
					_ChildCtrl.Dispose();
				if (_hWnd != IntPtr.Zero)
					NativeMethods.DestroyWindow(_hWnd);
				if (_Form != null)
					_Form.Dispose();
				if (_WndProcHandle.IsAllocated)
					_WndProcHandle.Free();
			}
			_ChildCtrl = null;
			_hWnd = IntPtr.Zero;
			_Form = null;
		}

		public IntPtr Handle
		{
			get { return _hWnd; }
		}

		public Control ChildCtrl
		{
			get { return _ChildCtrl; }
		}

		/// <summary>
		/// ctrl must not be null, because its BindingContext is set at once. The owner's top-level
		/// handle is kept for WM_ACTIVATE checks, and its form is kept to own the fallback form. A
		/// new child moves into whichever popup window already exists.
		/// </summary>
		public void SetChildCtrl(Control ctrl, Control ownerCtrl)
		{
			if (ctrl == _ChildCtrl)
				return;
			if (_ChildCtrl != null)
				_ChildCtrl.Dispose();
			_ChildCtrl = ctrl;
			_ChildCtrl.BindingContext = new BindingContext();
			Control top = (ownerCtrl != null) ? ownerCtrl.TopLevelControl : null;
			_hOwnerWnd = (top != null) ? top.Handle : IntPtr.Zero;
			_OwnerForm = top as Form;
			if (_hWnd != IntPtr.Zero)
				NativeMethods.SetParent(_ChildCtrl.Handle, _hWnd);
			else if (_Form != null)
				_Form.Controls.Add(_ChildCtrl);
		}

		public Rectangle Bounds
		{
			get { return _Bounds; }
			set
			{
				if (value != _Bounds)
				{
					Rectangle bounds = (Rectangle)value;
					if (_hWnd != IntPtr.Zero)
					{
						// Flags skip the unchanged part. Example: going from (0,0,100,50) to
						// (10,0,100,50) keeps the size, so SWP_NOSIZE applies only the move. If
						// both size and location change, no flag is set.
						NativeMethods.SetWindowPosFlags flags = (NativeMethods.SetWindowPosFlags)
							((_Bounds.Size == bounds.Size) ? NativeMethods.SetWindowPosFlags.SWP_NOSIZE
							: (_Bounds.Location == bounds.Location) ? NativeMethods.SetWindowPosFlags.SWP_NOMOVE
							: 0);
						
						NativeMethods.SetWindowPos(_hWnd, NativeMethods.HWND_TOP, bounds.X, bounds.Y, bounds.Width, bounds.Height, flags);
					}
					else if (_Form != null)
						_Form.Bounds = bounds;
					// The cache is updated even when no window exists yet, so the next Show
					// creates its window with these bounds.
					_Bounds = bounds;
				}
			}
		}

		public Point Location
		{
			get { return _Bounds.Location; }
			set
			{
				if (value != this.Location)
				{
					Point loc = (Point)value;
					if (_hWnd != IntPtr.Zero)
						NativeMethods.SetWindowPos(_hWnd, NativeMethods.HWND_TOP, loc.X, loc.Y, 0, 0, NativeMethods.SetWindowPosFlags.SWP_NOSIZE | NativeMethods.SetWindowPosFlags.SWP_NOZORDER);
					else if (_Form != null)
						_Form.Location = loc;
					_Bounds.X = loc.X;
					_Bounds.Y = loc.Y;
				}
			}
		}

		public Size Size
		{
			get { return _Bounds.Size; }
			set
			{
				if (value != this.Size)
				{
					Size size = (Size)value;
					if (_hWnd != IntPtr.Zero)
						NativeMethods.SetWindowPos(_hWnd, NativeMethods.HWND_TOP, 0, 0, size.Width, size.Height, NativeMethods.SetWindowPosFlags.SWP_NOMOVE | NativeMethods.SetWindowPosFlags.SWP_NOZORDER);
					else if (_Form != null)
						_Form.Size = size;
					_Bounds.Width = size.Width;
					_Bounds.Height = size.Height;
				}
			}
		}

		public bool Visible
		{
			get { return _Visible; }
			set
			{
				if (value != _Visible)
				{
					if (value)
						Show();
					else
						Hide();
				}
			}
		}

        public void Show()
        {
            // Without native Windows calls, the Form path handles showing.
            if (!NativeMethods.IsWindows)
            {
                ShowForm();
                return;
            }
            if (_hWnd == IntPtr.Zero)
            {
                // create overlapping window for control
                NativeMethods.WndStyle wndStyle = NativeMethods.WndStyle.WS_POPUP | NativeMethods.WndStyle.WS_CLIPCHILDREN | NativeMethods.WndStyle.WS_CLIPSIBLINGS;
                NativeMethods.ExtWndStyle hWndStyle = NativeMethods.ExtWndStyle.WS_EX_TOOLWINDOW | NativeMethods.ExtWndStyle.WS_EX_TOPMOST;
                IntPtr hWndParent = IntPtr.Zero;
                // With no parent, the window is top level. The owner handle plays no part here; it
                // is used only in the WM_ACTIVATE check.
                _hWnd = NativeMethods.CreateWindowEx(hWndStyle, "static", string.Empty, wndStyle,
                    _Bounds.X, _Bounds.Y, _Bounds.Width, _Bounds.Height,
                    hWndParent, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero);
                if (_hWnd != IntPtr.Zero)
                {
                    NativeMethods.SetParent(_ChildCtrl.Handle, _hWnd);
                    _ChildCtrl.Show();
                    _Visible = true;
                    // subclass the window
                    WndProcDelegate del = new WndProcDelegate(NativeWndProc);
                    IntPtr func = Marshal.GetFunctionPointerForDelegate(del);
                    _WndProcHandle = GCHandle.Alloc(del, GCHandleType.Normal);
                    _OldWndProc = NativeMethods.SetWindowLong(_hWnd, NativeMethods.GWL.WNDPROC, func);
                    // show the popup
                    NativeMethods.ShowPopup(_hWnd, true);
                }
                else
                {
                    // If creation fails, _hWnd stays zero, so a later Show tries again.
                    _Visible = false;
                }
            }
            else if (!this.Visible)
            {
                _Visible = true;
                if (_ChildCtrl != null)
                    _ChildCtrl.Show();
                if (_hWnd != IntPtr.Zero)
                    NativeMethods.ShowPopup(_hWnd, false);
            }
        }

		/// <summary>
		/// Shows the child in a borderless top-level form, owned by the owner's form so it stays
		/// above it; deactivating the form deactivates the popup, as WM_ACTIVATE does.
		/// </summary>
		private void ShowForm()
		{
			if (_Form == null)
			{
				_Form = new Form();
				_Form.FormBorderStyle = FormBorderStyle.None;
				_Form.ShowInTaskbar = false;
				_Form.StartPosition = FormStartPosition.Manual;
				_Form.Controls.Add(_ChildCtrl);
				// The Visible check stops a second Deactivated when Hide, which clears _Visible
				// first, makes the form lose activation.
				_Form.Deactivate += delegate { if (Visible) Deactivate(); };
			}
			_Form.Bounds = _Bounds;
			_ChildCtrl.Location = Point.Empty;
			_Visible = true;
			_ChildCtrl.Show();
			_Form.Show(_OwnerForm);
			// Hide removes this filter again.
			Application.AddMessageFilter(this);
		}

		/// <summary>
		/// While the form is shown, a mouse press on any other window deactivates the popup, as
		/// the capture change does on Windows; the press itself goes on.
		/// </summary>
		public bool PreFilterMessage(ref Message m)
		{
			// WM_LBUTTONDOWN, WM_RBUTTONDOWN, WM_MBUTTONDOWN, WM_NCLBUTTONDOWN
			if (m.Msg == 0x201 || m.Msg == 0x204 || m.Msg == 0x207 || m.Msg == 0xA1)
			{
				// A press on a window with no managed control, or on one under another top level,
				// counts as outside. Returning false lets the message continue.
				Control target = Control.FromHandle(m.HWnd);
				if (Visible && (target == null || target.TopLevelControl != _Form))
					Deactivate();
			}
			return false;
		}

		public void Hide()
		{
			if (_Visible)
			{
				// _Visible is cleared first, so handlers reached while hiding see the popup as
				// hidden.
				_Visible = false;
				if (_hWnd != IntPtr.Zero)
					NativeMethods.ShowWindow(_hWnd, NativeMethods.ShowWindowFlags.SW_HIDE);
				if (_Form != null)
				{
					Application.RemoveMessageFilter(this);
					_Form.Hide();
				}
				if (_ChildCtrl != null)
					_ChildCtrl.Hide();
			}
		}

		public void Focus()
		{
			// The form path uses managed focus; the native path gives the child's handle focus
			// directly.
			if (_ChildCtrl != null && _Form != null)
				_ChildCtrl.Focus();
			else if (_ChildCtrl != null)
				NativeMethods.SetFocus(_ChildCtrl.Handle);
		}

		public bool Focused
		{
			get
			{
				// Focus counts only on the popup window itself or on the child's own handle;
				// controls nested inside the child are not matched.
				if (!NativeMethods.IsWindows)
					return _Form != null && _Form.ContainsFocus;
				IntPtr hFocus = NativeMethods.GetFocus();
				if (hFocus == _hWnd)
					return true;
				return (_ChildCtrl != null) ? (hFocus == _ChildCtrl.Handle) : false;
			}
		}



		public event EventHandler Deactivated;

		protected virtual void OnDeactivated(EventArgs args)
		{
			if (Deactivated != null)
				Deactivated(this, args);
		}

		/// <summary>
		/// Listeners run before hiding, so they still see the popup visible.
		/// </summary>
		private void Deactivate()
		{
			OnDeactivated(EventArgs.Empty);
			Hide();
		}

		private delegate int WndProcDelegate(IntPtr hWnd, NativeMethods.WM msg, int wParam, int lParam);

		private int NativeWndProc(IntPtr hWnd, NativeMethods.WM msg, int wParam, int lParam)
		{
			switch (msg)
			{
				// A zero low word in wParam means this window is losing activation, and lParam is
				// the window gaining it. The popup stays only when that window is the owner's top
				// level.
				case NativeMethods.WM.WM_ACTIVATE:
					// deactivate window when some other window is activated
					if ((Visible) && (((int)wParam & 0xFFFF) == 0)
						&& ((lParam == 0) || (new IntPtr(lParam) != _hOwnerWnd)))
						Deactivate();
					break;
				// Focus given to the popup is forwarded so keyboard input reaches the child.
				case NativeMethods.WM.WM_SETFOCUS:
					// set focus to child window
					if ((_ChildCtrl != null) && (_ChildCtrl.Handle != IntPtr.Zero))
						NativeMethods.SetFocus(_ChildCtrl.Handle);
					break;
				// lParam is the window taking capture. A capture move to any window but the
				// child's handle hides the popup.
				case NativeMethods.WM.WM_CAPTURECHANGED:
					// deactivate window when capture changes to another window
					if (Visible && (lParam != (int)_ChildCtrl.Handle))
						Deactivate();
					break;
				case NativeMethods.WM.WM_CANCELMODE:
					// deactivate window when cancel mode signalled
					if (Visible)
						Deactivate();
					break;
			}
            // Every message, handled or not, still reaches the original procedure.
            return NativeMethods.CallWindowProc(_OldWndProc, hWnd, msg, wParam, lParam);
		}
	}
}
