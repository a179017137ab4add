using System.Drawing.Drawing2D;
using System.Drawing.Design;

using Renvaren.Controls.OutlookControls;
using Renvaren.ComponentModel;
using Renvaren.ComponentModel.ControlDataSource;
using Renvaren.ComponentModel.XmlSerialization;

using Renvaren.Input;
using Renvaren.UIElements.Effects;
using Renvaren.UIElements.Internals;
using Renvaren.UIElements.Themes;
using Renvaren.TouchGestures;


using Renvaren.UIElements.Properties;
using Renvaren.UIElements.Controls;
using Renvaren.Drawing;

namespace Renvaren.UIElements
{
}
