/*
 * Collection editor that hides every item it creates from the design surface by marking it
 * DesignTimeVisible(false). ItemType exposes the editor's item type, and EditValue passes straight
 * through to the base editor.
 */
namespace Renvaren.UIElements.Design
{
	using System;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.ComponentModel.Design;
	
	public class UIRollerCollectionEditor : CollectionEditor
	{
		public UIRollerCollectionEditor(Type type) : base (type)
		{
		}

		public Type ItemType
		{
			get { return this.CollectionItemType; }
		}
		
		protected override object CreateInstance(Type itemType)
		{
			object item = base.CreateInstance (itemType);
			if (item != null)
			{
				TypeDescriptor.AddAttributes(item, new Attribute[] {new DesignTimeVisibleAttribute(false)});
			}
			return item;
		}
		
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			object retVal = base.EditValue (context, provider, value);
			return retVal;
		}
	}
}
