/*
 * Design-time support for a grid panel: it draws the column and row boundaries over the panel,
 * seeds a new panel with a two-by-two grid, and turns the drop point of a new child into a grid
 * cell. Columns and Rows are read through TypeDescriptor, and the line objects' Location values
 * and the panel's SetGridPosition method are reached by reflection. Initialize subscribes to
 * component changes and takes a reference on the location extender provider, and Dispose undoes
 * both. While subscribed, a change to Columns or Rows triggers a repaint.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;
using System.Drawing.Design;

namespace Renvaren.UIElements.Design 
{
	public class UIGridPanelDesigner : UIPanelDesigner
	{	
		public UIGridPanelDesigner()
		{
		}


		/// <summary>
		/// Undoes what Initialize set up, and only on an explicit dispose, so the change handler
		/// and the provider reference don't outlive the designer.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{				
				if (this.ComponentChangeService != null)
					this.ComponentChangeService.ComponentChanged -= new ComponentChangedEventHandler(this.OnComponentChanged);
				if (this.DesignerHost != null)
					GridLocationExtenderProvider.Release(this.DesignerHost);
			}
			base.Dispose(disposing);
		}

		public override void Initialize(IComponent component)
		{
			base.Initialize (component);

			if (this.DesignerHost != null)
				GridLocationExtenderProvider.AddRef(this.DesignerHost);
			if (this.ComponentChangeService != null)
				this.ComponentChangeService.ComponentChanged += new ComponentChangedEventHandler(this.OnComponentChanged);
		}

		public override void InitializeNewComponent(IDictionary defaultValues)
		{
			base.InitializeNewComponent (defaultValues);
		
			// Only a panel with no columns and no rows is seeded, so a component that arrives with
			// a grid already defined keeps it.
			if (this.Rows != null && this.Rows.Count == 0 && this.Columns != null && this.Columns.Count == 0)
				this.CreateEmptyGrid();
		}

		protected internal override void OnPaintAdornments(PaintEventArgs pe)
		{
			if (this.Component != null && this.Component.Site != null)
			{	
				IList columns = this.Columns;
				IList rows = this.Rows;
				if (columns != null && rows != null)
				{
					Point scrollPos = this.ScrollPosition;
					Rectangle content = this.ContentRectangle;
					// Index 0 is skipped, so no line is drawn for the first boundary. The loop
					// breaks at the first line past the right edge, which assumes Locations rise
					// with the index.
					for (int i = 1; i < columns.Count; i++)
					{
						int x = (int)ReflectionHelper.GetProperty(columns[i], "Location") - scrollPos.X;
						if (x >= content.Left)
						{
							if (x > content.Right)
								break;
							pe.Graphics.DrawLine(this.PaddingPen, content.Left + x, content.Top, content.Left + x, content.Bottom);
						}
					}
					for (int i = 1; i < rows.Count; i++)
					{
						int y = (int)ReflectionHelper.GetProperty(rows[i], "Location") - scrollPos.Y;
						if (y >= content.Top)
						{
							if (y > content.Bottom)
								break;
							pe.Graphics.DrawLine(this.PaddingPen, content.Left, content.Top + y, content.Right, content.Top + y);
						}
					}
				}
			}
			base.OnPaintAdornments (pe);
		}

		internal override void AddElement(IComponent newChild, IDictionary defaultValues, bool applyDefaults)
		{
			bool hasLocation = (defaultValues != null && defaultValues.Contains("Location"));

			// The cell is set before base.AddElement runs, and only when defaults are applied and
			// they carry a drop Location.
			if (applyDefaults)
			{
				if (hasLocation)
				{
					Point location = (Point)defaultValues["Location"];
					Point gridLocation = this.GetGridLocation(location);

					// The element type is looked up in the assembly that defines the Columns
					// collection, so that SetGridPosition is matched by its exact parameter types.
					Type elementType = this.Columns.GetType().Assembly.GetType("Renvaren.UIElements.UIElement");
					ReflectionHelper.InvokeMethod(this.Component, "SetGridPosition", new Type[]{elementType, typeof(int), typeof(int)}, new object[]{newChild, gridLocation.X, gridLocation.Y});
				}
			}
			base.AddElement (newChild, defaultValues, applyDefaults);
		}

		private void CreateEmptyGrid()
		{
			if (this.Component != null)
			{
				Type type = this.Columns.GetType().Assembly.GetType("Renvaren.UIElements.GridLinePosition");
				if (type != null)
				{
					// Two lines in each direction give a single cell. If the line type can't be
					// found, the grid stays empty.
					object column = TypeDescriptor.CreateInstance(this.DesignerHost, type, new Type[0], new Type[0]);
					this.Columns.Add(column);
					column = TypeDescriptor.CreateInstance(this.DesignerHost, type, new Type[0], new Type[0]);
					this.Columns.Add(column);
					object row = TypeDescriptor.CreateInstance(this.DesignerHost, type, new Type[0], new Type[0]);
					this.Rows.Add(row);
					row = TypeDescriptor.CreateInstance(this.DesignerHost, type, new Type[0], new Type[0]);
					this.Rows.Add(row);
				}
			}
		}

		private Point GetGridLocation(Point location)
		{
			Point gridLocation = Point.Empty;
			if (this.Component != null && this.Component.Site != null)
			{		
				IList columns = this.Columns;
				IList rows = this.Rows;
				if (columns != null && rows != null)
				{		
					// A cell index is the last line whose Location does not exceed the point. For
					// columns at 0, 50 and 120 and X = 80, i = 1 sets 1 and i = 2 breaks, giving
					// column 1. X = 10 breaks at once and gives 0. Without a site the result is
					// (0, 0).
					for (int i = 1; i < columns.Count; i++)
					{
						int x = (int)ReflectionHelper.GetProperty(columns[i], "Location");
						if (x > location.X)
							break;
						gridLocation.X = i;
					}
					for (int i = 1; i < rows.Count; i++)
					{
						int y = (int)ReflectionHelper.GetProperty(rows[i], "Location");
						if (y > location.Y)
							break;
						gridLocation.Y = i;
					}
				}
			}
			return gridLocation;
		}
		private void OnComponentChanged(object sender, ComponentChangedEventArgs e)
		{
			if (e.Component == this.Component && e.Member != null)
			{
				// Repaints so the adornment lines follow edits to the grid definition.
				if (e.Member.Name == "Columns" || e.Member.Name == "Rows")
					this.Invalidate();
			}
		}

		public IList Columns
		{
			get 
			{
				// Returns null when the component exposes no Columns property; Rows below works
				// the same way.
				PropertyDescriptor prop = TypeDescriptor.GetProperties(this.Component)["Columns"];
				if (prop != null)
					return (IList)prop.GetValue(this.Component);
				else return null;
			}
		}
		public IList Rows
		{
			get 
			{
				PropertyDescriptor prop = TypeDescriptor.GetProperties(this.Component)["Rows"];
				if (prop != null)
					return (IList)prop.GetValue(this.Component);
				else return null;
			}
		}

	}
}
