using Renvaren.UIElements.Themes;
using Renvaren.Drawing;
using Renvaren.UIElements.Design.Behavior;
namespace Renvaren.UIElements
{
}
