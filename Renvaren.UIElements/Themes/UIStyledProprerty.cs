using System.ComponentModel;
using Renvaren.UIElements.Themes;

namespace Renvaren.UIElements.Themes
{
	/// <summary>
	/// Represents default styled property, corresponding to simple (.NET) CLR property 
	/// </summary>
	public class UIStyledProperty
	{
		private GetValueHandler m_getHandler;
		private SetValueHandler m_setHandler;
		/// <summary>
		/// Creates Styled property, with default values
		/// </summary>
		public UIStyledProperty()
		{
			m_getHandler = null;
			m_setHandler = null;
		}
		/// <summary>
		/// Creates Styled property, with custom set value handler
		/// </summary>
		public UIStyledProperty(SetValueHandler setHandler)
			: this(null, setHandler)
		{
		}
		/// <summary>
		/// Creates Styled property, with defines custom get and set value handlers.
		/// </summary>
		public UIStyledProperty(GetValueHandler getHandler, SetValueHandler setHandler)
		{
			m_getHandler = getHandler;
			m_setHandler = setHandler;
		}
		/// <summary>
		/// Gets the value of the component's property.
		/// </summary>
		/// <param name="component">The target object for this operation. </param>
		/// <param name="pd">property decsription</param>
		public virtual object GetValue(object component, PropertyDescriptor pd)
		{
			// With no get handler the value is always null, whatever the component holds.
			if (m_getHandler != null)
			{
				return m_getHandler(component);
			}
			return null;
		}
		/// <summary>
		/// Sets the value of the component's property.
		/// </summary>
		/// <param name="component">The target object for this operation. </param>
		/// <param name="value">value to be set</param>
		/// <param name="pd">property decsription</param>
		public virtual void SetValue(object component, object value, PropertyDescriptor pd)
		{
			// With no set handler the call does nothing, so writes are silently dropped;
			// HasSetHandler lets callers tell.
			if (m_setHandler != null)
			{
				m_setHandler(component, value);
			}
		}
		/// <summary>
		/// Indicates that styled property need property descriptor in order to perform SetValue / GetValue operation.
		/// </summary>
		public virtual bool RequirePropertyDescriptor
		{
			get
			{
				// Handler-based properties work without a descriptor, so pd may be null here.
				return false;
			}
		}
		internal bool HasSetHandler
		{
			get
			{
				return m_setHandler != null;
			}
		}
	}
	/// <summary>
	/// Represents default styled property
	/// </summary>
	public class UISDefaultStyledProperty : UIStyledProperty
	{
		/// <summary>
		/// Creates UIStyled Property, with default values
		/// </summary>
		public UISDefaultStyledProperty() : base() { }
		/// <summary>
		/// Reads through the descriptor; a null pd gives null instead of throwing.
		/// </summary>
		public override object GetValue(object component, PropertyDescriptor pd)
		{
			if (pd != null)
			{
				return pd.GetValue(component);
			}
			return null;
		}
		/// <summary>
		/// A null pd makes the write a no-op.
		/// </summary>
		public override void SetValue(object component, object value, PropertyDescriptor pd)
		{
			if (pd != null)
			{
				pd.SetValue(component, value);
			}
		}
		public override bool RequirePropertyDescriptor
		{
			get
			{
				// Tells callers they must supply a PropertyDescriptor, since without one get and
				// set do nothing.
				return true;
			}
		}
	}
}
