// Stands in for DevExpress: XtraMessageBox shows a WinForms MessageBox and returns its answer (own small code).
// Test hook: set XtraMessageBox.TestAnswer (Func<string, DialogResult>, gets the message text) to answer every box
// without a person; leave it null in the program.
using System;
using System.Windows.Forms;

namespace DevExpress.XtraEditors
{
    /// <summary>
    /// Shows a message box and returns the answer. Test hook: when XtraMessageBox.TestAnswer is set,
    /// no box is shown; it is called with the message text and its result is returned.
    /// </summary>
    public static partial class XtraMessageBox
    {
        /// <summary>Tests only: answers every message box without a person (null = show the box).</summary>
        public static Func<string, DialogResult> TestAnswer;

        public static DialogResult Show(string text) { return Show(text, "", MessageBoxButtons.OK, MessageBoxIcon.None); }
        public static DialogResult Show(string text, string caption) { return Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.None); }
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) { return Show(text, caption, buttons, MessageBoxIcon.None); }
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            var hook = TestAnswer;
            if (hook != null) return hook(text);
            return MessageBox.Show(text, caption, buttons, icon);
        }
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
        {
            var hook = TestAnswer;
            if (hook != null) return hook(text);
            return MessageBox.Show(text, caption, buttons, icon, defaultButton);
        }
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            var hook = TestAnswer;
            if (hook != null) return hook(text);
            return MessageBox.Show(owner, text, caption, buttons, icon);
        }
    }
}
