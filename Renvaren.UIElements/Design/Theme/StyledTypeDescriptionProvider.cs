/*
 * Attaches a per-instance TypeDescriptionProvider that hands out a StyledTypeDescriptor built with
 * a DesignStyle, and detaches it when the instance or the design surface goes away.
 * RegisterInstance filters out value types and non-enumerable types from the core library
 * assembly, and consults a static reference-keyed table of instance-to-host pairs to avoid
 * registering twice for the same host. The constructor records the instance in that table and
 * hooks LoadComplete or the root's Disposed, plus ComponentRemoved; UnregisterInstance undoes
 * those hooks, removes the provider and clears the entry.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace Renvaren.UIElements.Design.Theme
{
	public class StyledTypeDescriptionProvider : TypeDescriptionProvider
	{
		/// <summary>
		/// Must supply an IDesignerHost: the constructor casts and dereferences it without a null
		/// check.
		/// </summary>
		IServiceProvider m_serviceProvider;
		/// <summary>
		/// Built once on first request and returned for every later call.
		/// </summary>
		ICustomTypeDescriptor m_customTypeDescriptor = null;
		private object m_instance = null;
		private DesignStyle m_propertyStyle = null;

		public StyledTypeDescriptionProvider(TypeDescriptionProvider baseProvider, IServiceProvider serviceProvider,
			object instance, DesignStyle propertyStyle)
			: base(baseProvider)
		{
			m_serviceProvider = serviceProvider;
			m_propertyStyle = propertyStyle;

			IDesignerHost designerHost = (IDesignerHost)m_serviceProvider.GetService(typeof(IDesignerHost));
			// While the host is loading, the Disposed hook on the root is deferred to
			// OnLoadComplete.
			if (designerHost.Loading)
			{
				designerHost.LoadComplete += new EventHandler(OnLoadComplete);
			}
			else
			{
				designerHost.RootComponent.Disposed += new EventHandler(UnregisterInstance);
			}

			IComponentChangeService changeService = (IComponentChangeService)m_serviceProvider.GetService(typeof(IComponentChangeService));
			if (changeService != null)
			{
				changeService.ComponentRemoved += new ComponentEventHandler(OnComponentRemoved);
			}

			m_instance = instance;
			if (!instance.GetType().IsValueType)
			{
				// Removing first lets Add replace an earlier host for the same instance, since
				// Hashtable.Add throws on an existing key.
				if (m_instanceGuard.Contains(instance))
				{
					m_instanceGuard.Remove(instance);
				}
				m_instanceGuard.Add(instance, designerHost);
			}
		}

		public override object CreateInstance(IServiceProvider provider, Type objectType, Type[] argTypes, object[] args)
		{
			return null;
		}

		public override ICustomTypeDescriptor GetTypeDescriptor(Type objectType, object instance)
		{
			if (m_customTypeDescriptor == null)
			{
				// Later calls with another objectType or instance still get this first descriptor.
				ICustomTypeDescriptor baseDescriptor = base.GetTypeDescriptor(objectType, instance);   // Base.
				m_customTypeDescriptor = new StyledTypeDescriptor(baseDescriptor, m_serviceProvider, m_propertyStyle);
			}
			return m_customTypeDescriptor;
		}

		private void OnLoadComplete(object sender, EventArgs e)
		{
			IDesignerHost designerHost = (IDesignerHost)m_serviceProvider.GetService(typeof(IDesignerHost));
			// A new delegate over the same target and method compares equal, so this removes the
			// subscription made in the constructor.
			designerHost.LoadComplete -= new EventHandler(OnLoadComplete);
			designerHost.RootComponent.Disposed += new EventHandler(UnregisterInstance);
		}

		private void OnComponentRemoved(object sender, ComponentEventArgs e)
		{
			if (m_instance != null)
			{
				if (object.ReferenceEquals(e.Component, m_instance))
				{
					UnregisterInstance(this, new EventArgs());
				}
			}
		}

		void UnregisterInstance(object sender, EventArgs e)
		{
			if (m_instance != null)
			{
				IDesignerHost designerHost = (IDesignerHost)m_serviceProvider.GetService(typeof(IDesignerHost));
				if (designerHost != null && designerHost.RootComponent != null)
				{
					designerHost.RootComponent.Disposed -= new EventHandler(UnregisterInstance);
				}
				IComponentChangeService changeService = (IComponentChangeService)m_serviceProvider.GetService(typeof(IComponentChangeService));
				if (changeService != null)
				{
					changeService.ComponentRemoved -= new ComponentEventHandler(OnComponentRemoved);
				}
				// Clearing m_instance afterwards makes repeated calls, from Disposed and
				// ComponentRemoved, no-ops.
				TypeDescriptor.RemoveProvider(this, m_instance);
				m_instanceGuard.Remove(m_instance);
				m_instance = null;
				m_propertyStyle = null;
				m_customTypeDescriptor = null;
			}
		}

		/// <summary>
		/// Compares by reference, so two distinct objects that are Equals stay separate keys.
		/// </summary>
		class ReferenceKeyComparer : IEqualityComparer
		{
			public int GetHashCode(object obj)
			{
				return obj.GetHashCode();
			}

			bool IEqualityComparer.Equals(object a, object b)
			{
				return object.ReferenceEquals(a, b);
			}
		}

		static Hashtable m_instanceGuard = new Hashtable(new ReferenceKeyComparer());
		public static void RegisterInstance(object instance, IServiceProvider serviceProvider, DesignStyle propertyStyle)
		{
			if (instance != null)
			{
				Type objectType = instance.GetType();
				if (objectType.IsValueType || objectType.IsPrimitive || objectType.IsEnum)
				{
					return;
				}

				// A string or a List<T> still passes because both are IEnumerable.
				if (objectType.Assembly.FullName == typeof(int).Assembly.FullName
					&& !(instance is IEnumerable))
				{
					return;
				}

				if (!instance.GetType().IsValueType)
				{
					// An instance already registered is skipped when no host is found, when it is
					// the same host, or when the stored host is null; a different host gets
					// another provider.
					if (m_instanceGuard.ContainsKey(instance))
					{
						if (serviceProvider == null)
						{
							return;
						}

						IDesignerHost designerHost = (IDesignerHost)serviceProvider.GetService(typeof(IDesignerHost));
						if (designerHost == null)
						{
							return;
						}
						if ((object)designerHost == m_instanceGuard[instance])
						{
							return;
						}
						if (m_instanceGuard[instance] == null)
						{
							return;
						}
					}
				}

				if (objectType.IsClass)
				{
					TypeDescriptionProvider baseProvider = TypeDescriptor.GetProvider(instance);
					StyledTypeDescriptionProvider styledProvider = new StyledTypeDescriptionProvider(baseProvider, serviceProvider, instance, propertyStyle);
					TypeDescriptor.AddProvider(styledProvider, instance);
				}
			}
		}
	}
}
