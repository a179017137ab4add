using System.Windows.Forms;
using System.Drawing;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Windows.Forms.Design.Behavior;
using System.Drawing.Design;
using Renvaren.UIElements;
using Renvaren.UIElements.Design.Binding;
using Renvaren.UIElements.Design.Behavior;

namespace Renvaren.UIElements.Design
{
	/// <summary>
	///  Supports a designer for controls that can be sized but which have no user interface of their own.
	/// </summary>
	public class UIUniformGridDesigner : UIPanelDesigner
	{
		/// <summary>
		/// Create a designer for the specified component.
		/// </summary>
		public UIUniformGridDesigner() : base()
		{
		}

		/// <summary>
		/// Paints the grid cell separators and the base adornments.
		/// </summary>
		/// <param name="pe">The paint event data.</param>
		protected internal override void OnPaintAdornments(PaintEventArgs pe)
		{
			if (this.Component != null && this.Component.Site != null)
			{
				int columns = this.Columns;
				int rows = this.Rows;
				// A 1x1 grid has no inner separators, so nothing is drawn.
				if (columns > 1 || rows > 1)
				{
					Point scrollPosition = this.ScrollPosition;
					Rectangle rectangle = this.ContentRectangle;
					Size size = this.DocumentSize;
					// Cells span the larger of document and visible area; for example a 300 wide
					// document over 3 columns gives 100 pixel cells, with lines at 100 and 200
					// minus the scroll offset.
					int width = (size.Width < rectangle.Width ? rectangle.Width : size.Width) / columns;
					int height = (size.Height < rectangle.Height ? rectangle.Height : size.Height) / rows;
					for (int i = 1; i < columns; i++)
					{
						int x = rectangle.Left + width * i - scrollPosition.X;
						// Lines scrolled left of the content are skipped; once one passes the
						// right edge, the rest lie further out, so the loop stops.
						if (x >= rectangle.Left)
						{
							if (x > rectangle.Right)
								break;
							pe.Graphics.DrawLine(this.PaddingPen, x, rectangle.Top, x, rectangle.Bottom);
						}
					}
					for (int j = 1; j < rows; j++)
					{
						int y = rectangle.Top + height * j - scrollPosition.Y;
						if (y >= rectangle.Top)
						{
							if (y > rectangle.Bottom)
								break;
							pe.Graphics.DrawLine(this.PaddingPen, rectangle.Left, y, rectangle.Right, y);
						}
					}
				}
			}
			base.OnPaintAdornments(pe);
		}

		/// <summary>
		/// Gets the number of columns that are displayed by the grid.
		/// </summary>
		public int Columns
		{
			get
			{
				PropertyDescriptor prop = TypeDescriptor.GetProperties(Component)["Columns"];
				// A component without the property is treated as a single column, which also keeps
				// the division above from being by zero.
				return prop == null ? 1 : (int) prop.GetValue(Component);
			}
		}

		/// <summary>
		/// Gets the number of rows that are displayed by the grid.
		/// </summary>
		public int Rows
		{
			get
			{
				PropertyDescriptor prop = TypeDescriptor.GetProperties(Component)["Rows"];
				return prop == null ? 1 : (int) prop.GetValue(Component);
			}
		}
	}
}
