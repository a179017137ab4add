/*
 * A UIBrush that also stores a corner radius and which corners to round. Equals and Copy handle
 * these two fields first and then defer to the base brush.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace Renvaren.UIElements {

	/// <summary>
	/// UIRoundedBrush
	///
	/// Represents the brush used to paint the element. Supports rounded corners.
	/// </summary>
	public class UIRoundedBrush : UIBrush {
		short m_cornerRadius = 0;
		Renvaren.Drawing.RoundedCornerStyles m_cornerStyle = Renvaren.Drawing.RoundedCornerStyles.All;

		/// <summary>
		/// Defaults are radius 0 with all corners selected, so corners stay square until a radius
		/// is set.
		/// </summary>
		public UIRoundedBrush() { }

		public UIRoundedBrush(Color bkgColor)
			: base(bkgColor) {
		}

		public UIRoundedBrush(short borderThickness, short cornerRadius)
			: base(borderThickness) {
			m_cornerRadius = cornerRadius;
		}

		public UIRoundedBrush(Color bkgColor, Color borderColor, int borderThickness)
			: base(bkgColor, borderColor, borderThickness) {
		}

		public UIRoundedBrush(Image image)
			: base(image) { }

		public UIRoundedBrush(Renvaren.Drawing.GradientColor gradient)
			: base(gradient) {
		}

		public bool Equals(UIRoundedBrush src) {
			if (src == null || m_cornerStyle != src.m_cornerStyle ||
					m_cornerRadius != src.m_cornerRadius)
				return false;
			
			if (!base.Equals(src))
				return false;

			return true;
		}

		/// <summary>
		/// Unlike Equals, which returns false for a null src, Copy throws NullReferenceException on
		/// null.
		/// </summary>
		public void Copy(UIRoundedBrush src) {
			m_cornerStyle = src.m_cornerStyle;
			m_cornerRadius = src.m_cornerRadius;
			base.Copy(src);
		}

		#region Public Properties

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		internal int RoundedCornerRadius {
			get { return m_cornerRadius; }
			set {
				// The int is cast to short, so 40000 wraps to -25536, which GetCornerRoundRadius
				// then reports as 0.
				if (m_cornerRadius != (short)value) {
					m_cornerRadius = (short)value;
				}
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		internal Renvaren.Drawing.RoundedCornerStyles RoundedCornerStyles {
			get { return m_cornerStyle; }
			set {
				if (m_cornerStyle != value) {
					m_cornerStyle = value;
				}
			}
		}

		/// <summary>
		/// Radius 5 with style None gives 0, and radius 5 with style All gives 5.
		/// </summary>
		internal int GetCornerRoundRadius {
			get {
				// 0 means we are not rounding corners
				if (m_cornerRadius <= 0 || m_cornerStyle == Renvaren.Drawing.RoundedCornerStyles.None)
					return 0;

				return m_cornerRadius;
			}
		}

		#endregion
	}
}
