using System;
using Renvaren.UIElements.Themes;
using Renvaren.UIElements.Drawing;

using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;
using Renvaren.UIElements.Design;

namespace Renvaren.UIElements
{
	/// <summary>
	/// Describes the size of one grid row or column. Value is read according to ValueType.
	/// </summary>
	[TypeConverterAttribute(typeof(GridLinePositionConverter))]
	public class GridLinePosition
	{
		GridLineValueType m_valueType;
		double m_size;
		/// <summary>
		/// m_from and m_to are internal, so they are filled in by layout code in this assembly.
		/// Location reports m_from.
		/// </summary>
		internal int m_from;
		internal int m_to;
		/// <summary>
		/// Lines are visible unless turned off through the constructor or the Visible property.
		/// </summary>
		internal bool m_visible = true;

		public GridLinePosition()
		{
			// The default constructor sets the size to 100 and leaves ValueType at its enum
			// default.
			m_size = 100;
		}
		public GridLinePosition(int size)
		{
			// Only the int overload forces Absolute. The double overloads without a type keep the
			// enum default, so 50 and 50.0 can be read differently.
			m_size = size;
			m_valueType = GridLineValueType.Absolute;
		}
		public GridLinePosition(double size)
		{
			m_size = size;
		}
		public GridLinePosition(double size, GridLineValueType valueType)
		{
			m_size = size;
			m_valueType = valueType;
		}
		public GridLinePosition(double size, GridLineValueType valueType, bool visible)
		{
			m_size = size;
			m_valueType = valueType;
			m_visible = visible;
		}
		public double Value
		{
			get { return m_size; }
			set { m_size = value; }
		}
		public GridLineValueType ValueType
		{
			get { return m_valueType; }
			set { m_valueType = value; }
		}
		public bool Visible
		{
			get { return m_visible; }
			set { m_visible = value; }
		}
		/// <summary>
		/// Gets the beginning of grid intersection
		/// </summary>
		[Browsable(false)]
		public int Location
		{
			get
			{
				return m_from;
			}
		}
	}

	/// <summary>
	/// Specifies the location of the child element in a grid.
	/// </summary>
	public struct GridLocation
	{
		/// <summary>
		/// Used as an indentifier for an empty/unused grid location.
		/// </summary>
		public static readonly GridLocation Empty = new GridLocation(-1, -1);

		int m_rowSpan;
		int m_columnSpan;
		int m_column;
		int m_row;

		/// <summary>
		/// Constructs the GridLocation.
		/// </summary>
		/// <param name="col">Column of the grid.</param>
		/// <param name="row">Row of the grid.</param>
		public GridLocation(int col, int row)
		{
			m_row = row;
			m_column = col;
			m_rowSpan = 1;
			m_columnSpan = 1;
		}

		/// <summary>
		/// Constructs the GridLocation.
		/// </summary>
		/// <param name="col">Column of the grid.</param>
		/// <param name="row">Row of the grid.</param>
		/// <param name="colSpan">The number of columns spanned by the UIElement.</param>
		/// <param name="rowSpan">The number of rows spanned by the UIElement.</param>
		public GridLocation(int col, int row, int colSpan, int rowSpan)
		{
			m_row = row;
			m_column = col;
			m_rowSpan = rowSpan;
			m_columnSpan = colSpan;
		}

		/// <summary>
		/// Specifies the index of the column containing the conrol itself.
		/// </summary>
		public int Column
		{
			get { return m_column; }
			set { m_column = value; }
		}

		/// <summary>
		/// Specifies the index of the row containing the conrol itself.
		/// </summary>
		public int Row
		{
			get { return m_row; }
			set { m_row = value; }
		}

		/// <summary>
		/// Specifies the number of rows spanned by the UIElement.
		/// </summary>
		public int RowSpan
		{
			// A stored span below 1 reads as 1. This includes the zero left by a
			// default-constructed struct.
			get { return (m_rowSpan >= 1) ? m_rowSpan : 1; }
			set { m_rowSpan = value; }
		}

		/// <summary>
		/// Specifies the number of columns spanned by the UIElement.
		/// </summary>
		public int ColumnSpan
		{
			get { return (m_columnSpan >= 1) ? m_columnSpan : 1; }
			set { m_columnSpan = value; }
		}

		/// <summary>
		/// Constructs a string representing the grid location.
		/// </summary>
		/// <returns>The string defining the location in format "x, y;xsize, ysize".</returns>
		public override string ToString()
		{
			// This prints the raw stored spans, not the clamped ones, so a default struct prints
			// "0, 0;0, 0".
			return string.Format("{0}, {1};{2}, {3}",
				m_column, m_row, m_columnSpan, m_rowSpan);
		}

		/// <summary>
		/// Determines whether the current <see cref="GridLocation"/> instance is equal to the specified location.
		/// </summary>
		/// <param name="p1">The first location to compare.</param>
		/// <param name="p2">The second location to compare.</param>
		/// <returns>
		/// <b>true</b> if the specified locations are the same; otherwise, <b>false</b>.
		/// </returns>
		public static bool operator ==(GridLocation p1, GridLocation p2)
		{
			// Equality compares the clamped spans, so spans of 0 and 1 count as equal here.
			return (p1.Row == p2.Row) && (p1.Column == p2.Column) && (p1.RowSpan == p2.RowSpan) && (p1.ColumnSpan == p2.ColumnSpan);
		}

		/// <summary>
		/// Determines whether the current <see cref="GridLocation"/> instance is not equal to the specified location.
		/// </summary>
		/// <param name="p1">The first location to compare.</param>
		/// <param name="p2">The second location to compare.</param>
		/// <returns>
		/// <b>true</b> if the specified locations are not the same; otherwise, <b>false</b>.
		/// </returns>
		public static bool operator !=(GridLocation p1, GridLocation p2)
		{
			return !(p1 == p2);
		}

		/// <summary>
		/// Determines whether the current <see cref="GridLocation"/> instance is equal to the specified location.
		/// </summary>
		/// <param name="other">The second location to compare.</param>
		/// <returns>
		/// <b>true</b> if the specified locations are the same; otherwise, <b>false</b>.
		/// </returns>
		public override bool Equals(object other)
		{
			return (other is GridLocation) && ((GridLocation)other == this);
		}

		/// <summary>
		/// Returns the hash code for current <see cref="GridLocation"/> instance.
		/// </summary>
		/// <returns>A 32-bit signed integer hash code.</returns>
		public override int GetHashCode()
		{
			// Each field is shifted by a different amount before the XOR, so swapping row and
			// column usually changes the hash. This hash reads the clamped spans, as equality does.
			return m_row ^ RotateLeft(m_column, 8) ^ RotateLeft(RowSpan, 16) ^ RotateLeft(ColumnSpan, 24);
		}

		private int RotateLeft(int value, int nBits)
		{
			// The shift amount is reduced modulo 32 to keep it within the width of an int.
			nBits %= 32;
			return (value << nBits) | (value >> (32 - nBits));
		}
	}
}
