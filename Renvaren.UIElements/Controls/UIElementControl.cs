/*
 * Hosts a tree of UI elements, rooted at a UIControl, inside one WinForms control and acts as the
 * bridge between the two. It paints the elements through a shared virtual back buffer, routes
 * mouse input to the pressed or capturing element with touch-scroll drag detection, sends keyboard
 * input to the focused element, and tracks which element holds focus. On Windows it also
 * subclasses the native window procedure so Tab and the direction of incoming focus pick the right
 * child element. Most appearance properties forward to the root element. A layout-suspend counter
 * and a paint-lock counter gate painting, invalidation and scrolling, so raise and lower calls
 * must be matched.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;

using System.Windows.Forms;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Drawing.Imaging;

using Renvaren.Drawing;
using Renvaren.UIElements.Controls.Design;
using Renvaren.UIElements.Themes;
using Renvaren.UIElements.Internals;

namespace Renvaren.UIElements.Controls
{
    /// <summary>
    /// The designer attributes tie the control to its design-time designer and CodeDom serializer.
    /// Docking Ask lets the designer offer docking when the control is dropped on a form.
    /// </summary>
    [Designer(typeof(UIElementControlDesigner), typeof(System.ComponentModel.Design.IDesigner))]
    [DesignerSerializer(typeof(UIElementControlCodeDomSerializer), typeof(CodeDomSerializer))]
    [Docking(DockingBehavior.Ask)]

	public class UIElementControl : System.Windows.Forms.Control
	{
        /// <summary>
        /// Shared by every instance. OnMouseDown starts a gesture, OnMouseMove and OnMouseUp add
        /// points, and HasTouchMove is read to decide whether a press became a drag.
        /// </summary>
        internal static TouchScrollGesture MouseGesture = new TouchScrollGesture(20);
        /// <summary>
        /// Root of the element tree. Most property getters fall back to fixed defaults while it is
        /// null. DisposeInternal clears it before disposing so the root element is not disposed
        /// here.
        /// </summary>
        internal UIControl m_elementCtrl;
        /// <summary>
        /// Bit set read and written only through HasFlags and SetFlags. It starts with
        /// ScrollDCDisabled already set.
        /// </summary>
        private ControlInternalFlags m_privateFlags = ControlInternalFlags.ScrollDCDisabled;
        /// <summary>
        /// Static, so one record is shared by all instances: which control last drew into the
        /// shared back buffer, and the rectangle it drew. A weak reference does not keep a closed
        /// control alive.
        /// </summary>
        private static WeakReference m_lastbackBufferControl = null;
        private static Rectangle m_lastBackBufferUpdate = Rectangle.Empty;

        /// <summary>
        /// Nesting counter. While it is above zero, OnPaint returns early and CanInvalidate and
        /// CanScroll report false.
        /// </summary>
        internal int m_bSuspendLayout;
        /// <summary>
        /// Live event args for the press being tracked. Null means no press, and OnMouseMove,
        /// OnMouseUp and OnLostFocus use that to decide whether to route anything.
        /// </summary>
        internal UIMouseEventArgs m_mouseEvent;

        /// <summary>
        /// Element that took the press. It can change after the element's OnMouseDown handler runs,
        /// and OnMouseMove uses it to look for a scrollable parent.
        /// </summary>
        private UIElement m_mouseDownElement;
        /// <summary>
        /// Timer started on mouse down only while some touch scroller is active. Its tick stops
        /// inertia scrolling, and a move or release before the tick disposes it.
        /// </summary>
        private Timer m_mouseTimer;

        /// <summary>
        /// Weak reference to the element that asked for mouse capture, so a captured element that
        /// is collected is not kept alive.
        /// </summary>
        private WeakReference m_captureElement;
        /// <summary>
        /// Remembered focused element. OnLostFocus restores it after notifying it, so the same
        /// element gets focus back when the control is refocused.
        /// </summary>
        private UIElement m_focusedElement;
        /// <summary>
        /// Mirrors whether the WinForms control has focus. SetFocusedElement and FocusedElement
        /// both depend on it.
        /// </summary>
        private bool m_focused;

        private EventHandler m_gotElementFocus;
        private EventHandler m_lostElementFocus;

        /// <summary>
        /// Raised with the element for mouse drag, click, key down, key press and key up, after the
        /// element itself has handled the input.
        /// </summary>
        internal event UITemplateActionEventHandler ElementActionEvent;
        /// <summary>
        /// Keeps the window-procedure delegate reachable while native code holds only its function
        /// pointer. IsAllocated also tells whether the hook is currently in place.
        /// </summary>
        private System.Runtime.InteropServices.GCHandle _NativeWndProcHandle;
        /// <summary>
        /// Previous window procedure. NativeWndProc forwards messages to it, and
        /// UnhookNativeWndProc restores it.
        /// </summary>
        private IntPtr _OldWndProc;
        /// <summary>
        /// Nesting count behind PaintLocked. Any nonzero value blocks painting, invalidation and
        /// scrolling.
        /// </summary>
        private int m_paintLockCounter;
        private Font m_defaultFont;
        private Brush m_foreBrush;
        /// <summary>
        /// True while Text is being assigned or mirrored, so the Text getter returns base.Text
        /// instead of reading the root element.
        /// </summary>
        private bool m_onSetText;
        /// <summary>
        /// When true, OnMouseDown creates no mouse event, so no element receives that press, its
        /// moves or its release.
        /// </summary>
        private bool m_touchScrollPostpone = false;
        /// <summary>
        /// Re-entrancy guard for OnBindingContextChanged.
        /// </summary>
        private bool m_bBindingContextChanging;

		/// <summary>
		/// ctrl must not be null, because its TextChanged event and DefaultSize are used directly.
		/// The counter is raised around the setup so assigning the root and the initial size run
		/// while layout counts as suspended.
		/// </summary>
		public UIElementControl(UIControl ctrl)
		{
            // Assigned on the base directly because the overridden BackColor setter forwards to
            // the root element, which is still null here.
            base.BackColor = System.Drawing.SystemColors.Window;
            m_bSuspendLayout++;
            UIControl = ctrl;
            // Keeps base.Text equal to the root element's text whenever the root changes it.
            this.UIControl.TextChanged += new EventHandler(this.OnUIControlTextChanged);
            Size = ctrl.DefaultSize;
            m_bSuspendLayout--;
        }

        /// <summary>
        /// Dropping the reference first makes Dispose(bool) skip disposing the root element, so the
        /// root element outlives this control.
        /// </summary>
        internal void DisposeInternal()
        {
            m_elementCtrl = null;
            Dispose();
        }

		protected override void Dispose(bool disposing)
		{
            // prevent the target element from calling ResumeLayout
            m_bSuspendLayout = 1000;

			// Managed cleanup runs only when disposing. The steps below release the hook, the
			// timer, the root element and the cached GDI objects, then clear the shared
			// back-buffer record.
			if (disposing)
			{
                //unhook the window procedure, but only if we still have the hook.
                if (_NativeWndProcHandle.IsAllocated)
                    UnhookNativeWndProc();

                if (m_mouseTimer != null)
                {
                    m_mouseTimer.Dispose();
                    m_mouseTimer = null;
                }

                if (m_elementCtrl != null)
                {
                    m_elementCtrl.Dispose();
                    m_elementCtrl = null;
                }

                if (null != m_foreBrush)
                {
                    m_foreBrush.Dispose();
                    m_foreBrush = null;
                }
                if (m_defaultFont != null)
                {
                    m_defaultFont.Dispose();
                    m_defaultFont = null;
                }

                // If this control is the recorded back-buffer writer, the target is cleared. No
                // control then matches in HasValidBackBuffer until the next GetBackBufferGraphics
                // claims the buffer.
                if (m_lastbackBufferControl != null && m_lastbackBufferControl.IsAlive && m_lastbackBufferControl.Target == this)
                {
                    m_lastbackBufferControl.Target = null;
                }
			}

			base.Dispose( disposing );
		}

        /// <summary>
        /// The hook goes in as soon as a handle exists because Handle is needed by SetWindowLong.
        /// Where NativeMethods.IsWindows is false, ProcessDialogKey and Select do the same work
        /// instead.
        /// </summary>
        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            // Without user32 (Mono) Tab and the focus direction come from WinForms' own key and
            // focus handling: ProcessDialogKey and Select below.
            if (NativeMethods.IsWindows)
                HookNativeWndProc();
        }

        /// <summary>
        /// Runs before base so the previous window procedure is restored while the handle still
        /// exists.
        /// </summary>
        protected override void OnHandleDestroyed(EventArgs e)
        {
            //Only unhook while the hook is still in place.
            //Don't do it twice. Could cause secondary leaks.
            if (_NativeWndProcHandle.IsAllocated)
                UnhookNativeWndProc();
            base.OnHandleDestroyed(e);
        }

        #region Element Properties
        [
        Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
        public virtual UIControl UIControl
        {
            get
            {
                return m_elementCtrl;
            }
            set
            {
                this.m_elementCtrl = value;
                if (this.m_elementCtrl != null)
                {
                    // The flag is set on the root before SetContainer.
                    this.m_elementCtrl.SetFlags(ElementInternalFlags.ClipRoundedBounds, true);
                    this.m_elementCtrl.SetContainer(this, null);

                    if (this.m_elementCtrl.Enabled != this.Enabled)
                        this.m_elementCtrl.Enabled = this.Enabled;

                    if (this.Focused)
                        this.SetFocusedElement(this.m_elementCtrl);
               
                }
            }
        }

        /// <summary>
        /// Reads Thickness.Empty when there is no root. The setter writes straight through to the
        /// root element.
        /// </summary>
        [Category("Layout")]
        public Thickness Padding
        {
            get
            {
                if (m_elementCtrl == null)
                    return Thickness.Empty;
                return m_elementCtrl.Padding;
            }
            set
            {
                this.m_elementCtrl.Padding = value;
            }
        }

        /// <summary>
        /// Designer convention pair. Padding is written into generated code only when it is not
        /// empty, and Reset returns it to empty.
        /// </summary>
        protected virtual bool ShouldSerializePadding()
        {
            return Padding != Thickness.Empty;
        }

        public void ResetPadding()
        {
            Padding = Thickness.Empty;
        }
        #endregion;

        #region Draw methods
        /// <summary>
        /// Left empty so WinForms does no separate background erase. Every pixel, background
        /// included, comes from element drawing in OnPaint.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }


        /// <summary>
        /// Walks up the parent chain and returns the first fully opaque (alpha 255) BackColor, or
        /// White if none is found. Example: a parent at alpha 128 inside an opaque gray panel gives
        /// gray.
        /// </summary>
        internal Color ParentBackColor
        {
            get
            {
                for (Control ctl = Parent; ctl != null; ctl = ctl.Parent)
                {
                    if (ctl.BackColor.A == 255) return ctl.BackColor;
                }
                return Color.White;
            }
        }

        /// <summary>
        /// Draws the whole root element at the origin into whatever graphics the event carries. It
        /// requires m_elementCtrl to be set, and subclasses can override it to draw differently.
        /// </summary>
        protected internal virtual void OnBackBufferPaint(UIPaintEventArgs e)
        {
            m_elementCtrl.DrawElement(e, Point.Empty);
        }

        /// <summary>
        /// True only when this control is the recorded last writer and the recorded rectangle
        /// contains rect. Example: recorded (0,0,100,50) and rect (10,10,20,20) gives true, while
        /// rect (90,0,20,10) gives false.
        /// </summary>
        internal bool HasValidBackBuffer(Rectangle rect)
        {
            return m_lastbackBufferControl != null && m_lastbackBufferControl.IsAlive && m_lastbackBufferControl.Target == this && m_lastBackBufferUpdate.Contains(rect);
        }

        /// <summary>
        /// When this control already owns the buffer, the recorded rectangle is replaced, not
        /// unioned, and only when rect falls outside it. Example: recorded (0,0,100,50) and rect
        /// (90,0,20,10) leave (90,0,20,10) recorded.
        /// </summary>
        internal Graphics GetBackBufferGraphics(VirtualBackBuffer backBuffer, Rectangle rect)
        {
            if (m_lastbackBufferControl != null && m_lastbackBufferControl.IsAlive && m_lastbackBufferControl.Target == this)
            {
                if (!m_lastBackBufferUpdate.Contains(rect))
                    m_lastBackBufferUpdate = rect;
            }
            else
            {
                if (m_lastbackBufferControl == null || !m_lastbackBufferControl.IsAlive)
                    m_lastbackBufferControl = new WeakReference(this, false);
                else
                    m_lastbackBufferControl.Target = this;
                m_lastBackBufferUpdate = rect;
            }
            return backBuffer.GetGraphics(this);
        }

        /// <summary>
        /// Repaints one element's area, converted to container coordinates, into the buffer without
        /// copying it to the screen. It does nothing when no buffer named "BackBuffer" is returned.
        /// </summary>
        internal void UpdateBackBuffer(UIElement element)
        {
            VirtualBackBuffer backBuffer = VirtualBackBufferManager.GetBackBuffer("BackBuffer");
            if (backBuffer != null)
            {
                Rectangle rect = element.ElementToContainer();
                UpdateBackBuffer(backBuffer, ref rect, null);
            }
        }

        /// <summary>
        /// Darkens r by blending black over it at the given alpha.
        /// </summary>
        internal void ApplyAlpha(Graphics gx, Rectangle r, int alpha)
        {
            GraphicsEx.BlendRectangle(gx, r, ColorEx.FromColor(alpha, Color.Black));
        }
        /// <summary>
        /// The IsDrawing and InBackBufferPaint flags stay set for the whole pass, so CanInvalidate
        /// and CanScroll report false while elements draw. The size is captured first to detect a
        /// layout change caused by painting.
        /// </summary>
        internal void UpdateBackBuffer(VirtualBackBuffer backBuffer, ref Rectangle clipRect, Graphics flushOutput)
        {
            Size size = this.Size;
            SetFlags(ControlInternalFlags.IsDrawing | ControlInternalFlags.InBackBufferPaint, true);
            UIPaintEventArgs paintEvent = UIPaintEventArgs.Create(GetBackBufferGraphics(backBuffer, clipRect), flushOutput);
            paintEvent.IntersectClip(clipRect);
            OnBackBufferPaint(paintEvent);

            // Painting changed the control size, so the whole new area is redrawn and clipRect is
            // widened through ref. Example: a control that grows from 100x50 to 120x60 returns
            // (0,0,120,60), and OnPaint then copies that area to the screen.
            if (size != this.Size)
            {
                // re - draw the background because the control size has changed
                clipRect = new Rectangle(0, 0, this.Size.Width, this.Size.Height);
                paintEvent.Dispose();
                paintEvent = UIPaintEventArgs.Create(GetBackBufferGraphics(backBuffer, clipRect), flushOutput);
                paintEvent.IntersectClip(clipRect);
                OnBackBufferPaint(paintEvent);
            }

            paintEvent.Dispose();
            SetFlags(ControlInternalFlags.IsDrawing | ControlInternalFlags.InBackBufferPaint, false);
        }


        /// <summary>
        /// Painting is skipped while it is locked or layout is suspended. Without a shared buffer,
        /// elements draw straight onto the screen graphics with no clip applied here.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            if (PaintLocked || IsLayoutSuspended)
                return;
            VirtualBackBuffer backBuffer = VirtualBackBufferManager.GetBackBuffer("BackBuffer");
            if (backBuffer == null)
            {
                UIPaintEventArgs backBufferEvent = UIPaintEventArgs.Create(e.Graphics, null);
                SetFlags(ControlInternalFlags.IsDrawing | ControlInternalFlags.InBackBufferPaint, true);
                OnBackBufferPaint(backBufferEvent);
                SetFlags(ControlInternalFlags.IsDrawing | ControlInternalFlags.InBackBufferPaint, false);
                backBufferEvent.Dispose();
                return;
            }

            // The clip is passed by ref because UpdateBackBuffer can widen it, and the widened
            // area is what gets copied from the buffer image to the same position on screen.
            Rectangle clipRect = e.ClipRectangle;
            UpdateBackBuffer(backBuffer, ref clipRect, e.Graphics);

            GraphicsEx.DrawImageEx(e.Graphics, backBuffer.GetImage(this),
                clipRect.X, clipRect.Y, clipRect);
        }

        /// <summary>
        /// A null theme is ignored. Layout counts as suspended while the root applies the theme,
        /// and then a single Invalidate repaints the result.
        /// </summary>
        public void SetTheme(UITheme theme)
        {
            if (theme == null)
                return;
            if (m_elementCtrl != null)
            {
                m_bSuspendLayout++;
                m_elementCtrl.OnSetTheme(theme);
                m_bSuspendLayout--;
                Invalidate();
            }
        }

        /// <summary>
        /// The root is rescaled only for a real change, meaning either factor differs from 1.
        /// Painting is locked during the rescale and a single element invalidate follows.
        /// </summary>
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            if (m_elementCtrl != null)
            {
                if (factor.Width != 1 || factor.Height != 1)
                {
                    this.PaintLocked = true;
                    m_elementCtrl.Scale(factor, specified);
                    this.PaintLocked = false;
                    m_elementCtrl.Invalidate();
                }
            }
        }
        /// <summary>
        /// An element with a parent is converted to container coordinates, and an element without
        /// one returns its own Bounds unchanged. ElementContent does the same for the content
        /// rectangle.
        /// </summary>
        public Rectangle ElementBounds(UIElement element)
        {
            if (element.Parent != null)
                return element.ElementToContainer();
            return element.Bounds;
        }
        public Rectangle ElementContent(UIElement element)
        {
            if (element.Parent != null)
                return element.ContentToContainer();
            return element.ContentRectangle;
        }
        /// <summary>
        /// The new size is forwarded only when the root's size differs, so a root that already
        /// matches is not resized again.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (m_elementCtrl != null && m_elementCtrl.Size != this.Size)
            {
                m_elementCtrl.OnContainerResized(this.Size);
            }
        }
        /// <summary>
        /// True only when no drawing pass is running, layout is not suspended and painting is not
        /// locked.
        /// </summary>
        internal bool CanInvalidate
        {
            get
            {
                return (m_privateFlags & ControlInternalFlags.IsDrawing) == 0 && m_bSuspendLayout <= 0 && m_paintLockCounter == 0;
            }
        }
        #endregion

        #region Layout
        [
        Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
        public bool IsLayoutSuspended { get { return m_bSuspendLayout > 0; } }
        /// <summary>
        /// Temporarily suspends the layout logic for the control.
        /// </summary>
        public void SuspendElementLayout()
        {
            // Call control's SuspendLayout on the first call so input methods can function properly and to avoid paint
            if (m_bSuspendLayout == 0)
                base.SuspendLayout();
            m_bSuspendLayout++;
        }

        /// <summary>
        /// Resumes usual layout logic for the control
        /// </summary>
        public void ResumeElementLayout(bool performLayout)
        {
            // The decrement stops at zero, so extra resumes are harmless. Base layout resumes and
            // the root updates its layout only when the count reaches zero. Example: two suspends
            // and one resume leave the count at 1 and do nothing.
            if (m_bSuspendLayout > 0)
                m_bSuspendLayout--;
            if (m_bSuspendLayout == 0)
            {
                base.ResumeLayout(performLayout);
                m_elementCtrl.UpdateLayout();
            }
        }
        /// <summary>
        /// Temporarily suspends the layout logic for the control.
        /// </summary>
        public void SuspendLayout()
        {
            SuspendElementLayout();
        }

        /// <summary>
        /// Resumes usual layout logic for the control
        /// </summary>
        public void ResumeLayout()
        {
            ResumeElementLayout(false);
        }

        public void ResumeLayout(bool performLayout)
        {
            ResumeElementLayout(performLayout);
        }

        #endregion

		#region Mouse Events 
		/// <summary>
		/// Each press starts clean: state from the previous press is dropped and gesture tracking
		/// restarts at the press point. TouchMoveTested is set here and cleared only if an element
		/// accepts the press, so drag detection runs only for delivered presses.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			//Create UIMouseEventArgs
            m_mouseEvent = null;
            m_mouseDownElement = null;

            MouseGesture.MouseDown(e.X, e.Y);
			
            SetFlags(ControlInternalFlags.MouseIsDown, true);
            SetFlags(ControlInternalFlags.TouchMoveTested, true);

            if (!m_touchScrollPostpone && Enabled)
            {
			    // The target is the capturing element if one is alive, otherwise the root. The
			    // event args record which element was hit, and a press that hits no element is
			    // dropped.
			    m_mouseEvent = new UIMouseEventArgs(MouseTarget, e);
                m_mouseDownElement = m_mouseEvent.m_element;
                
                if (m_mouseDownElement == null)
                {
                    m_mouseEvent = null;
                }
                else
                {

                    if (m_mouseEvent != null)
                    {
                        //Call event MouseDown
                        m_mouseEvent.m_element.OnMouseDown(m_mouseEvent);

                        // The element's handler can clear m_mouseEvent (OnLostFocus does this), so
                        // the field is checked again before reading the element it now points to.
                        if (m_mouseEvent != null)
                            m_mouseDownElement = m_mouseEvent.m_element;
                        SetFlags(ControlInternalFlags.TouchMoveTested, false);
                    }
                }
            }
            
            base.OnMouseDown(e);

            // While a scroller is active, a 50 ms timer is armed; if the finger stays still that
            // long, OnMouseDownTimer halts the inertia scroll. With no active scroller, any
            // leftover timer is disposed.
            if (!TouchScrollHelper.NoActiveScrollers)
            {
                if (m_mouseTimer == null)
                    m_mouseTimer = new Timer();

                m_mouseTimer.Tick += new EventHandler(OnMouseDownTimer);
                m_mouseTimer.Interval = 50;
                m_mouseTimer.Enabled = true;
            }
            else if (m_mouseTimer != null)
            {
                m_mouseTimer.Dispose();
                m_mouseTimer = null;
            }
        }

		/// <summary>
		/// Walks up from parent and returns the first scroll view that accepts the gesture, passing
		/// over scroll views that reject it. Reaching a UIBaseForm stops the search with null, even
		/// when that form is itself a scroll view.
		/// </summary>
		internal static UIScrollView GetScrollableParent(UIElement parent, GestureDirection gesture)
        {
            UIElement parentElement = parent;
            for (; parentElement != null; parentElement = parentElement.Parent)
            {
                if (parentElement is UIScrollView)
                {
                    if (parentElement is UIBaseForm)
                        return null;
                    if (((UIScrollView)parentElement).GestureEnabled(gesture))
                    {
                        return (UIScrollView)parentElement;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Any movement before the 50 ms tick disposes the timer, so moving never stops inertia by
        /// way of the timer.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (m_mouseTimer != null)
            {
                m_mouseTimer.Dispose();
                m_mouseTimer = null;
            }
            if (m_mouseEvent != null)
            {
                MouseGesture.Add(e.X, e.Y);

                m_mouseEvent.Set(e);

                // Drag detection runs at most once per press, because TouchMoveTested is set again
                // as soon as a gesture direction appears.
                if (!HasFlags(ControlInternalFlags.TouchMoveTested))
                {
                    GestureDirection scrollParent = MouseGesture.HasTouchMove;
                    if (scrollParent != GestureDirection.None)
                    {
                        UIScrollView scrollView = null;
                        SetFlags(ControlInternalFlags.TouchMoveTested, true);

                        if (ElementActionEvent != null)
                            ElementActionEvent(m_mouseDownElement, new UITemplateActionEventArgs(ElementAction.MouseDrag, m_mouseEvent));

                        // When a scroll view accepts the gesture, it becomes the event's element,
                        // unless it is already the pressed element, and it is told the gesture
                        // began. The click is cancelled either way, so the release does not click.
                        if ((scrollView = GetScrollableParent(m_mouseDownElement, scrollParent)) != null)
                        {
                            if (scrollView != m_mouseDownElement)
                                m_mouseEvent.SetNewActiveElement(scrollView);
                            m_mouseEvent.m_element.OnMouseGestureStarted(m_mouseEvent, scrollParent);
                        }
                        m_mouseEvent.ClickCanceled = true;
                    }
                }

                //Call event MouseMove
                m_mouseEvent.m_element.OnMouseMove(m_mouseEvent);
            }

            base.OnMouseMove(e);
        }

        /// <summary>
        /// The timer is disposed first, so this runs once per press. It stops the running automatic
        /// scroll of the nearest scroll view that accepts TouchMove above the pressed element.
        /// </summary>
        private void OnMouseDownTimer(object sender, EventArgs e)
        {
            if (m_mouseTimer != null)
            {
                m_mouseTimer.Dispose();
                m_mouseTimer = null;
            }
            //stop ingnertia scroll
            if (m_mouseEvent != null && m_mouseEvent.m_element != null)
            {
                UIScrollView scrollView = GetScrollableParent(m_mouseEvent.m_element, GestureDirection.TouchMove);
                if (scrollView != null && scrollView.m_autoScrolling != null)
                    scrollView.m_autoScrolling.StopCurrentScroll();
            }

        }

        /// <summary>
        /// Unlike GetScrollableParent, this visits every ancestor and closes every running
        /// autoscroller. It returns true only when none was found, meaning the tap may count as a
        /// click; false means the tap only stopped scrolling.
        /// </summary>
        internal bool StopScroll(UIElement element)
        {
            bool res = true;
            for (; element != null; element = element.Parent)
            {
                if (element is UIScrollView)
                {
                    TouchScrollHelper autoScrolling = ((UIScrollView)element).m_autoScrolling;
                    if (autoScrolling != null)
                    {
                        autoScrolling.Close(false);
                        res = false;
                    }
                }
            }
            return res;
        }

        /// <summary>
        /// The field is cleared before any handler runs, so code re-entered from a handler sees no
        /// press in progress. A release the element cancelled gets no focus change, click or
        /// MouseUp.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            UIElement ctrl = null;
            if (m_mouseTimer != null)
            {
                m_mouseTimer.Dispose();
                m_mouseTimer = null;
            }
            if (m_mouseEvent != null)
            {
                UIMouseEventArgs mouseEvent = m_mouseEvent;
                MouseGesture.Add(e.X, e.Y);

                m_mouseEvent = null;
                mouseEvent.Set(e);

                if (!mouseEvent.UpEventCanceled)
                {
                    ctrl = mouseEvent.m_element;
                    if (ctrl != null)
                    {
                        // Focusing
                        if (ctrl.IsFocusable)
                            SetFocusedElement(ctrl);

                        //Firing click event
                        if (!mouseEvent.ClickCanceled && mouseEvent.MouseInElement(ctrl))
                        {
                            // For a tap without movement, a click happens only if no scroll was
                            // running. With movement detected, this step passes and the cancel
                            // flag set in OnMouseMove decides.
                            bool clicked = MouseGesture.HasTouchMove == GestureDirection.None ? StopScroll(ctrl) : true;
                            if (clicked)
                            {
                                clicked = false;
                                // A focusable element clicks only if focus really moved to it,
                                // since OnGettingFocus can refuse. A non-focusable one clicks only
                                // if the currently focused UIControl, if any, passes DoValidation.
                                if (ctrl.IsFocusable)
                                {
                                    if (m_focusedElement == ctrl)
                                        clicked = true;
                                }
                                else
                                {
                                    UIControl focused = m_focusedElement as UIControl;
                                    if (focused == null || focused.DoValidation())
                                        clicked = true;
                                }
                            }
                            if (clicked)
                            {
                                ctrl.OnClick(mouseEvent);
                                if (ElementActionEvent != null)
                                    ElementActionEvent(ctrl, new UITemplateActionEventArgs(ElementAction.Click, mouseEvent));
                            }
                        }

                        //Call event MouseUp
                        ctrl.OnMouseUp(mouseEvent);
                    }
                }

            }
            base.OnMouseUp(e);
            // Cleared after base so MouseUp subscribers still see the button as down.
            SetFlags(ControlInternalFlags.MouseIsDown, false);
        }
        #endregion

        #region Mouse Capture
        /// <summary>
        /// Does nothing when the element already holds capture. HasCapture records whether the
        /// WinForms control had Capture before this call, so ReleaseCapture turns Capture off only
        /// when this method turned it on.
        /// </summary>
        internal void SetCapture(UIElement element)
        {
            UIElement oldCapture = MouseCapture;
            if (element != oldCapture)
            {
                m_captureElement = new WeakReference(element);
                SetFlags(ControlInternalFlags.HasCapture, this.Capture);

                // The pending press is pointed at the new MouseTarget, so later moves and the
                // release go to the capturing element.
                if (m_mouseEvent != null)
                    m_mouseEvent.Set(MouseTarget, false);

                if (!HasFlags(ControlInternalFlags.HasCapture))
                    this.Capture = true;
            }
        }

        /// <summary>
        /// Only the element that currently holds capture can release it. MouseCapture returns null
        /// once the control has lost Capture, so a stale element cannot release.
        /// </summary>
        internal void ReleaseCapture(UIElement element)
        {
            UIElement oldCapture = MouseCapture;
            if (element == oldCapture)
            {
                m_captureElement = null;
                if (!HasFlags(ControlInternalFlags.HasCapture))
                    this.Capture = false;
            }
        }
        #endregion

        #region Scroll
        /// <summary>
        /// False when this control or any ancestor has Visible off.
        /// </summary>
        private bool ContainerIsVisible
        {
            get
            {
                for (Control r = this; r != null; r = r.Parent)
                {
                    if (!r.Visible)
                        return false;
                }
                return true;
            }
        }
        /// <summary>
        /// Scrolling is refused during a drawing pass, while painting is locked or layout is
        /// suspended, and while the control or an ancestor is hidden.
        /// </summary>
        internal bool CanScroll
        {
            get
            {
                if ((m_privateFlags & (ControlInternalFlags.IsDrawing | ControlInternalFlags.InBackBufferPaint)) != 0)
                    return false;

                if (m_paintLockCounter != 0 || m_bSuspendLayout != 0)
                    return false;

                if (!ContainerIsVisible)
                    return false;

                return true;
            }
        }
        #endregion

        #region Properties
        /// <summary>
        /// Unlike MouseCapture, this does not check the control's Capture state; a live captured
        /// element wins even after the OS capture is gone.
        /// </summary>
        internal UIElement MouseTarget
        {
            get
            {
                if (m_captureElement != null && m_captureElement.IsAlive)
                    return (UIElement)m_captureElement.Target;
                else
                    return m_elementCtrl;
            }
        }

        /// <summary>
        /// This getter has a side effect: it forgets the captured element once that element is
        /// collected or the control no longer has Capture.
        /// </summary>
        internal UIElement MouseCapture
        {
            get
            {
                if (m_captureElement != null)
                {
                    if (m_captureElement.IsAlive && this.Capture)
                        return (UIElement)m_captureElement.Target;
                    else
                        m_captureElement = null;
                }
                return null;
            }
        }
        #endregion

        #region Keyboard Events
        /// <summary>
        /// Base handlers run first, so a KeyDown subscriber can set Handled and keep the key from
        /// the focused element. The KeyDown flag is cleared in OnKeyUp.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            SetFlags(ControlInternalFlags.KeyDown, true);
            base.OnKeyDown(e);
            if (!e.Handled)
            {
                if (m_focusedElement != null)
                {
                    // Process key down to the focused element.
                    m_focusedElement.ProcessKeyDown(e);

                    if (ElementActionEvent != null)
                        ElementActionEvent(m_focusedElement, new UITemplateActionEventArgs(ElementAction.KeyDown, e));
                }
            }
        }


        /// <summary>
        /// Same order as OnKeyDown: subscribers first, then the focused element, then
        /// ElementActionEvent.
        /// </summary>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (!e.Handled)
            {
                if (m_focusedElement != null)
                {
                    // Process key press to the focused element.
                    m_focusedElement.ProcessKeyPress(e);
                    if (ElementActionEvent != null)
                        ElementActionEvent(m_focusedElement, new UITemplateActionEventArgs(ElementAction.KeyPress, e));
                }
            }
        }


        /// <summary>
        /// KeyDown is cleared even when the key was handled, so the flag does not stay set.
        /// </summary>
        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);
            if (!e.Handled)
            {
                if (m_focusedElement != null)
                {
                    // Process key up to the focused element.
                    m_focusedElement.ProcessKeyUp(e);
                    if (ElementActionEvent != null)
                        ElementActionEvent(m_focusedElement, new UITemplateActionEventArgs(ElementAction.KeyUp, e));
                }
            }
            SetFlags(ControlInternalFlags.KeyDown, false);
        }
        #endregion

        #region Focus
        /// <summary>
        /// Keeps the root's Enabled equal to the control's.
        /// </summary>
        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            if (m_elementCtrl != null)
                m_elementCtrl.Enabled = this.Enabled;
        }

        /// <summary>
        /// m_focused is set first, so focus calls made while elements are notified see the control
        /// as focused and do not call Focus again.
        /// </summary>
        protected override void OnGotFocus(EventArgs e)
        {
            m_focused = true;
            if (m_focusedElement != null)
            {
                CancelEventArgs ce = new CancelEventArgs();
                m_focusedElement.OnGettingFocus(ce);
                // The remembered element keeps focus only if it accepts again and is enabled and
                // visible; otherwise it is forgotten. A panel root then selects its next control
                // from the start, and a focusable non-panel root takes focus itself.
                if (!ce.Cancel && m_focusedElement.IsEnabledVisible)
                {
                    m_focusedElement.OnGotFocus();
                    if (m_gotElementFocus != null)
                        m_gotElementFocus(m_focusedElement, EventArgs.Empty);
                    base.OnGotFocus(e);
                    return;
                }
                m_focusedElement = null;
            }
            if (m_elementCtrl != null)
            {
                if (m_elementCtrl is UIPanel)
                    m_elementCtrl.SelectNextControl(null, true, true, true, false, false);
                else if (m_elementCtrl.IsFocusable)
                    m_elementCtrl.Focus();
            }
            base.OnGotFocus(e);
        }

        /// <summary>
        /// A pending press is finished with MouseUp so its element is not left in the pressed
        /// state.
        /// </summary>
        protected override void OnLostFocus(EventArgs e)
        {
            //deactivate mouse
            if (m_mouseEvent != null)
            {
                m_mouseEvent.m_element.OnMouseUp(m_mouseEvent);
                SetFlags(ControlInternalFlags.MouseIsDown, false);
                m_mouseEvent = null;
            }
            // Clearing through SetFocusedElement fires the element's lost-focus notifications, and
            // the element is then remembered for the next OnGotFocus. m_focused goes false only
            // afterwards; otherwise SetFocusedElement would call Focus and pull focus back.
            UIElement old = m_focusedElement;
            SetFocusedElement(null);
            m_focusedElement = old;
            m_focused = false;

            base.OnLostFocus(e);
        }

        /// <summary>
        /// Returns null whenever the control lacks focus, even though an element is still
        /// remembered.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public UIElement FocusedElement
        {
            get
            {
                if (!m_focused)
                    return null;
                return m_focusedElement;
            }
        }

        /// <summary>
        /// Ensure that an element is completely visible in scrollable parent.
        /// </summary>
        /// <param name="element">Element to be visible</param>
        public virtual void EnsureVisible(UIElement element)
        {
            // Works only when the root is a panel and the element is not the root itself.
            if (element != null && m_elementCtrl != null && m_elementCtrl != element && m_elementCtrl is UIPanel)
                ((UIPanel)m_elementCtrl).EnsureVisible(element);
        }

        /// <summary>
        /// Ensure that the focused element is completely visible in scrollable parent.
        /// </summary>
        public virtual void EnsureVisibleFocusedElement()
        {
            EnsureVisible(m_focusedElement);
        }

        internal void ElementAdded(UIElement e)
        {

        }

        /// <summary>
        /// If the removed element had focus, focus moves to the next control in its former parent;
        /// if that parent is already disposed, focus is simply forgotten.
        /// </summary>
        internal void ElementRemoved(UIPanel parent, UIElement e)
        {
            if (parent != null && m_focusedElement == e)
            {
                if (!parent.IsDisposed)
                    parent.SelectNextControl(null, true, true, true, false, true);
                else
                    m_focusedElement = null;
            }
        }
        /// <summary>
        /// Clears focus only when element is the one that holds it, so stale calls do nothing.
        /// </summary>
        internal void ResetFocus(UIElement element)
        {
            if (m_focusedElement == element)
            {
                SetFocusedElement(null);
            }
        }


        /// <summary>
        /// Synchronized accessors lock the instance while combining or removing handlers.
        /// </summary>
        public event EventHandler GotElementFocus
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.m_gotElementFocus = (EventHandler)Delegate.Combine(this.m_gotElementFocus, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.m_gotElementFocus = (EventHandler)Delegate.Remove(this.m_gotElementFocus, value);
            }
        }
        public event EventHandler LostElementFocus
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.m_lostElementFocus = (EventHandler)Delegate.Combine(this.m_lostElementFocus, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.m_lostElementFocus = (EventHandler)Delegate.Remove(this.m_lostElementFocus, value);
            }
        }


        /// <summary>
        /// Asking for the current element only makes sure the control has focus. Hidden, disabled
        /// or non-focusable elements are refused, and so is any element whose OnGettingFocus
        /// cancels.
        /// </summary>
        internal void SetFocusedElement(UIElement element)
        {
            if (m_focusedElement == element)
            {
                if (!m_focused)
                    Focus();
                return;
            }

            if (element != null)
            {
                // reject unfocusable elements & hidden/disabled elements
                if (!element.IsEnabledVisible || !element.IsFocusable)
                    return;
            }

            if (element != null)
            {
                CancelEventArgs ce = new CancelEventArgs();
                element.OnGettingFocus(ce);
                if (ce.Cancel)
                    return;
            }

            // The field is switched before the old element is notified, so its handlers already
            // see the new focused element.
            UIElement tmp = m_focusedElement;
            m_focusedElement = element;
            if (tmp != null)
            {
                tmp.OnLostFocus();
                if (m_lostElementFocus != null)
                    m_lostElementFocus(tmp, EventArgs.Empty);
            }
            // While the control has focus, the new element is notified at once. Otherwise Focus is
            // called, and OnGotFocus will notify the element.
            if (m_focused)
            {
                if (m_focusedElement != null)
                {
                    m_focusedElement.OnGotFocus();
                    if (m_gotElementFocus != null)
                        m_gotElementFocus(m_focusedElement, EventArgs.Empty);
                }
            }else
                Focus();
            
        }


        #endregion

        #region Native Window

        /// <summary>
        /// Only the function pointer goes to native code, so the GCHandle stored in the field is
        /// what keeps the delegate alive. It is pinned when NativeMethods.UnderCE is true and
        /// normal otherwise.
        /// </summary>
        private void HookNativeWndProc()
        {
            //keep a hard reference to the callback or it gets garbage collected
            NativeMethods.WndProcDelegate callbackhandle = new NativeMethods.WndProcDelegate(NativeWndProc);
            //convert delegate to function pointer for unmanaged call
            IntPtr pointer = System.Runtime.InteropServices.Marshal.GetFunctionPointerForDelegate(callbackhandle);
            _NativeWndProcHandle = System.Runtime.InteropServices.GCHandle.Alloc(callbackhandle, (NativeMethods.UnderCE) ? System.Runtime.InteropServices.GCHandleType.Pinned : System.Runtime.InteropServices.GCHandleType.Normal);
            _OldWndProc = NativeMethods.SetWindowLong(Handle, NativeMethods.GWL.WNDPROC, pointer);
        }

        /// <summary>
        /// The old procedure is put back only while a handle exists. Freeing the handle makes
        /// IsAllocated false, which the callers check so a second unhook does not happen.
        /// </summary>
        private void UnhookNativeWndProc()
        {
            if (Handle != IntPtr.Zero)
                NativeMethods.SetWindowLong(Handle, NativeMethods.GWL.WNDPROC, _OldWndProc);
            _NativeWndProcHandle.Free();
        }

        /// <summary>
        /// Where the window procedure is not hooked, Tab moves between the child elements here, as
        /// NativeWndProc does on WM_KEYDOWN.
        /// </summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            // Masking out Shift lets Tab and Shift+Tab both match, and Shift selects backward.
            // Returning true stops WinForms from moving focus to the next control; when
            // SelectNextControl returns false, base handling runs.
            if (!NativeMethods.IsWindows && (keyData & ~Keys.Shift) == Keys.Tab && m_focusedElement != null && m_focusedElement.Parent != null)
                if (m_focusedElement.Parent.SelectNextControl(m_focusedElement, (keyData & Keys.Shift) == 0, true, true, true, false))
                    return true;
            return base.ProcessDialogKey(keyData);
        }

        /// <summary>
        /// Where the window procedure is not hooked, focus that arrives by Tab starts at the first
        /// (Shift: last) element, as NativeWndProc does on WM_SETFOCUS. Mono always passes forward,
        /// so the Shift key is read too. Mono also selects the control on every click; while it
        /// has focus already, the clicked element takes focus in OnMouseUp (SetFocusedElement).
        /// </summary>
        protected override void Select(bool directed, bool forward)
        {
            // The element chosen here is the one OnGotFocus, which runs as base.Select focuses the
            // control, tries to keep.
            if (directed && !m_focused && !NativeMethods.IsWindows && m_elementCtrl is UIPanel)
                m_focusedElement = ((UIPanel)m_elementCtrl).Children.GetNextByTabIndex(null, forward && (ModifierKeys & Keys.Shift) == 0, true, true);
            base.Select(directed, forward);
        }

        /// <summary>
        /// A Tab that moves focus between elements is consumed by returning 0 without calling the
        /// previous procedure. Every other message, WM_SETFOCUS included, goes on to the previous
        /// procedure.
        /// </summary>
        private int NativeWndProc(IntPtr hWnd, NativeMethods.WM msg, int wParam, int lParam)
        {
            switch (msg)
            {
                case NativeMethods.WM.WM_KEYDOWN:
                    if (wParam == (int)Keys.Tab && m_focusedElement != null && m_focusedElement.Parent != null)
                        if (m_focusedElement.Parent.SelectNextControl(m_focusedElement, !NativeMethods.ShiftState, true, true, true, false))
                            return 0;
                    break;

                case NativeMethods.WM.WM_SETFOCUS:
                    {
                        //SetFocus event does not tell what key was pressed so we need to peek for any messages
                        if (m_elementCtrl is UIPanel)
                        {
                            bool? forward = null;
                            Keys key = NativeMethods.PeekKeyMsg(Handle);
                            // When the peeked key lies above F12 and up to F24, it is replaced by
                            // the current state of the arrow and Tab keys.
                            if (key > Keys.F12 && key <= Keys.F24)
                                key = NativeMethods.CheckKeyState(new Keys[] { Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Tab });
                            switch (key)
                            {
                                case System.Windows.Forms.Keys.Down:
                                case System.Windows.Forms.Keys.Right:
                                    forward = true;
                                    break;
                                case System.Windows.Forms.Keys.Up:
                                case System.Windows.Forms.Keys.Left:
                                    forward = false;
                                    break;
                                case System.Windows.Forms.Keys.Tab:
                                    forward = !NativeMethods.ShiftState;
                                    break;
                            }
                            // Down or Right picks the first element, Up or Left the last, and Tab
                            // chooses by Shift. Any other key leaves the remembered element
                            // unchanged. WinForms handling of WM_SETFOCUS through the previous
                            // procedure then runs OnGotFocus with this choice.
                            if (forward.HasValue)
                                m_focusedElement = ((UIPanel)m_elementCtrl).Children.GetNextByTabIndex(null, forward.Value, true, true);
                        }
                        break;
                    }
            }
            return NativeMethods.CallWindowProc(_OldWndProc, hWnd, msg, wParam, lParam);
        }

        #endregion

        #region Nested types used for UIElementControl properties
        /// <summary>
        /// Each true adds one lock and each false removes one, so locks nest and every true needs a
        /// matching false. ScaleControl and the Font setter wrap their work this way.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool PaintLocked
        {
            set
            {
                if (value)
                    m_paintLockCounter++;
                else
                    m_paintLockCounter--;
            }
            get
            {
                return m_paintLockCounter != 0;
            }
        }

        /// <summary>
        /// Read-only passthrough that is null without a root. The ShouldSerialize and Reset pairs
        /// below keep brushes and texts out of designer code while they are empty.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public UIBrush NormalBackground
        {
            get
            {
                if (m_elementCtrl == null)
                    return null;
                else
                    return m_elementCtrl.NormalBackground;
            }
        }

        protected virtual bool ShouldSerializeNormalBackground()
        {
            return NormalBackground != null && !NormalBackground.IsEmpty;
        }

        public virtual void ResetNormalBackground()
        {
            if (m_elementCtrl != null)
                m_elementCtrl.ResetNormalBackground();
        }

        /// <summary>
        /// Content serialization makes the designer write the brush's own properties rather than
        /// replacing the object.
        /// </summary>
        [Category("Appearance - Focused/Disabled/Pressed")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UIBrush DisabledBackground
        {
            get
            {
                if (m_elementCtrl == null)
                    return null;
                else
                    return m_elementCtrl.DisabledBackground;
            }
        }

        protected virtual bool ShouldSerializeDisabledBackground()
        {
            return DisabledBackground != null && !DisabledBackground.IsEmpty;
        }

        public virtual void ResetDisabledBackground()
        {
            if (m_elementCtrl != null)
                m_elementCtrl.ResetDisabledBackground();
        }

        [Category("Appearance - Focused/Disabled/Pressed")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UIBrush FocusedBackground
        {
            get
            {
                if (m_elementCtrl == null)
                    return null;
                else
                    return m_elementCtrl.FocusedBackground;
            }
        }

        protected virtual bool ShouldSerializeFocusedBackground()
        {
            return FocusedBackground != null && !FocusedBackground.IsEmpty;
        }

        public virtual void ResetFocusedBackground()
        {
            if (m_elementCtrl != null)
                m_elementCtrl.ResetFocusedBackground();
        }


        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Category("Appearance - Focused/Disabled/Pressed")]
        public UIText DisabledText
        {
            get
            {
                if (m_elementCtrl == null)
                    return null;
                else
                    return m_elementCtrl.DisabledText;
            }
        }

        protected virtual bool ShouldSerializeDisabledText()
        {
            return DisabledText != null && !DisabledText.IsEmpty;
        }

        public virtual void ResetDisabledText()
        {
            if (m_elementCtrl != null) 
                m_elementCtrl.ResetDisabledText();
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Category("Appearance - Focused/Disabled/Pressed")]
        public UIText FocusedText
        {
            get
            {
                if (m_elementCtrl == null)
                    return null;
                else
                    return m_elementCtrl.FocusedText;
            }
        }

        protected virtual bool ShouldSerializeFocusedText()
        {
            return FocusedText != null && !FocusedText.IsEmpty;
        }

        public virtual void ResetFocusedText()
        {
            if (m_elementCtrl != null) 
                m_elementCtrl.ResetFocusedText();
        }
        
        #region Appearance properties
        
        /// <summary>
        /// Without a root, the getter reports SystemColors.Window and the setter is ignored, which
        /// is why the constructor writes base.BackColor directly.
        /// </summary>
        public override Color BackColor
        {
            get
            {
                if (m_elementCtrl == null)
                    return System.Drawing.SystemColors.Window;
                else
                    return m_elementCtrl.BackColor;
            }

            set
            {
                if (m_elementCtrl != null)
                    m_elementCtrl.BackColor = value;
            }
        }

        [Category("Appearance")]
        public GradientColor BackgroundGradient
        {
            get
            {
                if (m_elementCtrl == null)
                    return null;
                else
                    return m_elementCtrl.BackgroundGradient;
            }
            set 
            {
                if (m_elementCtrl != null)
                    m_elementCtrl.BackgroundGradient = value;
            }
        }

        /// <summary>
        /// A gradient is written to designer code only when it can actually draw.
        /// </summary>
        protected virtual bool ShouldSerializeBackgroundGradient()
        {
            return BackgroundGradient != null && BackgroundGradient.CanDraw;
        }

        public virtual void ResetBackgroundGradient()
        {
            BackgroundGradient = null;
        }
          
        [Category("Appearance")]
        public override System.Drawing.Image BackgroundImage
        {
            get
            {
                if (m_elementCtrl == null)
                    return null;
                else
                    return m_elementCtrl.BackgroundImage;
            }
            set 
            {
                if (m_elementCtrl != null)
                    m_elementCtrl.BackgroundImage = value;
            }
        }

        protected virtual bool ShouldSerializeBackgroundImage()
        {
            return BackgroundImage != null;
        }

        public virtual void ResetBackgroundImage()
        {
            BackgroundImage = null;
        }

        /// <summary>
        /// Tile is both the fallback without a root and the value that ShouldSerialize and Reset
        /// treat as default, so the two stay consistent.
        /// </summary>
        [Category("Appearance")]
        public ImageLayout BackgroundImageLayout
        {
            get
            {
                if (m_elementCtrl == null)
                    return ImageLayout.Tile;
                else
                    return m_elementCtrl.BackgroundImageLayout;
            }
            set 
            {
                if (m_elementCtrl != null)
                    m_elementCtrl.BackgroundImageLayout = value;
            }
        }

        protected virtual bool ShouldSerializeBackgroundImageLayout()
        {
            return BackgroundImageLayout != ImageLayout.Tile;
        }

        public virtual void ResetBackgroundImageLayout()
        {
            BackgroundImageLayout = ImageLayout.Tile;
        }

        [Category("Appearance")]
        public ImageBrushProperties BackgroundImageProperties
        {
            get
            {
                if (m_elementCtrl == null)
                    return ImageBrushProperties.Empty;
                else
                    return m_elementCtrl.BackgroundImageProperties;
            }
            set
            { 
                if (m_elementCtrl != null)
                    m_elementCtrl.BackgroundImageProperties = value;
            }
        }

        protected virtual bool ShouldSerializeBackgroundImageProperties()
        {
            return !BackgroundImageProperties.IsEmpty;
        }

        public virtual void ResetBackgroundImageProperties()
        {
            BackgroundImageProperties = ImageBrushProperties.Empty;
        }


        /// <summary>
        /// Without a root, the getter reports 1 and the setter does nothing.
        /// </summary>
        [Category("Appearance")]
        public int BorderThickness
        {
            get
            {
                if (m_elementCtrl == null)
                    return 1;
                else
                    return m_elementCtrl.BorderThickness;
            }
            set
            {
                if (m_elementCtrl != null)
                    m_elementCtrl.BorderThickness = value;
            }
        }

        [Category("Appearance")]
        public Color BorderColor
        {
            get
            {
                if (m_elementCtrl == null)
                    return Color.Transparent;
                else
                    return m_elementCtrl.BorderColor;
            }
            set
            {
                if (m_elementCtrl != null)
                    m_elementCtrl.BorderColor = value;
            }
        }

        [Category("Appearance")]
        public int RoundedCornerRadius
        {
            set
            {
                if (m_elementCtrl != null)
                    m_elementCtrl.RoundedCornerRadius = value;
            }
            get
            {
                if (m_elementCtrl == null)
                    return 0;
                else
                    return m_elementCtrl.RoundedCornerRadius;
            }
        }

        /// <summary>
        /// All is the default for the fallback, for ShouldSerialize and for Reset.
        /// </summary>
        [Category("Appearance")]
        public RoundedCornerStyles RoundedCornerStyles
        {
            set
            {
                if (m_elementCtrl != null)
                    m_elementCtrl.RoundedCornerStyles = value;
                    
            }
            get
            {
                if (m_elementCtrl == null)
                    return RoundedCornerStyles.All;
                else
                    return m_elementCtrl.RoundedCornerStyles;
            }
        }

        protected virtual bool ShouldSerializeRoundedCornerStyles()
        {
            return RoundedCornerStyles != RoundedCornerStyles.All;
        }

        public virtual void ResetRoundedCornerStyles()
        {
            RoundedCornerStyles = RoundedCornerStyles.All;
        }

        /// <summary>
        /// The root's color is returned only when it has its own fore color; otherwise the
        /// inherited WinForms color is used.
        /// </summary>
        public override Color ForeColor
        {
            get
            {
                if (m_elementCtrl == null || !m_elementCtrl.HasOwnForeColor)
                    return base.ForeColor;
                else
                    return m_elementCtrl.ForeColor;
            }
            set
            {
                //Update our own fore color
                if (ForeColor != value)
                {
                    base.ForeColor = value;

                    if (m_foreBrush != null)
                    {
                        m_foreBrush.Dispose();
                        m_foreBrush = null;
                    }
                    if (m_elementCtrl != null)
                        m_elementCtrl.ForeColor = value;
                    else
                        base.ForeColor = value;
                }
            }
        }

        [Category("Appearance")]
        public Alignment TextAlignment
        {
            // Without a root, it reports vertically centered, left aligned, and the setter has no
            // effect.
            get
            {
                if (m_elementCtrl == null)
                    return Alignment.VCenter | Alignment.Left;
                else
                    return m_elementCtrl.TextAlignment;
            }
            set
            {
                if (TextAlignment != value)
                {
                    if (m_elementCtrl != null)
                        m_elementCtrl.TextAlignment = value;
                }
            }
        }

        public override Font Font
        {
            get
            {
                // The default font is created once, cached and disposed in Dispose. It is used
                // whenever the root has no font of its own.
                if (m_elementCtrl == null || !m_elementCtrl.HasOwnFont)
                {
                    if (m_defaultFont == null)
                        m_defaultFont = new Font("Tahoma", 9, FontStyle.Regular);
                    return m_defaultFont;
                }
                else
                    return m_elementCtrl.Font;
            }
            set
            {
                // Nothing happens when EqualFonts reports the fonts equal. Otherwise painting is
                // locked during the change and followed by a single Invalidate.
                if (!UIControl.EqualFonts(Font, value))
                {
                    this.PaintLocked = true;
                    if (m_elementCtrl != null)
                        m_elementCtrl.Font = value;
                    else
                        m_defaultFont = value;
                    this.PaintLocked = false;
                    this.Invalidate();
                }
            }
        }
        #endregion

        #region Helpers
        /// <summary>
        /// Built lazily and cached until ForeColor changes. It stays null for a transparent or
        /// empty fore color, so callers must handle null.
        /// </summary>
        internal Brush ForeBrush
        {
            get
            {
                if (m_foreBrush == null)
                {
                    Color foreColor = ForeColor;
                    if (foreColor != Color.Transparent && !foreColor.IsEmpty)
                        m_foreBrush = new SolidBrush(foreColor);
                }
                return m_foreBrush;
            }
        }

        #endregion

        #endregion

        /// <summary>
        /// Hidden from designer code generation, while the editor attribute offers a multiline text
        /// editor for it.
        /// </summary>
        [Category("Appearance")]
        [Browsable(false)]
        [Bindable(true)]
        [Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", "System.Drawing.Design.UITypeEditor, System.Drawing, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DefaultValue("")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Localizable(true)]
        public override string Text
        {
            get
            {
                // During a set or a mirror from the root, this returns base.Text. Reading it also
                // clears the flag, so only the first read during that window takes the base value.
                string text = !m_onSetText && m_elementCtrl != null ? m_elementCtrl.Text : base.Text;
                m_onSetText = false;
                return text;
            }
            set
            {
                // The root is updated before base.Text, and any read of Text while base.Text is
                // assigned returns the base value.
                m_onSetText = true;
                if (m_elementCtrl != null)
                {
                    m_elementCtrl.Text = value;
                }
                base.Text = value;
                m_onSetText = false;
            }
        }

        private void OnUIControlTextChanged(object sender, EventArgs e)
        {
            // Mirrors the root's text into base.Text when the root changes it, with the guard on
            // so the getter does not read the root mid-update.
            m_onSetText = true;
            if (m_elementCtrl != null)
            {
                base.Text = m_elementCtrl.Text;
            }
            m_onSetText = false;
        }

        /// <summary>
        /// Despite its description, this only gates OnMouseDown: true stops all element mouse
        /// routing for new presses.
        /// </summary>
        [Description("Enable/Disable touch scroll.")]
        [Category("Scrollbars")]
        public bool TouchScrollPostpone
        {
            get
            {
                return m_touchScrollPostpone;
            }
            set
            {
                m_touchScrollPostpone = value;
            }
        }

        /// <summary>
        /// Every bit of flag must be set. For a combined mask, one missing bit gives false.
        /// </summary>
        internal bool HasFlags(ControlInternalFlags flag)
        {
            return (m_privateFlags & flag) == flag;
        }

        /// <summary>
        /// Returns true only when something changed. For a combined mask, "set" means every bit is
        /// set. Example: with only IsDrawing set, SetFlags(IsDrawing | InBackBufferPaint, false)
        /// clears nothing and returns false.
        /// </summary>
        internal bool SetFlags(ControlInternalFlags flag, bool bSet)
        {
            bool flagSet = (m_privateFlags & flag) == flag;
            if (flagSet != bSet)
            {
                if (bSet)
                    m_privateFlags |= flag;
                else
                    m_privateFlags &= ~flag;
                return true;
            }
            return false;
        }

        /// <summary>
        /// The root hears about the change before base raises the event. The guard ignores nested
        /// calls caused by that handling.
        /// </summary>
        protected override void OnBindingContextChanged(EventArgs e)
        {
            if (!m_bBindingContextChanging)
            {
                m_bBindingContextChanging = true;
                if (m_elementCtrl != null)
                    m_elementCtrl.OnParentBindingContextChanged(EventArgs.Empty);
                base.OnBindingContextChanged(e);
                m_bBindingContextChanging = false;
            }
        }

        /// <summary>
        /// The four plain arrow keys are reported as input keys so they arrive in OnKeyDown for the
        /// focused element instead of being used for WinForms focus navigation. Combinations such
        /// as Shift+Up do not match these cases and go to base only.
        /// </summary>
        protected override bool IsInputKey(Keys keyData)
        {
            if (!base.IsInputKey(keyData))
            {
                switch (keyData)
                {
                    case Keys.Up:
                    case Keys.Down:
                    case Keys.Left:
                    case Keys.Right:
                        return true;
                }
            }
            else
                return true;
            return false;
        }
	}
}
