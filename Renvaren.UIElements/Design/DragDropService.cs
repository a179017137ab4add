/*
 * Routes designer drag-and-drop events to the panel designer under the drag. OnDragEnter walks
 * from the entered element up through UIElementDesigner.ParentElement until it finds a
 * UIPanelDesigner, then stores that designer as the active target. OnDragOver, OnGiveFeedback and
 * OnDragDrop forward to this target, while OnDragLeave and OnDragComplete clear it. OnDragDrop
 * itself calls OnDragComplete. Dragging is therefore true only between an enter that found a panel
 * and the end or exit of the drag. GetDragComponents pulls the dragged components out of a data
 * object, accepting them only if the target panel designer can drop every one.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Reflection;

namespace Renvaren.UIElements.Design
{
	public class DragDropService
	{
		/// <summary>
		/// Constructor
		/// </summary>
		public DragDropService(IServiceProvider serviceProvider)
		{
			m_serviceProvider = serviceProvider;
		}

		/// <summary>
		/// Dragging
		/// </summary>
		public bool Dragging
		{
			// True only when a panel designer was found on enter; a drag over elements without one
			// reports false.
			get { return this.m_activeDragPanelDesigner != null; }
		}

		/// <summary>
		/// OnDragEnter
		/// </summary>
		public virtual void OnDragEnter(IComponent element, DragEventArgs de)
		{
			IDesignerHost	host = (IDesignerHost)m_serviceProvider.GetService(typeof(IDesignerHost));
			if (host != null)
			{
				// The previous target gets its leave notice before a new target is sought, so
				// moving straight from one panel to another still closes the first.
				if (m_activeDragPanelDesigner != null)
					m_activeDragPanelDesigner.OnDragLeave(EventArgs.Empty);
				m_activeDragPanelDesigner = null;
				// Example: for a button inside a panel, the button's designer is a
				// UIElementDesigner, so the walk moves to its ParentElement, whose UIPanelDesigner
				// then receives OnDragEnter. The walk stops at an element whose designer is
				// neither kind, or at a null parent.
				while (this.m_activeDragPanelDesigner == null && element != null)
				{
					m_activeDragPanelDesigner = host.GetDesigner(element) as UIPanelDesigner;
					if (m_activeDragPanelDesigner!=null)
					{
						m_activeDragPanelDesigner.OnDragEnter(de);
						break;
					}
					UIElementDesigner parentDesigner = host.GetDesigner(element) as UIElementDesigner;
					if (parentDesigner == null)
						break;
					element = parentDesigner.ParentElement;
				}
			}
		}

		/// <summary>
		/// OnDragOver
		/// </summary>
		public virtual void OnDragOver(DragEventArgs de)
		{
			if (m_activeDragPanelDesigner!=null)
				m_activeDragPanelDesigner.OnDragOver(de);
		}

		/// <summary>
		/// OnDragLeave
		/// </summary>
		public virtual void OnDragLeave(EventArgs e)
		{
			if (m_activeDragPanelDesigner!=null)
				m_activeDragPanelDesigner.OnDragLeave(EventArgs.Empty);
			m_activeDragPanelDesigner = null;
		}

		/// <summary>
		/// OnDragDrop
		/// </summary>
		public virtual void OnDragDrop(DragEventArgs de)
		{
			if (m_activeDragPanelDesigner!=null)
				m_activeDragPanelDesigner.OnDragDrop(de);
			// A drop always ends the drag: the target receives OnDragDrop and then OnDragComplete,
			// and is then cleared.
			OnDragComplete(de);
		}

		/// <summary>
		/// OnDragComplete
		/// </summary>
		public virtual void OnDragComplete(DragEventArgs de)
		{
			if (m_activeDragPanelDesigner != null)
				m_activeDragPanelDesigner.OnDragComplete(de);
			m_activeDragPanelDesigner = null;
		}

		/// <summary>
		/// OnGiveFeedback
		/// </summary>
		public virtual void OnGiveFeedback(GiveFeedbackEventArgs e)
		{
			if (m_activeDragPanelDesigner!=null)
				m_activeDragPanelDesigner.OnGiveFeedback(e);
		}

		/// <summary>
		/// GetDragComponents
		/// </summary>
		public static IComponent[] GetDragComponents(IDataObject dataObject, UIPanelDesigner designer)
		{
			IComponent[] components = null;
			// Only data carrying the "CF_XMLCODE" format is examined; InnerData and Components are
			// read by reflection from whatever runtime type the data object has.
			if (dataObject != null && dataObject.GetDataPresent("CF_XMLCODE"))
			{
				PropertyInfo property = dataObject.GetType().GetProperty("InnerData");
				if (property != null)
				{
					object innerData = property.GetValue(dataObject, null);
					if (innerData != null)
					{
						property = innerData.GetType().GetProperty("Components");
						if (property != null)
						{
							object[] compArray = property.GetValue(innerData, null) as object[];
							if (compArray != null)
							{
								// All or nothing: an empty array, or any element that is not an
								// IComponent or that the designer refuses, makes the method return
								// null.
								bool bDragOk = compArray.Length > 0;
								foreach (object o in compArray)
								{
									if (!(o is IComponent) || !designer.CanDropComponent(o as IComponent))
									{
										bDragOk = false;
										break;
									}
								}
								if (bDragOk)
								{
									components = new IComponent[compArray.Length];
									// The copy into IComponent[] cannot fail on element type,
									// because every element was checked above.
									Array.Copy(compArray, components, compArray.Length);
								}
							}
						}
					}
				}
			}

			return components;
		}

		private IServiceProvider m_serviceProvider;
		private UIPanelDesigner m_activeDragPanelDesigner;
	}
}
