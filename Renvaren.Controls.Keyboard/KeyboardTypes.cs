using System;

namespace Renvaren.Controls.Keyboard
{
	/// <summary>
	/// Raised by a KeyDescriptor when it must be redrawn by the keyboard that owns it.
	/// </summary>
	public delegate void RefreshKeyRequiredEventHandler(object sender, KeyDescriptorEventArgs e);

	/// <summary>
	/// Carries the key that asks to be redrawn.
	/// </summary>
	public class KeyDescriptorEventArgs : EventArgs
	{
		private KeyDescriptor m_Key;

		public KeyDescriptorEventArgs(KeyDescriptor key)
		{
			m_Key = key;
		}

		/// <summary>
		/// The key to redraw.
		/// </summary>
		public KeyDescriptor Key
		{
			get { return m_Key; }
		}
	} //eof class KeyDescriptorEventArgs

	/// <summary>
	/// The keyboard that owns keys: it redraws all of them at once.
	/// </summary>
	internal interface IParentControl
	{
		void ForceRefresh();
	}
}
