using System.Windows.Forms;
using Renvaren.ComponentModel;
using Renvaren.ComponentModel.ControlDataSource;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.UIElements.Themes;
using Renvaren.Data;
using Renvaren.Input;
using Renvaren.Controls.OutlookControls;
using System.Drawing.Drawing2D;

using Renvaren.Drawing;
using Renvaren.UIElements.Internals;
using Renvaren.UIElements.Controls;
using Renvaren.UIElements.Effects;
using Renvaren.TouchGestures;

namespace Renvaren.UIElements
{
}
