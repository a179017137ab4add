/*
 * Collection editor for bar items that marks each item it creates as not design-time visible and
 * exposes the item type publicly.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;

namespace Renvaren.UIElements.Design
{
    public class UIBarItemCollectionEditor : CollectionEditor
    {
        public UIBarItemCollectionEditor(Type type)
            : base(type) { }

        /// <summary>
        /// Exposes the protected CollectionItemType to outside callers.
        /// </summary>
        public Type ItemType
        {
            get { return this.CollectionItemType; }
        }

        protected override object CreateInstance(Type itemType)
        {
            var instance = base.CreateInstance(itemType);
            if (instance != null)
            {
                // TypeDescriptor.AddAttributes attaches the attribute to this instance only,
                // without changing the item type.
                TypeDescriptor.AddAttributes(instance, new Attribute[] { new DesignTimeVisibleAttribute(false) });
            }
            return instance;
        }
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            var retVal = base.EditValue(context, provider, value);
            return retVal;
        }        
    }
}
