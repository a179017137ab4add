/*
 * Event data naming which brush property changed, with a shared instance for changes that cover
 * every property.
 */
using System;
using System.Drawing.Drawing2D;
using Renvaren.Controls;
using System.Drawing.Imaging;
using Renvaren.Controls.ssrc;
using System.Drawing.Design;
using System.Windows.Forms;

namespace Renvaren.UIElements
{
    /// <summary>
    /// Arguments for brush change events.
    /// </summary>
	public class UIBrushEventArgs : EventArgs
	{
		private BrushProperty m_property;

		/// <summary>
		/// Reusable across events, since the constructor is the only place that sets the property.
		/// </summary>
		public static readonly UIBrushEventArgs All = new UIBrushEventArgs(BrushProperty.All);

		public UIBrushEventArgs(BrushProperty type)
		{
			this.m_property = type;
		}
		
		public BrushProperty Property
		{
			get { return m_property; }
		}
    }
}
