using Renvaren.Controls.OutlookControls;
using Renvaren.ComponentModel.RuntimeBinding;
using Renvaren.ComponentModel.ModelView;



using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.Data;

namespace Renvaren.UIElements
{
}
