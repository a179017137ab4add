/*
 * Designer for a panel whose pages sit side by side horizontally, each one content rectangle wide.
 * It enables AllowNewPage on the component and adds snap lines and a painted guide at page
 * boundaries. When something is selected, it switches the shown page to the one containing it. The
 * selection handler is attached in Initialize and detached in Dispose.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;

namespace Renvaren.UIElements.Design
{
	public class UIPagePanelDesigner : UIPanelDesigner		
	{
		#region Construction
		public UIPagePanelDesigner()
			: base()
		{
		}
		protected override void Dispose(bool disposing)
		{
			if(disposing && SelectionService != null)
				SelectionService.SelectionChanged -= OnSelectionChanged;
			base.Dispose(disposing);
		}
		public override void Initialize(System.ComponentModel.IComponent component)
		{
			base.Initialize(component);
			if(component != null)
				ReflectionHelper.SetProperty(component, "AllowNewPage", true);
			if(SelectionService != null)
				SelectionService.SelectionChanged += OnSelectionChanged;
		}
		#endregion
		#region Public Members
		public override System.Windows.Forms.Design.Behavior.SnapLine[] SnapLines
		{
			get
			{
				ArrayList snapLines = new ArrayList(base.SnapLines);
				Rectangle contentRect = ContentRectangle;
				Point pos = ScrollPosition;
				Size size = DocumentSize;
				// One vertical snap line per inner page boundary, shifted by the scroll offset;
				// for example, width 200, document 600, left 0 and scroll 150 give lines at 50 and
				// 250.
				int count = size.Width / contentRect.Width - 1;

				for(int i = 0; i < count; i++)
				{
					int xpos = contentRect.Left + (i+1) * contentRect.Width - pos.X;
					snapLines.Add(new SnapLine(SnapLineType.Vertical, xpos, SnapLinePriority.Always));
				}
				return (SnapLine[]) snapLines.ToArray(typeof(SnapLine));
			}
		}
		internal protected override void OnPaintAdornments(System.Windows.Forms.PaintEventArgs pe)
		{
			if(Component != null && Component.Site != null)
			{
				Rectangle contentRect = ContentRectangle;
				Point pos = ScrollPosition;
				// Only the next boundary to the right is drawn: with width 200 and left 0, scroll
				// 150 puts it at 50, while scroll 400 lands it on Right and it is skipped.
				int xpos = contentRect.Right - pos.X % contentRect.Width;
				if(xpos > contentRect.Left && xpos < contentRect.Right)
				{
					pe.Graphics.DrawLine(PaddingPen, xpos, contentRect.Top, xpos, contentRect.Bottom);
				}
			}
			base.OnPaintAdornments(pe);
		}
		#endregion
		#region Private Methods
		private void OnSelectionChanged(object sender, EventArgs e)
		{
			if(SelectionService != null && DesignerHost != null)
			{
				IComponent primarySelection = SelectionService.PrimarySelection as IComponent;
				if(primarySelection != null)
				{
					UIElementDesigner designer = DesignerHost.GetDesigner(primarySelection) as UIElementDesigner;
					if(designer != null)
					{
						// Walks up the parent chain; when it reaches this panel, the designer last
						// visited belongs to the direct child, and that child's index in Children
						// becomes the selected page. A selection outside this panel changes
						// nothing.
						IComponent currElement = designer.ParentElement;
						while(currElement != null)
						{
							if(currElement == Component)
							{
								int indexOfPage = Children.IndexOf(designer.Component);
								if(indexOfPage >= 0)
								{
									SelectedPageIndex = indexOfPage;
									break;
								}
								else
									break;
							}
							designer = DesignerHost.GetDesigner(currElement) as UIElementDesigner;
							currElement = (designer != null) ? designer.ParentElement : null;
						}
					}
				}
			}
		}
		#endregion
		#region Public Properties
		public int SelectedPageIndex
		{
			get
			{
				return (int) ReflectionHelper.GetProperty(Component, "SelectedPageIndex");
			}
			set
			{
				ReflectionHelper.SetProperty(Component, "SelectedPageIndex", value);
				// Resyncing refreshes the selection glyphs so they match the newly shown page.
				if(BehaviorService != null)
					BehaviorService.SyncSelection();
			}
		}
		#endregion
	}
}
