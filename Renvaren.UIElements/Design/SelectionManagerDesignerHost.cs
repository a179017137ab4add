/*
 * Wraps an existing designer host and forwards part of its surface to it: designer lookup, the
 * InTransaction flag, the TransactionClosed event, and adding or removing service instances.
 * RootComponent is redirected, so when the wrapped host's root has a UIElementDesigner, that
 * designer's ElementContainer is reported as the root instead. GetService answers IDesignerHost
 * requests with the wrapper itself and sends every other service type to the wrapped host, so code
 * that resolves the host through this provider sees the redirected root.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace Renvaren.UIElements.Design
{
	class SelectionManagerDesignerHost : IDesignerHost, IServiceContainer, IServiceProvider
	{
		/// <summary>
		/// The wrapped host that every forwarding member reads; the constructor does not check it,
		/// so a null host only shows up as a NullReferenceException on the first forwarded call.
		/// </summary>
		private IDesignerHost m_designerHost;
		public SelectionManagerDesignerHost(IDesignerHost designerHost)
		{
			m_designerHost = designerHost;
		}

		#region IDesignerHost Members

		void System.ComponentModel.Design.IDesignerHost.Activate()
		{
			throw new Exception("The method or operation is not implemented.");
		}

		event EventHandler System.ComponentModel.Design.IDesignerHost.Activated
		{
			add { throw new Exception("The method or operation is not implemented."); }
			remove { throw new Exception("The method or operation is not implemented."); }
		}

		System.ComponentModel.IContainer System.ComponentModel.Design.IDesignerHost.Container
		{
			get { throw new Exception("The method or operation is not implemented."); }
		}

		IComponent System.ComponentModel.Design.IDesignerHost.CreateComponent(Type componentClass, string name)
		{
			throw new Exception("The method or operation is not implemented.");
		}

		IComponent System.ComponentModel.Design.IDesignerHost.CreateComponent(Type componentClass)
		{
			throw new Exception("The method or operation is not implemented.");
		}


		DesignerTransaction System.ComponentModel.Design.IDesignerHost.CreateTransaction(string description)
		{
			throw new Exception("The method or operation is not implemented.");
		}


		DesignerTransaction System.ComponentModel.Design.IDesignerHost.CreateTransaction()
		{
			throw new Exception("The method or operation is not implemented.");
		}


		event EventHandler System.ComponentModel.Design.IDesignerHost.Deactivated
		{
			add { throw new Exception("The method or operation is not implemented."); }
			remove { throw new Exception("The method or operation is not implemented."); }
		}


		void System.ComponentModel.Design.IDesignerHost.DestroyComponent(IComponent component)
		{
			throw new Exception("The method or operation is not implemented.");
		}


		/// <summary>
		/// Designers are looked up on the wrapped host, so a component resolves to the same
		/// designer with or without the wrapper.
		/// </summary>
		IDesigner System.ComponentModel.Design.IDesignerHost.GetDesigner(IComponent component)
		{
			return m_designerHost.GetDesigner(component);
		}


		Type System.ComponentModel.Design.IDesignerHost.GetType(string typeName)
		{
			throw new Exception("The method or operation is not implemented.");
		}


		/// <summary>
		/// Transaction state is read straight from the wrapped host; this wrapper opens no
		/// transactions of its own.
		/// </summary>
		bool System.ComponentModel.Design.IDesignerHost.InTransaction
		{
			get { return m_designerHost.InTransaction; }
		}


		event EventHandler System.ComponentModel.Design.IDesignerHost.LoadComplete
		{
			add { throw new Exception("The method or operation is not implemented."); }
			remove { throw new Exception("The method or operation is not implemented."); }
		}


		bool System.ComponentModel.Design.IDesignerHost.Loading
		{
			get { throw new Exception("The method or operation is not implemented."); }
		}

		/// <summary>
		/// Example: if the wrapped root is an element whose designer is a UIElementDesigner, its
		/// ElementContainer is returned; if the root is null or its designer is of any other type,
		/// the wrapped host's own root is returned unchanged.
		/// </summary>
		IComponent System.ComponentModel.Design.IDesignerHost.RootComponent
		{
			get
			{
				IComponent containedElement = m_designerHost.RootComponent;
				if (containedElement != null)
				{
					UIElementDesigner containerElementDesigner = m_designerHost.GetDesigner(containedElement) as UIElementDesigner;
					if (containerElementDesigner != null)
					{
						return containerElementDesigner.ElementContainer;
					}
				}
				return m_designerHost.RootComponent;
			}
		}


		string System.ComponentModel.Design.IDesignerHost.RootComponentClassName
		{
			get { throw new Exception("The method or operation is not implemented."); }
		}


		event DesignerTransactionCloseEventHandler System.ComponentModel.Design.IDesignerHost.TransactionClosed
		{
			// Handlers are attached to the wrapped host's event itself, so they fire for that
			// host's transactions and must be removed with the same delegate.
			add { m_designerHost.TransactionClosed += value; }
			remove { m_designerHost.TransactionClosed -= value; }
		}


		event DesignerTransactionCloseEventHandler System.ComponentModel.Design.IDesignerHost.TransactionClosing
		{
			add { throw new Exception("The method or operation is not implemented."); }
			remove { throw new Exception("The method or operation is not implemented."); }
		}


		string System.ComponentModel.Design.IDesignerHost.TransactionDescription
		{
			get { throw new Exception("The method or operation is not implemented."); }
		}


		event EventHandler System.ComponentModel.Design.IDesignerHost.TransactionOpened
		{
			add { throw new Exception("The method or operation is not implemented."); }
			remove { throw new Exception("The method or operation is not implemented."); }
		}


		event EventHandler System.ComponentModel.Design.IDesignerHost.TransactionOpening
		{
			add { throw new Exception("The method or operation is not implemented."); }
			remove { throw new Exception("The method or operation is not implemented."); }
		}

		#endregion

		#region IServiceContainer Members

		void IServiceContainer.AddService(Type serviceType, ServiceCreatorCallback callback, bool promote)
		{
			throw new Exception("The method or operation is not implemented.");
		}

		void IServiceContainer.AddService(Type serviceType, ServiceCreatorCallback callback)
		{
			throw new Exception("The method or operation is not implemented.");
		}

		/// <summary>
		/// The cast requires the wrapped host to also implement IServiceContainer; otherwise this
		/// throws InvalidCastException.
		/// </summary>
		void IServiceContainer.AddService(Type serviceType, object serviceInstance, bool promote)
		{
			((IServiceContainer)m_designerHost).AddService(serviceType, serviceInstance, promote);
		}

		void IServiceContainer.AddService(Type serviceType, object serviceInstance)
		{
			((IServiceContainer)m_designerHost).AddService(serviceType, serviceInstance);
		}

		void IServiceContainer.RemoveService(Type serviceType, bool promote)
		{
			throw new Exception("The method or operation is not implemented.");
		}

		/// <summary>
		/// Removal goes to the wrapped host's container, the same one the instance overloads of
		/// AddService add to.
		/// </summary>
		void IServiceContainer.RemoveService(Type serviceType)
		{
			((IServiceContainer)m_designerHost).RemoveService(serviceType);
		}

		#endregion

		#region IServiceProvider Members

		object IServiceProvider.GetService(Type serviceType)
		{
			// Returning the wrapper for IDesignerHost keeps callers that fetch the host through
			// this provider on the redirected RootComponent; any other type, IServiceContainer
			// included, is resolved by the wrapped host.
			if (serviceType == typeof(IDesignerHost))
			{
				return this;
			}
			return this.m_designerHost.GetService(serviceType);
		}
		#endregion
	}
}
