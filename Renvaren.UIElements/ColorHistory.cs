/*
 * Keeps a fixed-capacity list of colors with the newest at the end. Add either swaps an existing
 * color into the last filled slot, appends a new one, or, once full, drops the oldest. Get reads
 * by index.
 */
using System.Drawing;

namespace Renvaren.UIElements
{
	class ColorHistory
	{
		int m_historyCount;
		int m_lastIndex;

		Color[] m_colors;

		public ColorHistory(int maxCount)
		{
			m_historyCount = maxCount;
			m_lastIndex = 0;
			m_colors = new Color[m_historyCount];
		}

		public void Add(Color col, bool bSetAsFirstIfExist)
		{
			int i;
			for (i = 0; i < m_lastIndex; i++)
			{
				if (m_colors[i] == col)
				{
					if (bSetAsFirstIfExist)
					{
						col = m_colors[m_lastIndex - 1];
						m_colors[m_lastIndex - 1] = m_colors[i];
						m_colors[i] = col;
					}
					return;
				}
			}
			if (m_lastIndex < m_historyCount)
			{
				m_colors[m_lastIndex++] = col;
				return;
			}

			// The history is full. Every entry moves one slot toward the front, discarding index
			// 0, so the new color takes the last slot.
			for (int j = 1; j < m_historyCount; j++)
			{
				m_colors[j - 1] = m_colors[j];
			}
			m_colors[m_lastIndex - 1] = col;
		}

		public Color Get(int i)
		{
			if (i >= 0 && i < m_historyCount)
				return m_colors[i];

			return Color.Empty;
		}

		public int Count
		{
			get
			{
				return m_lastIndex;
			}
		}
	}
}
