/*
 * Vertical alignment choices, and the layouts a panel can arrange its children in.
 */
using System.ComponentModel.Design;

namespace Renvaren.UIElements
{
	public enum VAlignment { Top, Center, Bottom, Stretch }
}

namespace Renvaren.UIElements.Controls
{
	public enum PanelType { Canvas, StackPanel, WrapPanel, UniformGrid, Grid }
}
