/*
 * Adds a design-time GridLocation property to components placed directly in a grid panel, and
 * keeps one shared provider per designer host. AddRef and Release count the users of that
 * provider. The first AddRef registers it both as a host service and as an extender provider, and
 * the Release that brings the count to zero unregisters both. The property itself is read and
 * written by reflection on each component's own GridLocation member.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;
using System.Reflection;
using Renvaren.UIElements;

namespace Renvaren.UIElements.Design
{
	[ProvideProperty("GridLocation", typeof(IComponent))]
	class GridLocationExtenderProvider: IExtenderProvider
	{
		/// <summary>
		/// Starts at 1 because the AddRef that creates the provider counts as the first reference.
		/// Two AddRef calls give 2, and it takes two Release calls to reach 0 and remove the
		/// provider.
		/// </summary>
		private int m_refCount = 1;

		public GridLocationExtenderProvider()
		{
		}
		
		public bool CanExtend(object o)
		{
			IComponent component = o as IComponent;
			if (component != null && component.Site != null) {
				IDesignerHost host = component.Site.GetService(typeof(IDesignerHost)) as IDesignerHost;
				if (host != null) {
					// Only components whose designer is a UIElementDesigner whose parent element's
					// designer is a UIGridPanelDesigner get the property.
					if (host.GetDesigner(component) is UIElementDesigner d && d.ParentElement != null) {
						if (host.GetDesigner(d.ParentElement) is UIGridPanelDesigner) {
							return true;
						}
					}
				}
			}
			return false;
		}
		
		[Category("Layout Grid"), TypeConverter(typeof(GridLocationConverter))]
		public object GetGridLocation(IComponent c)
		{
			if (c != null) {
				PropertyInfo pi = c.GetType().GetProperty("GridLocation", BindingFlags.Instance|BindingFlags.Public|BindingFlags.NonPublic);
				if (pi != null) {
					return pi.GetValue(c, null);
				}
			}
			return null;
		}

		public void SetGridLocation(IComponent c, object gridLocation)
		{
			if (c != null) {
				PropertyInfo pi = c.GetType().GetProperty("GridLocation", BindingFlags.Instance|BindingFlags.Public|BindingFlags.NonPublic);
				if (pi != null) {
					pi.SetValue(c, gridLocation, null);
				}

				if (c.Site != null) {
					IDesignerHost host = c.Site.GetService(typeof(IDesignerHost)) as IDesignerHost;
					if (host != null) {
						if (host.GetDesigner(c) is UIElementDesigner d2 && d2.ParentElement != null) {
							if (host.GetDesigner(d2.ParentElement) is UIGridPanelDesigner pd) {
								// Repaints the grid panel designer so the new location shows at
								// once.
								pd.Invalidate();
							}
						}
					}
				}
			}
		}
		
		public static void AddRef(IDesignerHost host)
		{
			if (host == null)
				return;
			IExtenderProviderService ps = host.GetService(typeof(IExtenderProviderService)) as IExtenderProviderService;
			if (ps != null) {
				GridLocationExtenderProvider gep = host.GetService(typeof(GridLocationExtenderProvider)) as GridLocationExtenderProvider;
				if (gep == null) {
					gep = new GridLocationExtenderProvider();
					host.AddService(typeof(GridLocationExtenderProvider), gep, true);
					ps.AddExtenderProvider(gep);
				} else {
					gep.m_refCount++;
				}
			}
		}

		public static void Release(IDesignerHost host)
		{
			if (host == null)
				return;
			GridLocationExtenderProvider gep = host.GetService(typeof(GridLocationExtenderProvider)) as GridLocationExtenderProvider;
			if (gep != null) {
				// The guard keeps extra Release calls from driving the count below zero.
				if (gep.m_refCount > 0) {
					gep.m_refCount--;
				}
				IExtenderProviderService ps = host.GetService(typeof(IExtenderProviderService)) as IExtenderProviderService;
				if (ps != null) {
					if (gep.m_refCount == 0) {
						ps.RemoveExtenderProvider(gep);
						host.RemoveService(typeof(GridLocationExtenderProvider), true);
					}
				}
			}
		}
	}
}
