/*
 * Declares the handler signature for option section events, taking the sender and a
 * UIOptionSectionEventArgs.
 */
using Renvaren.Data;
using Renvaren.Input;
using Renvaren.ComponentModel;
using Renvaren.ComponentModel.XmlSerialization;
using Renvaren.TouchGestures;


namespace Renvaren.UIElements
{ 
	public delegate void UIOptionSectionEventHandler(object sender, UIOptionSectionEventArgs e);
}
