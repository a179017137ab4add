/*
 * Keeps MenuItem25_Click attached only to the menu item currently held: assigning a new item
 * unhooks the handler from the old one and hooks it to the new one.
 */
using System;
using System.Data.SqlClient;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;

namespace TORLERIO
{
    public partial class frm_stok_karlilik_analizli : XtraForm
    {
        internal virtual MenuItem MenuItem25
        {
            get
            {
                return _MenuItem25;
            }
            set
            {
                EventHandler obj = MenuItem25_Click;
                var existing = _MenuItem25;
                // Skipped when no item was held before, such as on first assignment.
                if (existing != null)
                    existing.Click -= obj;
                _MenuItem25 = value;
                existing = _MenuItem25;
                if (existing != null)
                    existing.Click += obj;
            }
        }
    }
}
