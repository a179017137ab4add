/*
 * Computes snapping for an element being moved or resized in the designer and draws the guide
 * lines it touches. The constructor gathers snap lines from the designer host's components that
 * qualify relative to the dragged element, then sorts them by priority. During a drag,
 * ComputeSnapLines turns a pointer offset into an adjusted offset that pulls the nearest edge onto
 * a line less than 5 pixels away. DrawSnapLines draws the lines the element's current bounds touch
 * exactly and erases those drawn by the previous call. Positions stay in container coordinates
 * until the container's adorner-window offset is added for drawing, and after Dispose,
 * DrawSnapLines returns at once.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using Renvaren.UIElements.Internals;

namespace Renvaren.UIElements.Design
{
	#region SnapLineManager class
	/// <summary>
	/// Snap lines are collected once in the constructor, and the bounds stored with each line do
	/// not follow later changes to the other elements.
	/// </summary>
	internal class SnapLineManager
	{
		/// <summary>
		/// Snap threshold in pixels: ComputeSnapLines accepts a line only when an edge is strictly
		/// closer than this, so at most 4 pixels away.
		/// </summary>
		private const int SnapLineSize = 5;

		private IDesignerHost m_host;
		private BehaviorService m_behaviorService;

		/// <summary>
		/// Adorner-window position of the drag element's container, added to every drawn line
		/// because snap positions are in container coordinates.
		/// </summary>
		private Point m_containerOffset = Point.Empty;
		private Pen m_linePen = new Pen(SystemColors.Highlight);

		private UIElementDesigner m_dragComponentDesigner = null;
		/// <summary>
		/// Bounds at the start of the drag. ComputeSnapLines applies each offset to this fixed
		/// rectangle, so the offset passed in is the total displacement since construction, not a
		/// single step.
		/// </summary>
		private Rectangle m_dragComponentBounds;

		/// <summary>
		/// Candidate snap lines, ordered by ascending priority value.
		/// </summary>
		private List<SnapLineBounds> m_snapLines = null;
		/// <summary>
		/// Lines drawn by the previous DrawSnapLines call, in adorner coordinates, kept so they can
		/// be erased.
		/// </summary>
		private List<Line> m_lastLines = null;

		#region Initialize & dispose
		public SnapLineManager(IServiceProvider serviceProvider, UIElementDesigner dragComponentDesigner, IList dragComponents)
		{
			m_dragComponentDesigner = dragComponentDesigner;
			m_dragComponentBounds = dragComponentDesigner.BoundsInContainer;
			m_behaviorService = serviceProvider.GetService(typeof(BehaviorService)) as BehaviorService;
			m_host = serviceProvider.GetService(typeof(IDesignerHost)) as IDesignerHost;

			// Translates the container's origin into adorner-window coordinates once for the whole
			// drag.
			m_containerOffset = m_behaviorService.ControlToAdornerWindow(dragComponentDesigner.ElementContainer);

			// Collect snap lines from all controls
			m_snapLines = new List<SnapLineBounds>();
			// Every component on the design surface is visited; filtering by container and
			// parentage happens in IsChildElement.
			ComponentCollection components = m_host.Container.Components;
			for (int i = 0; i < components.Count; i++)
			{
				IComponent component = components[i];

				IDesigner componentDesigner = m_host.GetDesigner(component);

				// Handle panels as wraper around it's content
				if (componentDesigner is Controls.Design.UIElementPanelControlDesigner)
				{
					// A panel control's designer is swapped for the designer of its inner Panel,
					// so snap lines and bounds come from the wrapped element; if that designer is
					// not a UIElementDesigner, the component is skipped below.
					component = (componentDesigner as Controls.Design.UIElementPanelControlDesigner).Panel;
					componentDesigner = m_host.GetDesigner(component) as UIElementDesigner;
				}

				UIElementDesigner designer = componentDesigner as UIElementDesigner;
				if (designer == null)
				{
					continue;
				}

				// If the child element is not a parent of drag element or it's a drag element exclude it from snaplines collection
				if (!IsChildElement(designer, dragComponents))
				{
					continue;
				}

				// Each line keeps its owner's bounds as they are now; positions are computed later
				// as bounds edge plus the line's offset.
				Rectangle bounds = designer.BoundsInContainer;
				SnapLine[] snapLines = designer.SnapLines;
				foreach (SnapLine snapLine in snapLines)
				{
					m_snapLines.Add(new SnapLineBounds(snapLine, component, bounds));
				}
			}
			// The comparer subtracts priorities, so lower Priority values come first; because
			// ComputeSnapLines keeps the first line on a distance tie, lines with lower values win
			// ties.
			m_snapLines.Sort(delegate(SnapLineBounds s1, SnapLineBounds s2) { return (s1.SnapLine.Priority - s2.SnapLine.Priority); } );
		}
		#endregion Initialize & dispose

		#region Public methods
		/// <summary>
		/// Releases all unused resources.
		/// </summary>
		public void Dispose()
		{
			m_host = null;
			m_behaviorService = null;
			m_dragComponentDesigner = null;
			// After Dispose, DrawSnapLines returns immediately because the drag designer has been
			// set to null.
			if(m_linePen != null)
			{
				m_linePen.Dispose();
			}
			m_linePen = null;

			m_snapLines = null;
			m_lastLines = null;
		}

		/// <summary>
		/// Computes the rectangle of drag element after resize.
		/// </summary>
		/// <param name="layout">Drag element layout</param>
		/// <param name="bounds">Drag element bounds</param>
		/// <param name="diff">Diference in x and y</param>
		/// <param name="resizeRules">Resize rules</param>
		/// <returns>New bounds</returns>
		private Rectangle ComputeBounds(ElementLayout layout, Rectangle bounds, Point diff, SelectionRules resizeRules)
		{
			bool canMove = (resizeRules & SelectionRules.Moveable) != 0;
			bool canResizeLeft = (resizeRules & SelectionRules.LeftSizeable) != 0;
			bool canResizeRight = (resizeRules & SelectionRules.RightSizeable) != 0;
			bool canResizeTop = (resizeRules & SelectionRules.TopSizeable) != 0;
			bool canResizeBottom = (resizeRules & SelectionRules.BottomSizeable) != 0;

			// Left, right and stretch alignment move the left edge: moving or left-resizing shifts
			// X by the offset, left-resizing also shrinks the width by it, and right-resizing
			// grows it. Example: X=10, Width=100, diff.X=5 with LeftSizeable gives X=15, Width=95.
			switch (layout.HorizontalAlignment)
			{
				case HAlignment.Left:
				case HAlignment.Right:
				case HAlignment.Stretch:
				{
					if ((canMove || canResizeLeft))
					{
						bounds.X += diff.X;
					}
					if (canResizeLeft)
					{
						bounds.Width -= diff.X;
					}
					if (canResizeRight)
					{
						bounds.Width += diff.X;
					}
				}
				break;
				// Centered elements react only to resize rules and change on both sides, because
				// Inflate alters the width by twice the offset: X=10, Width=100, diff.X=5 with
				// RightSizeable gives X=5, Width=110. A move alone leaves the horizontal bounds
				// unchanged.
				case HAlignment.Center:
				{
					if (canResizeLeft)
					{
						bounds.Inflate(-diff.X, 0);
					}
					if (canResizeRight)
					{
						bounds.Inflate(diff.X, 0);
					}
				}
				break;
			}
			
			// Vertical handling mirrors the horizontal case, using Y, Height and the top and
			// bottom resize rules.
			switch (layout.VerticalAlignment)
			{
				case VAlignment.Top:
				case VAlignment.Bottom:
				case VAlignment.Stretch:
				{
					if ((canMove || canResizeTop))
					{
						bounds.Y += diff.Y;
					}
					if (canResizeTop)
					{
						bounds.Height -= diff.Y;
					}
					if (canResizeBottom)
					{
						bounds.Height += diff.Y;
					}
				}
				break;
				case VAlignment.Center:
				{
					if (canResizeTop)
					{
						bounds.Inflate(0, -diff.Y);
					}
					if (canResizeBottom)
					{
						bounds.Inflate(0, diff.Y);
					}
				}
				break;
			}
			return bounds;
		}

		/// <summary>
		/// Adjusts the specified drop coordinates so that rectangle displayed by drag component fits into the nearest display grid cell if the grid is displayed.
		/// </summary>
		/// <param name="resizeRules">Resize rules</param>
		/// <param name="diff">Original drop coordinates in drag component designer Adorner window.</param>
		/// <returns>Adjusted drop coordinatesin drag component designer Adorner window.</returns>
		public Point ComputeSnapLines(SelectionRules resizeRules, Point diff)
		{
			// The candidate rectangle is where the element would be with the raw offset applied to
			// its starting bounds; all distances are measured from it.
			Rectangle bounds = ComputeBounds(m_dragComponentDesigner.ComponentLayout, m_dragComponentBounds, diff, resizeRules);

			bool canMove = (resizeRules & SelectionRules.Moveable) != 0;
			bool canResizeLeft = (resizeRules & SelectionRules.LeftSizeable) != 0;
			bool canResizeRight = (resizeRules & SelectionRules.RightSizeable) != 0;
			bool canResizeTop = (resizeRules & SelectionRules.TopSizeable) != 0;
			bool canResizeBottom = (resizeRules & SelectionRules.BottomSizeable) != 0;

			SnapLineBounds vSnapLine = null;
			SnapLineBounds hSnapLine = null;
			// Starting at the threshold means only lines with an absolute distance below 5 are
			// taken. Vertical lines adjust X and horizontal lines adjust Y, each chosen
			// independently.
			int minDistanceX = SnapLineSize;
			int minDistanceY = SnapLineSize;
			foreach (SnapLineBounds snapLine in m_snapLines)
			{
				if(snapLine.SnapLine.IsVertical)
				{
					int d = GetSmallerDistance(snapLine, bounds, canMove, canResizeLeft, canResizeRight);
					// The strict comparison keeps the earliest line in priority order when
					// distances are equal. The int.MaxValue that GetSmallerDistance returns for
					// lines that do not apply never passes this test.
					if(Math.Abs(d) < Math.Abs(minDistanceX))
					{
						minDistanceX =  d;
						vSnapLine = snapLine;
					}
				}
				else if(snapLine.SnapLine.IsHorizontal)
				{
					int d = GetSmallerDistance(snapLine, bounds, canMove, canResizeTop, canResizeBottom);
					if(Math.Abs(d) < Math.Abs(minDistanceY))
					{
						minDistanceY = d;
						hSnapLine = snapLine;
					}
				}
			}

			if(vSnapLine != null) 
			{
				// Distance is edge minus line, so subtracting it lands the edge on the line: a
				// left edge at 103 against a line at 100 gives 3, and the offset drops by 3.
				diff.X -= minDistanceX;
			}

			if(hSnapLine != null) 
			{
				diff.Y -= minDistanceY;
			}

			return diff;
		}

		/// <summary>
		/// Draws all visible snap lines.
		/// </summary>
		/// <param name="gr"></param>
		public void DrawSnapLines(Graphics gr)
		{
			if(m_dragComponentDesigner == null)
				return;
			// Measures against the designer's BoundsInContainer at call time, not against the
			// rectangle captured in the constructor.
			Rectangle bounds = m_dragComponentDesigner.BoundsInContainer;
			List<Line> lines = new List<Line>();
			foreach (SnapLineBounds snapline in m_snapLines)
			{
				Line line = null;
				if (snapline.SnapLine.IsVertical)
				{
					// Snap line is vertical
					int distance = GetSmallerDistance(snapline, bounds, true, true, true);

					// With all three flags set, both edges are checked, and a line is drawn only
					// when one of them touches it exactly.
					if (distance == 0)
					{
						if (IsSnapLinePadding(snapline.SnapLine))
						{
							// A padding line is drawn as a short horizontal segment at the
							// element's vertical middle. It spans the padding gap either from the
							// owner's left edge to edge plus offset, or from edge plus offset to
							// the owner's right edge.
							int c = bounds.Top + bounds.Height / 2;
							if(snapline.SnapLine.Filter.Contains("Left"))
							{
								int sx = snapline.Bounds.X;
								int dx = snapline.Bounds.X + snapline.SnapLine.Offset;
								line = new Line(new Point(sx, c), new Point(dx, c));
							}
							else if(snapline.SnapLine.Filter.Contains("Right"))
							{
								int sx = snapline.Bounds.X + snapline.SnapLine.Offset;
								int dx = snapline.Bounds.Right;
								line = new Line(new Point(sx, c), new Point(dx, c));
							}
						}
						else
						{
							// Other vertical lines run at the snap position from the higher of the
							// two tops to the lower of the two bottoms, so they cover both
							// elements.
							int c = snapline.Bounds.X + snapline.SnapLine.Offset;
							int sy = bounds.Top < snapline.Bounds.Top ? bounds.Top : snapline.Bounds.Top;
							int dy = bounds.Bottom < snapline.Bounds.Bottom ? snapline.Bounds.Bottom : bounds.Bottom;
							line = new Line(new Point(c, sy), new Point(c, dy));
						}
					}
				}
				else if (snapline.SnapLine.IsHorizontal)
				{
					// Snap line is horizontal
					int distance = GetSmallerDistance(snapline, bounds, true, true, true);

					// Horizontal lines mirror the vertical case: padding lines become short
					// vertical segments at the element's horizontal middle, and the others span
					// from the leftmost left to the rightmost right of the two rectangles.
					if (distance == 0)
					{
						if (IsSnapLinePadding(snapline.SnapLine))
						{
							int c = bounds.Left + bounds.Width / 2;
							if(snapline.SnapLine.Filter.Contains("Top"))
							{
								int sy = snapline.Bounds.Y;
								int dy = snapline.Bounds.Y + snapline.SnapLine.Offset;
								line = new Line(new Point(c, sy), new Point(c, dy));
							}
							else if(snapline.SnapLine.Filter.Contains("Bottom"))
							{
								int sy = snapline.Bounds.Y + snapline.SnapLine.Offset;
								int dy = snapline.Bounds.Bottom;
								line = new Line(new Point(c, sy), new Point(c, dy));
							}
						}
						else
						{
							int c = snapline.Bounds.Y + snapline.SnapLine.Offset;
							int sx = bounds.Left < snapline.Bounds.Left ? bounds.Left : snapline.Bounds.Left;
							int dx = bounds.Right < snapline.Bounds.Right ? snapline.Bounds.Right : bounds.Right;
							line = new Line(new Point(sx, c), new Point(dx, c));
						}
					}
				}
				if(line != null)
				{
					// Lines are built in container coordinates and shifted into the adorner window
					// before they are drawn and stored.
					line.Offset(m_containerOffset);
					lines.Add(line);
				}
			}
			Region invalidateRegion = null;
			try
			{
				// Builds the union of all lines drawn last time, which is the area to repaint.
				if(m_lastLines != null)
				{
					foreach (Line line in m_lastLines)
					{
						if(invalidateRegion == null)
							invalidateRegion = new Region(line.ToRectangle());
						else
							invalidateRegion.Union(line.ToRectangle());
					}
				}
				foreach (Line line in lines)
				{
					gr.DrawLine(m_linePen, line.P1, line.P2);
					// Newly drawn lines are cut out of that region, so invalidating it erases only
					// stale lines and leaves the current ones intact.
					if(invalidateRegion != null)
						invalidateRegion.Exclude(line.ToRectangle());
				}

				if(invalidateRegion != null)
					m_behaviorService.Invalidate(invalidateRegion);
			}
			finally
			{
				// The region is disposed even if drawing or invalidation throws.
				if(invalidateRegion != null)
					invalidateRegion.Dispose();
				invalidateRegion = null;
			}
			// Stored in adorner coordinates for the next call's erase step.
			m_lastLines = lines;
		}
		#endregion Public methods

		#region Private and helper methods

		/// <summary>
		/// Computes the distance between snap line and drag component rectangle.
		/// </summary>
		/// <param name="snapLine">Snap line structure</param>
		/// <param name="bounds">Drag component rectangle</param>
		/// <param name="bMove">Drag component is in move mode</param>
		/// <param name="bLeftResize">Drag component is in left resize mode</param>
		/// <param name="bRightResize">Drag component is in right resize mode</param>
		/// <returns>Computed distance</returns>
		private int GetSmallerDistance(SnapLineBounds snapLine, Rectangle bounds, bool bMove, bool bLeftResize, bool bRightResize)
		{
			// int.MaxValue marks a line that does not apply; callers treat it as out of range.
			int distance = int.MaxValue;

			// Compute snapline x position
			int sx = snapLine.SnapLine.IsVertical ? snapLine.Bounds.X : snapLine.Bounds.Y;
			// For vertical lines positions are X values and the edges are left and right; for
			// horizontal lines they are Y values with top and bottom, while the variables keep the
			// left and right names.
			int snapLinePos = sx + snapLine.SnapLine.Offset;

			// Compute drag component left and right positions
			int left = snapLine.SnapLine.IsVertical ? bounds.Left : bounds.Top;
			int right = snapLine.SnapLine.IsVertical ? bounds.Right : bounds.Bottom;
			
			// Padding snap lines count only for the parent element
			if (!IsSnapLinePadding(snapLine.SnapLine) || IsSnapLineChild(snapLine))
			{
				// Padding lines apply only when their owner is the drag element's parent. A move
				// checks both edges, while a one-sided resize checks only the edge that moves.
				if(bMove || bLeftResize)
				{
					distance = left - snapLinePos;
				}

				if(bMove || bRightResize)
				{
					int d = right - snapLinePos;
					// Keeps the smaller magnitude and takes the far edge on a tie. Example: edges
					// at 98 and 150 against a line at 100 give -2 and 50, so -2 is returned and
					// the caller adds 2 to the offset.
					distance = (Math.Abs(distance) < Math.Abs(d) ? distance : d);
				}
			}
			return distance;
		}

		/// <summary>
		/// Decides whether a designer supplies snap lines. It must share the drag element's
		/// container and be neither the drag element nor one of the dragged components. For a
		/// non-template drag element, the other must be non-template and pass IsParented. For a
		/// template drag element, another template qualifies when both reach the same nearest
		/// non-template ancestor, and a non-template one only when it is the drag element's direct
		/// parent.
		/// </summary>
		private bool IsChildElement(UIElementDesigner designer, IList dragComponents)
		{
			if(m_dragComponentDesigner != null && designer != null && dragComponents != null && 
				m_dragComponentDesigner.ElementContainer == designer.ElementContainer &&
				m_dragComponentDesigner.Component != designer.Component && !dragComponents.Contains(designer.Component))
			{
				if(!m_dragComponentDesigner.IsTemplate)
				{
					return !designer.IsTemplate && IsParented(m_dragComponentDesigner, designer);
				}
				else
				{
					if(designer.IsTemplate)
					{
						UIElementDesigner dc1 = m_dragComponentDesigner;
						// Climbs parent elements past template designers to the first non-template
						// designer, or to null if the chain ends or leaves UIElementDesigner.
						while(dc1 != null && dc1.IsTemplate)
						{
							dc1 = m_host.GetDesigner(dc1.ParentElement) as UIElementDesigner;
						}
						UIElementDesigner dc2 = designer;
						while(dc2 != null && dc2.IsTemplate)
						{
							dc2 = m_host.GetDesigner(dc2.ParentElement) as UIElementDesigner;
						}
						return dc1 == dc2;
					}
					else
					{
						return m_dragComponentDesigner.ParentElement == designer.Component;
					}
				}
			}
			
			return false;
		}

		/// <summary>
		/// True when the designer's component is the drag element's parent, or when the designer or
		/// any ancestor reached through parent designers has the same parent element as the drag
		/// element, which covers siblings, their descendants and the drag element's own
		/// descendants.
		/// </summary>
		private bool IsParented(UIElementDesigner dragComponentDesigner, UIElementDesigner designer)
		{
			if(dragComponentDesigner == null || designer == null)
			{
				return false;
			}
			if(dragComponentDesigner.ParentElement == designer.Component)
			{
				return true;
			}
			while(designer != null)
			{
				if(dragComponentDesigner.ParentElement == designer.ParentElement)
				{
					return true;
				}
				// The walk stops when there is no parent, no host, or the parent's designer is not
				// a UIElementDesigner.
				designer = m_host != null && designer.ParentElement != null ? (m_host.GetDesigner(designer.ParentElement) as UIElementDesigner) : null;
			}
			return false;
		}

		/// <summary>
		/// Padding snap lines are recognized only by a Filter that starts with "Padding"; the
		/// drawing code then looks for Left, Right, Top or Bottom in the same string.
		/// </summary>
		private bool IsSnapLinePadding(SnapLine snapLine)
		{
			if (snapLine != null && snapLine.Filter != null && snapLine.Filter.StartsWith("Padding"))
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Determines wether snap line component is parent of dragging component.
		/// </summary>
		/// <param name="snapLine">Snap line</param>
		/// <returns>if snapLine is child</returns>
		private bool IsSnapLineChild(SnapLineBounds snapLine)
		{
			// True when the snap line's owning component is the drag element's parent element.
			if(m_dragComponentDesigner != null && m_dragComponentDesigner.ParentElement == snapLine.Component)
			{
				return true;
			}
			return false;
		}
		#endregion Private and helper methods

		#region Helper classes
		/// <summary>
		/// Represents the class that holds the snaplines for the specified component.
		/// </summary>
		private class SnapLineBounds
		{
			private SnapLine m_snapLine = null;
			private IComponent m_component = null;
			/// <summary>
			/// Owner's bounds in container coordinates, captured at construction.
			/// </summary>
			private Rectangle m_bounds;

			public SnapLineBounds(SnapLine snapLine, IComponent component, Rectangle bounds)
			{
				m_snapLine = snapLine;
				m_component = component;
				m_bounds = bounds;
			}

			public SnapLine SnapLine
			{
				get { return m_snapLine; }
			}
			public IComponent Component
			{
				get { return m_component; }
			}
			public Rectangle Bounds
			{
				get { return m_bounds; }
			}
		}

		/// <summary>
		/// Represents the class that holds the line coordinates.
		/// </summary>
		private class Line
		{
			private Point m_p1 = Point.Empty;
			private Point m_p2 = Point.Empty;

			public Line(Point p1, Point p2)
			{
				m_p1 = p1;
				m_p2 = p2;
			}
			
			public void Offset(Point p)
			{
				// Offsets the stored fields in place, because the P1 and P2 properties return
				// copies of the points.
				m_p1.Offset(p);
				m_p2.Offset(p);
			}
			
			public Rectangle ToRectangle()
			{
				// Width and height count both endpoints, so a vertical line from (10,5) to (10,20)
				// becomes a 1 by 16 rectangle.
				return new Rectangle(P1.X, P1.Y, P2.X - P1.X + 1, P2.Y - P1.Y + 1); 
			}

			public Point P1
			{
				get { return m_p1; }
			}
			public Point P2
			{
				get { return m_p2; }
			}
		}
		#endregion Helper classes	
	}
	#endregion SnapLineManager class
}
