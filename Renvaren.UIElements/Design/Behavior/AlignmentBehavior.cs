/*
 * Turns a click on an alignment handle glyph into a new alignment value for the selected
 * components at design time. A left press on a handle with selection rules pushes this behavior as
 * the capture behavior. The matching release derives the value from the primary selection's
 * current alignment and the edge clicked, writes it to each selected component that has a
 * UIElementDesigner, then releases capture.
 */
using System;
using System.Windows.Forms.Design.Behavior;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Drawing;
using System.Reflection;

namespace Renvaren.UIElements.Design.Behavior
{
    public class AlignmentBehavior : System.Windows.Forms.Design.Behavior.Behavior
    {
		IServiceProvider m_serviceProvider;
        BehaviorService m_behaviorService;

        public AlignmentBehavior(IServiceProvider serviceProvider)
        {
			m_serviceProvider = serviceProvider;
        }

		/// <summary>
		/// True between a press that pushed this behavior and the release or capture loss that pops
		/// it.
		/// </summary>
		bool m_pushedBehavior;
		public override bool OnMouseDown(Glyph g, MouseButtons button, Point mouseLoc)
		{
			// Other buttons report the event as handled only while capture is held.
			if (button != MouseButtons.Left)
				return m_pushedBehavior;
			AlignmentHandleGlyph handle = g as AlignmentHandleGlyph;
			if (handle == null)
				return false;
			if (handle.SelectionRules != SelectionRules.None)
			{
				m_pushedBehavior = true;
				if (BehaviorService != null)
					BehaviorService.PushCaptureBehavior(this);
				return true;
			}
			return false;
		}

		public override bool OnMouseUp(Glyph g, MouseButtons button)
		{
			// Releases without a matching captured press are ignored.
			if (!m_pushedBehavior)
				return false;
			try
			{
				if (button == MouseButtons.Left)
				{
					AlignmentHandleGlyph handle = g as AlignmentHandleGlyph;
					if (handle == null)
						return false;
					if (handle.SelectionRules != SelectionRules.None)
					{ 
						ISelectionService ss = (ISelectionService)m_serviceProvider.GetService(typeof(ISelectionService));
						IDesignerHost host = m_serviceProvider.GetService(typeof(IDesignerHost)) as IDesignerHost;
						if (ss == null || host == null)
							return false;

						// The new value comes from the primary selection only, then is applied to
						// the whole selection.
						Component c = ss.PrimarySelection as Component;
						if (c == null)
							return false;

						PropertyDescriptor pd = null;
						int al = -1;

						// Top or left maps 1 to 0, 2 to 3 and anything else to 2; bottom or right
						// maps 1 to 2, 0 to 3 and anything else to 0. Clicking the top handle
						// three times from 1 gives 0, then 2, then 3.
						switch (handle.SelectionRules)
						{
							case SelectionRules.TopSizeable:
								pd = TypeDescriptor.GetProperties(c)["VerticalAlignment"];
								if (pd != null)
								{
									al = (int)pd.GetValue(c);
									if (al == 1)
										al = 0;
									else if (al == 2)
										al = 3;
									else
										al = 2;
								}
								break;					
							
							case SelectionRules.BottomSizeable:
								pd = TypeDescriptor.GetProperties(c)["VerticalAlignment"];
								if (pd != null)
								{
									al = (int)pd.GetValue(c);
									if (al == 1)
										al = 2;
									else if (al == 0)
										al = 3;
									else
										al = 0;
								}
								break;

							case SelectionRules.LeftSizeable:
								pd = TypeDescriptor.GetProperties(c)["HorizontalAlignment"];
								if (pd != null)
								{
									al = (int)pd.GetValue(c);
									if (al == 1)
										al = 0;
									else if (al == 2)
										al = 3;
									else
										al = 2;
								}
								break;

							case SelectionRules.RightSizeable:
								pd = TypeDescriptor.GetProperties(c)["HorizontalAlignment"];
								if (pd != null)
								{
									al = (int)pd.GetValue(c);
									if (al == 1)
										al = 2;
									else if (al == 0)
										al = 3;
									else
										al = 0;
								}
								break;						
						}

						// Still -1 when the rules match no single edge or the primary selection
						// lacks the property, so nothing changes.
						if (al < 0)
							return false;
						foreach (object o in ss.GetSelectedComponents())
						{
							Component comp = o as Component;
							if (comp != null)
							{
                                // Components without a UIElementDesigner are skipped.
                                UIElementDesigner d = host.GetDesigner(comp) as UIElementDesigner;
								if (d != null)
								{
									switch (handle.SelectionRules)
									{
                                        case SelectionRules.TopSizeable | SelectionRules.BottomSizeable:
                                            continue;
										case SelectionRules.TopSizeable:
										case SelectionRules.BottomSizeable:
											pd = TypeDescriptor.GetProperties(comp)["VerticalAlignment"];
											if (pd == null)
												continue;
											pd.SetValue(comp, al);
											break;

										case SelectionRules.LeftSizeable:
										case SelectionRules.RightSizeable:
											pd = TypeDescriptor.GetProperties(comp)["HorizontalAlignment"];
											if (pd == null)
												continue;
											pd.SetValue(comp, al);
											break;
									}
								}
							}					
						}
						BehaviorService.Invalidate();
					}
				}
			}
			finally
			{
				// Runs on every exit path, including the early returns, so a pushed capture
				// behavior is popped.
				OnLoseCapture(g, EventArgs.Empty);
			}

			return false;
		}

		public override void OnLoseCapture(Glyph g, EventArgs e)
		{
			if (m_pushedBehavior)
			{
				// Cleared before popping so a repeated call does nothing.
				m_pushedBehavior = false;
				if (BehaviorService != null)
					BehaviorService.PopBehavior(this);
			}
		}

		protected BehaviorService BehaviorService
		{
			get
			{
				// Fetched on first read and cached; if the service is unavailable it stays null
				// and is looked up again next time.
				if (m_behaviorService == null)
					m_behaviorService = (BehaviorService)m_serviceProvider.GetService(typeof(BehaviorService));
				return m_behaviorService;
			}
		}
    }
}
