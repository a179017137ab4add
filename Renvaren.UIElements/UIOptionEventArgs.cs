using System.Drawing.Drawing2D;

using Renvaren.Controls.OutlookControls;
using Renvaren.ComponentModel;
using Renvaren.ComponentModel.ControlDataSource;


using Renvaren.Data;
using Renvaren.Input;
using Renvaren.UIElements.Themes;

using Renvaren.TouchGestures;

using Renvaren.Drawing;

namespace Renvaren.UIElements
{
}
