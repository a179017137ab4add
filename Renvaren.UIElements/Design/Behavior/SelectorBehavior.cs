using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;

using Renvaren.UIElements.Design.Behavior;

namespace Renvaren.UIElements.Design.Behavior
{
	/// <summary>
	/// Provides a parent <see cref="BorderGlyph"/> that enclosed the control to add ability to resize the control.
	/// </summary>
    /// <remarks>
    /// Draws the  <see cref="SelectionGlyph"/>s using  <see cref="SelectionGlyph"/> drawing methods to draw to draw 
    /// grab handles (<see cref="Utils.DrawGrabHandle"/>) and <see cref="Utils.DrawSelectionBorder"/>.
    /// The mouse interaction is the same as in <see cref="BorderGlyph.OnMouseDown"/> for the base default sizing behavior.
    /// </remarks>
    public class SelectorBehavior : ResizeBehavior
	{
		IServiceProvider m_serviceProvider;
		System.ComponentModel.IComponent m_containerElement;

		/// <summary>
		/// Creates parent <see cref="BorderGlyph"/> that enclosed the control to add resize.
		/// </summary>
		/// <param name="containerElement">container element</param>
		/// <param name="serviceProvider">service provider</param>
		/// <remarks>
		/// Draws the <see cref="ElementBodyGlyph"/>s using <see cref="SelectionGlyph"/> drawing methods to draw
		/// grab handles (<see cref="Utils.DrawGrabHandle"/>) and <see cref="Utils.DrawSelectionBorder"/>.
		/// The mouse interaction is the same as in <see cref="BorderGlyph.OnMouseDown"/> for the default sizing behavior.
		/// </remarks>
		public SelectorBehavior(System.ComponentModel.IComponent containerElement, IServiceProvider serviceProvider)
			: base(serviceProvider)
		{
			m_containerElement = containerElement;
			m_serviceProvider = serviceProvider;
		}

		/// <summary>
		/// Respond to the MouseDown event for the glyphs of this behavior, select the control when clicked.
		/// </summary>
		/// <remarks>
		/// Select the control.
		/// </remarks>
		/// <param name="g">glyph containing the mouse down point</param>
		/// <param name="button">mouse button</param>
		/// <param name="mouseLoc">mouse location (null)</param>
		/// <returns><c>true</c> if handled</returns>
		public override bool OnMouseDown(Glyph g, MouseButtons button, Point mouseLoc)
		{
			IDesignerHost designerHost = (IDesignerHost)m_serviceProvider.GetService(typeof(IDesignerHost));
			if (designerHost != null)
			{
				// The designer is activated first so the selection change lands in this design
				// surface.
				designerHost.Activate();
			}
			if (button == MouseButtons.Left || button == MouseButtons.Right)
			{
				ISelectionService selSvc = (ISelectionService)m_serviceProvider.GetService(typeof(ISelectionService));
				// Selection is only reset when the container is not already primary, so clicking
				// keeps an existing multiple selection.
				if (selSvc != null && !m_containerElement.Equals(selSvc.PrimarySelection as IComponent))
					selSvc.SetSelectedComponents(new object[] { m_containerElement }, SelectionTypes.Click);
			}
			return base.OnMouseDown(g, button, mouseLoc);
		}

		/// <summary>
		/// Respond to the MouseDoubleClick event for the glyphs of this behavior, perform the designer default action
		/// if already selected.
		/// </summary>
		/// <remarks>
		/// Perform designers default action.
		/// </remarks>
		/// <param name="g">glyph containing the mouse double-click point</param>
		/// <param name="button">mouse button</param>
		/// <param name="mouseLoc">mouse location</param>
		/// <returns><c>true</c> if handled</returns>
		public override bool OnMouseDoubleClick(Glyph g, MouseButtons button, Point mouseLoc)
		{
            if (button == MouseButtons.Left)
            {
                ElementBodyGlyph elementBodyGlyph = g as ElementBodyGlyph;
                IDesignerHost designerHost = (IDesignerHost)m_serviceProvider.GetService(typeof(IDesignerHost));

                if (elementBodyGlyph != null && designerHost != null)
                {
                    // The double-clicked glyph's own component gets the default action, not the
                    // container this behavior was made for.
                    UIElementDesigner designer = designerHost.GetDesigner(elementBodyGlyph.RelatedComponent)
                        as UIElementDesigner;

                    if (designer != null)
                    {
                        designer.DoDefaultAction();
                    }
                }
            }
            return base.OnMouseDoubleClick(g, button, mouseLoc);
		}

		/// <summary>
		/// Sends mouse dragging information to the drag/drop service of the container.
		/// </summary>
		/// <param name="x">mouse move x coordinate</param>
		/// <param name="y">mouse move y coordinate</param>
		protected override void OnMouseDragBegin(int x, int y)
		{
			IDesignerHost designerHost = (IDesignerHost)m_serviceProvider.GetService(typeof(IDesignerHost));
			if (designerHost != null)
			{
				UIElementDesigner designer = designerHost.GetDesigner(m_containerElement)
					as UIElementDesigner;
				if (designer != null)
				{
					// Points are turned from adorner-window to screen coordinates before the
					// container designer gets them.
					Point p = BehaviorService.AdornerWindowPointToScreen(new Point(x, y));
					designer.DoOnMouseDragBegin(p.X, p.Y);
				}
			}
		}

