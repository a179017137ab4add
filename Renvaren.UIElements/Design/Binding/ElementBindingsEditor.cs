using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Renvaren.UIElements.Design.Binding
{
	/// <summary>
	/// Defines the user interface to edit the collection of <see cref="ElementBinding"/> objects.
	/// </summary>
	public class ElementBindingsEditor : UITypeEditor
	{
		private BindingDialog m_bindingDialog = null;

		/// <summary>
		/// Initializes a new instance of the <see cref="ElementBindingsEditor"/> class.
		/// </summary>
		public ElementBindingsEditor()
		{ }

		/// <summary>
		/// Edits the value of the specified object using the editor style indicated by the <see cref="M:System.Drawing.Design.UITypeEditor.GetEditStyle"/> method.
		/// </summary>
		/// <param name="context">An <see cref="T:System.ComponentModel.ITypeDescriptorContext"/> that indicates the context in which the editor is invoked.</param>
		/// <param name="provider">An <see cref="T:System.IServiceProvider"/> that can be used by the editor to inherit services from the user interface (UI) environment.</param>
		/// <param name="value">The object to edit.</param>
		/// <returns>
		/// The new value of the object. If the value of the object has not changed, this should return the same object it was passed.
		/// </returns>
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			if (provider != null)
			{
				// Both the editor service and the designer host are needed; without either the
				// value comes back untouched.
				IWindowsFormsEditorService edSvc = provider.GetService(typeof(IWindowsFormsEditorService)) as IWindowsFormsEditorService;
				IDesignerHost designerHost = provider.GetService(typeof(IDesignerHost)) as IDesignerHost;
                if (edSvc == null || designerHost == null)
                    return value;

				// One dialog instance is reused for every edit made through this editor.
				if (m_bindingDialog == null)
					m_bindingDialog = new BindingDialog();

				m_bindingDialog.Bindings = ((BaseCollection)value);
				m_bindingDialog.DesignerHost = designerHost;
				// Edits made in the dialog are grouped in one undoable transaction, committed only
				// if the dialog reports a change.
				using (DesignerTransaction t = designerHost.CreateTransaction())
				{
					edSvc.ShowDialog(m_bindingDialog);
					if (m_bindingDialog.Changed == true)
					{
						// Refreshing the instance makes the property grid show the changed
						// bindings.
						TypeDescriptor.Refresh(context.Instance);
						if (t != null)
							t.Commit();
						return value;
					}
					else
						t.Cancel();
				}
			}
			return value;
		}

		/// <summary>
		/// Gets the editor style used by <see cref="EditValue"/>.
		/// </summary>
		/// <param name="context">An <see cref="T:System.ComponentModel.ITypeDescriptorContext"/> that can be used to gain additional context information.</param>
		/// <returns>
		/// A <see cref="T:System.Drawing.Design.UITypeEditorEditStyle"/> value that indicates the style of editor used by <see cref="M:System.Drawing.Design.UITypeEditor.EditValue"/>
		/// </returns>
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.Modal;
		}
	}
}