		/// <summary>
		/// Sends mouse move information to the drag/drop service of the container if the container can accept dragging.
		/// </summary>
		/// <param name="x">mouse move x coordinate</param>
		/// <param name="y">mouse move y coordinate</param>
		/// <returns><c>true</c> if handled</returns>
		protected override bool OnMouseDragMove(int x, int y)
		{
			IDesignerHost designerHost = (IDesignerHost)m_serviceProvider.GetService(typeof(IDesignerHost));
			if (designerHost != null)
			{
				UIElementDesigner designer = designerHost.GetDesigner(m_containerElement)
					as UIElementDesigner;
				if (designer != null)
				{
					Point p = BehaviorService.AdornerWindowPointToScreen(new Point(x, y));
					return designer.DoOnMouseDragMove(p.X, p.Y);
				}
			}
			// Only when no container designer is found does the base resize move run.
			return base.OnMouseDragMove(x, y);
		}

		/// <summary>
		/// Sends mouse up information to the drag/drop service of the container.
		/// </summary>
		/// <param name="cancel">if <c>true</c> the drag&amp;drop was cancelled</param>
		protected override void OnMouseDragEnd(bool cancel)
		{
			IDesignerHost designerHost = (IDesignerHost)m_serviceProvider.GetService(typeof(IDesignerHost));
			if (designerHost != null)
			{
				UIElementDesigner designer = designerHost.GetDesigner(m_containerElement)
					as UIElementDesigner;
				if (designer != null)
				{
					designer.DoOnMouseDragEnd(cancel);
				}
			}
		}

		#region Drag&Drop glyphs behavior
		/// <summary>
		/// Forwards OnDragEnter to the drag/drop service.
		/// </summary>
		/// <param name="g">glyph containing the mouse point</param>
		/// <param name="e">The drag event data for OnDragEnter.</param>
		public override void OnDragEnter(Glyph g, DragEventArgs e)
		{
			ElementBodyGlyph elementBodyGlyph = g as ElementBodyGlyph;
			if (elementBodyGlyph != null)
			{
				// Drag events are passed to the drag/drop service only over element body glyphs;
				// other glyphs, or a missing service, fall back to the base behavior.
				DragDropService ddSvc = m_serviceProvider.GetService(typeof(DragDropService)) as DragDropService;
				if (ddSvc != null)
				{
					// Only the enter event names the target component; the later events rely on
					// the service remembering it.
					ddSvc.OnDragEnter(elementBodyGlyph.RelatedComponent, e);
					return;
				}
			}
			base.OnDragEnter(g, e);
		}

		/// <summary>
		/// Forwards OnDragOver to the drag/drop service.
		/// </summary>
		/// <param name="g">glyph containing the mouse point</param>
		/// <param name="e">The drag event data for OnDragOver.</param>
		public override void OnDragOver(Glyph g, DragEventArgs e)
		{
			ElementBodyGlyph elementBodyGlyph = g as ElementBodyGlyph;
			if (elementBodyGlyph != null)
			{
				DragDropService ddSvc = m_serviceProvider.GetService(typeof(DragDropService)) as DragDropService;
				if (ddSvc != null)
				{
					ddSvc.OnDragOver(e);
					return;
				}
			}
			base.OnDragOver(g, e);
		}

		/// <summary>
		/// Forwards DragLeave to the drag/drop service.
		/// </summary>
		/// <param name="g">glyph containing the mouse point</param>
		/// <param name="e">EventArgs for the message.</param>
		public override void OnDragLeave(Glyph g, EventArgs e)
		{
			ElementBodyGlyph elementBodyGlyph = g as ElementBodyGlyph;
			if (elementBodyGlyph != null)
			{
				DragDropService ddSvc = m_serviceProvider.GetService(typeof(DragDropService)) as DragDropService;
				if (ddSvc != null)
				{
					ddSvc.OnDragLeave(e);
					return;
				}
			}
			base.OnDragLeave(g, e);
		}

		/// <summary>
		/// Forwards DragDrop to the drag/drop service.
		/// </summary>
		/// <param name="g">glyph containing the drop point</param>
		/// <param name="e">The drag event data for OnDragDrop.</param>
		public override void OnDragDrop(Glyph g, DragEventArgs e)
		{
			ElementBodyGlyph elementBodyGlyph = g as ElementBodyGlyph;
			if (elementBodyGlyph != null)
			{
				DragDropService ddSvc = m_serviceProvider.GetService(typeof(DragDropService)) as DragDropService;
				if (ddSvc != null)
				{
					ddSvc.OnDragDrop(e);
					return;
				}
			}
			base.OnDragDrop(g, e);
		}

		/// <summary>
		/// Forwards GiveFeedback to the drag/drop service.
		/// </summary>
		/// <param name="g">glyph containing the mouse point</param>
		/// <param name="e">The feedback events data for OnGiveFeedback.</param>
		public override void OnGiveFeedback(Glyph g, GiveFeedbackEventArgs e)
		{
			ElementBodyGlyph elementBodyGlyph = g as ElementBodyGlyph;
			if (elementBodyGlyph != null)
			{
				DragDropService ddSvc = m_serviceProvider.GetService(typeof(DragDropService)) as DragDropService;
				if (ddSvc != null)
				{
					ddSvc.OnGiveFeedback(e);
					return;
				}
			}
			base.OnGiveFeedback(g, e);
		}
		#endregion Drag&Drop glyphs behavior

	}
}
