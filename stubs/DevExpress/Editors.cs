// Stands in for DevExpress: DevExpress.XtraEditors controls, built on Mono's WinForms controls (own small code).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public partial class XtraForm : Form { }

    public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }

    public partial class LabelControl : Label
    {
        LabelAutoSizeMode autoSizeMode = LabelAutoSizeMode.Default;
        SuperToolTip superTip;
        public LabelControl()
        {
            AutoSize = true;
            Appearance = new AppearanceObject();
            Appearance.Changed += (s, e) => ApplyAppearance();
        }
        public AppearanceObject Appearance { get; private set; }
        void ApplyAppearance()
        {
            if (Appearance.Font != null) Font = Appearance.Font;
            if (!Appearance.ForeColor.IsEmpty) ForeColor = Appearance.ForeColor;
            if (!Appearance.BackColor.IsEmpty) BackColor = Appearance.BackColor;
            TextAlign = Appearance.TextOptions.ToContentAlignment();
        }
        public LabelAutoSizeMode AutoSizeMode
        {
            get { return autoSizeMode; }
            set { autoSizeMode = value; AutoSize = value != LabelAutoSizeMode.None; }
        }
        public SuperToolTip SuperTip { get { return superTip; } set { superTip = value; SuperToolTip.Attach(this, value); } }
    }

    public partial class SimpleButton : Button
    {
        SuperToolTip superTip;
        public SuperToolTip SuperTip { get { return superTip; } set { superTip = value; SuperToolTip.Attach(this, value); } }
    }

    /// <summary>A toggle button: a CheckBox drawn as a button.</summary>
    public partial class CheckButton : CheckBox
    {
        SuperToolTip superTip;
        public CheckButton() { base.Appearance = System.Windows.Forms.Appearance.Button; TextAlign = ContentAlignment.MiddleCenter; }
        public SuperToolTip SuperTip { get { return superTip; } set { superTip = value; SuperToolTip.Attach(this, value); } }
    }

    public partial class PanelControl : Panel, ISupportInitialize
    {
        public PanelControl() { BorderStyle = BorderStyle.FixedSingle; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public partial class GroupControl : GroupBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>
    /// Base of the editors: a Control that hosts one WinForms control (Inner) and keeps EditValue.
    /// EditValue is bindable: it raises EditValueChanged (the "XxxChanged" event Binding listens to) and
    /// PropertyChanged, and writes a changed value back through its DataBindings on "EditValue".
    /// </summary>
    [DefaultBindingProperty("EditValue")]
    public abstract partial class BaseEdit : Control, ISupportInitialize, INotifyPropertyChanged
    {
        object editValue;
        bool fromInner, writingBack;
        protected bool showing;
        SuperToolTip superTip;
        Color normalBack = Color.Empty;
        readonly RepositoryItem properties;
        protected readonly Control Inner;

        protected BaseEdit(Control inner)
        {
            Inner = inner;
            properties = CreateRepositoryItem();
            properties.OwnerEdit = this;
            properties.PropertiesChanged += (s, e) => OnPropertiesChanged();
            Inner.Dock = DockStyle.Fill;
            Controls.Add(Inner);
            Size = new Size(100, 20);
            Inner.KeyDown += (s, e) => { OnKeyDown(e); if (!e.Handled && e.KeyCode == Keys.Enter && EnterMoveNextControl) { e.Handled = true; e.SuppressKeyPress = true; MoveNext(); } };
            Inner.KeyUp += (s, e) => OnKeyUp(e);
            Inner.KeyPress += (s, e) => OnKeyPress(e);
            Inner.Click += (s, e) => OnClick(e);
            Inner.DoubleClick += (s, e) => OnDoubleClick(e);
            Inner.MouseDown += (s, e) => OnMouseDown(e);
            Inner.MouseUp += (s, e) => OnMouseUp(e);
            Inner.Enter += (s, e) => FocusColours(true);
            Inner.Leave += (s, e) => FocusColours(false);
            properties.Appearance.Changed += (s, e) => ApplyAppearance();
        }

        protected abstract RepositoryItem CreateRepositoryItem();
        public RepositoryItem Properties { get { return properties; } }

        public event EventHandler EditValueChanged;
        public event PropertyChangedEventHandler PropertyChanged;

        [Bindable(true)]
        public virtual object EditValue
        {
            get { return editValue; }
            set
            {
                value = ConvertEditValue(value);
                if (Equals(editValue, value) && (value == null || editValue.GetType() == value.GetType())) return;
                editValue = value;
                if (!fromInner) ShowEditValue();
                OnEditValueChanged();
            }
        }

        /// <summary>Turns a value given to EditValue into the kind the editor holds (default: as is).</summary>
        protected virtual object ConvertEditValue(object value) { return value; }
        /// <summary>Shows EditValue in the inner control.</summary>
        protected abstract void ShowEditValue();

        protected void SetEditValueFromInner(object value)
        {
            if (showing) return;
            fromInner = true;
            try { EditValue = value; } finally { fromInner = false; }
        }

        protected virtual void OnEditValueChanged()
        {
            EditValueChanged?.Invoke(this, EventArgs.Empty);
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("EditValue"));
            WriteBindings();
        }

        /// <summary>Pushes a changed EditValue to the bound data (what leaving the editor does), unless the data already holds it.</summary>
        void WriteBindings()
        {
            // In DevExpress editors, WinForms bindings by default write to the data source when
            // the editor is validated. This stub writes at every change of EditValue unless the
            // binding's mode is Never.
            if (writingBack) return;
            writingBack = true;
            try
            {
                foreach (Binding b in DataBindings)
                {
                    if (!string.Equals(b.PropertyName, "EditValue", StringComparison.OrdinalIgnoreCase) || b.DataSourceUpdateMode == DataSourceUpdateMode.Never) continue;
                    var bm = b.BindingManagerBase;
                    if (bm == null || bm.Count == 0 || bm.Position < 0) continue;
                    var pd = bm.GetItemProperties().Find(b.BindingMemberInfo.BindingField, true);
                    if (pd == null) continue;
                    object cur = pd.GetValue(bm.Current);
                    if (SameValue(cur, editValue)) continue;
                    b.WriteValue();
                }
            }
            finally { writingBack = false; }
        }

        internal static bool SameValue(object a, object b)
        {
            bool an = a == null || a is DBNull, bn = b == null || b is DBNull;
            if (an || bn) return an && bn;
            if (Equals(a, b)) return true;
            return string.Equals(Convert.ToString(a, CultureInfo.InvariantCulture), Convert.ToString(b, CultureInfo.InvariantCulture));
        }

        public bool EnterMoveNextControl { get; set; }
        public bool AutoSizeInLayoutControl { get; set; }
        public SuperToolTip SuperTip { get { return superTip; } set { superTip = value; SuperToolTip.Attach(Inner, value); } }
        /// <summary>
        /// In this stub nothing sets IsModified; in DevExpress it turns true when the user changes
        /// the editor's value.
        /// </summary>
        public bool IsModified { get; set; }

        void MoveNext()
        {
            var p = Parent;
            while (p != null && !(p is ContainerControl)) p = p.Parent;
            (p ?? Parent)?.SelectNextControl(this, true, true, true, true);
        }

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Inner.Focus(); }
        public virtual void SelectAll() { (Inner as TextBoxBase)?.SelectAll(); }

        protected virtual void OnPropertiesChanged() { ApplyAppearance(); }

        void ApplyAppearance()
        {
            var a = properties.Appearance;
            if (a.Font != null) Inner.Font = a.Font;
            if (!a.ForeColor.IsEmpty) Inner.ForeColor = a.ForeColor;
            if (!a.BackColor.IsEmpty) Inner.BackColor = a.BackColor;
        }

        void FocusColours(bool focused)
        {
            var f = properties.AppearanceFocused;
            if (f.Options.UseBackColor && !f.BackColor.IsEmpty)
            {
                if (focused) { normalBack = Inner.BackColor; Inner.BackColor = f.BackColor; }
                else if (!normalBack.IsEmpty) Inner.BackColor = normalBack;
            }
            if (f.Options.UseForeColor && !f.ForeColor.IsEmpty)
                Inner.ForeColor = focused ? f.ForeColor : (properties.Appearance.ForeColor.IsEmpty ? SystemColors.WindowText : properties.Appearance.ForeColor);
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A text box editor; EditValue is the text (or the value given, shown through DisplayFormat).</summary>
    public partial class TextEdit : BaseEdit
    {
        public TextEdit() : this(new TextBox()) { }
        protected TextEdit(Control inner) : base(inner)
        {
            Inner.TextChanged += (s, e) => { if (!showing) SetEditValueFromInner(ParseText(Inner.Text)); base.OnTextChanged(e); };
        }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemTextEdit(); }
        public new RepositoryItemTextEdit Properties { get { return (RepositoryItemTextEdit)base.Properties; } }
        protected TextBox Box { get { return Inner as TextBox; } }

        protected virtual object ParseText(string text) { return text; }
        protected virtual string FormatValue(object value) { return Properties.DisplayFormat.GetDisplayText(value); }

        protected override void ShowEditValue()
        {
            showing = true;
            try { Inner.Text = FormatValue(EditValue); } finally { showing = false; }
        }

        [Browsable(true)]
        public override string Text
        {
            get { return Inner.Text; }
            set { EditValue = ParseText(value ?? ""); }
        }

        protected override void OnPropertiesChanged()
        {
            base.OnPropertiesChanged();
            var tb = Box;
            if (tb == null) return;
            var p = Properties;
            tb.MaxLength = p.MaxLength > 0 ? p.MaxLength : 32767;
            tb.CharacterCasing = p.CharacterCasing;
            tb.ReadOnly = p.ReadOnly || p.TextEditStyle != TextEditStyles.Standard;
        }
    }

    public partial class ButtonEdit : TextEdit
    {
        public ButtonEdit() { }
        protected ButtonEdit(Control inner) : base(inner) { }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemButtonEdit(); }
        public new RepositoryItemButtonEdit Properties { get { return (RepositoryItemButtonEdit)base.Properties; } }
    }

    /// <summary>Number editor: EditValue is a decimal (typed text parsed with the current culture).</summary>
    public partial class CalcEdit : ButtonEdit
    {
        public CalcEdit() { Box.TextAlign = HorizontalAlignment.Right; }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemCalcEdit(); }
        public new RepositoryItemCalcEdit Properties { get { return (RepositoryItemCalcEdit)base.Properties; } }
        protected override object ParseText(string text)
        {
            decimal d;
            if (decimal.TryParse(text, NumberStyles.Number, CultureInfo.CurrentCulture, out d)) return d;
            return text.Trim().Length == 0 ? null : (object)text;
        }
        protected override object ConvertEditValue(object value)
        {
            if (value is string s) return ParseText(s);
            if (value != null && !(value is DBNull) && value is IConvertible && !(value is decimal)) try { return Convert.ToDecimal(value); } catch (FormatException) { } catch (InvalidCastException) { }
            return value;
        }
        protected override string FormatValue(object value)
        {
            var f = Focused || Inner.Focused ? Properties.EditFormat : Properties.DisplayFormat;
            return f.FormatString.Length > 0 ? f.GetDisplayText(value) : Properties.DisplayFormat.GetDisplayText(value);
        }
        public decimal Value
        {
            get { return EditValue == null || EditValue is DBNull || EditValue is string ? 0m : Convert.ToDecimal(EditValue); }
            set { EditValue = value; }
        }
    }

    public partial class SpinEdit : CalcEdit
    {
        public SpinEdit()
        {
            EditValue = 0m;
            Inner.KeyDown += (s, e) =>
            {
                // Here the step is always 1 and the value has no bounds. DevExpress steps by
                // Properties.Increment and keeps the value within MinValue and MaxValue when those
                // are set.
                if (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down) { Value += e.KeyCode == Keys.Up ? 1 : -1; e.Handled = true; }
            };
        }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemSpinEdit(); }
        public new RepositoryItemSpinEdit Properties { get { return (RepositoryItemSpinEdit)base.Properties; } }
    }

    /// <summary>Date/time editor: EditValue is a DateTime (text parsed with the current culture), shown in the editor's format.</summary>
    public abstract partial class DateTimeEditBase : ButtonEdit
    {
        protected abstract string DefaultFormat { get; }
        protected override object ParseText(string text)
        {
            DateTime d;
            if (DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, out d)) return d;
            return text.Trim().Length == 0 ? null : (object)text;
        }
        protected override object ConvertEditValue(object value) { return value is string s ? ParseText(s) : value; }
        protected override string FormatValue(object value)
        {
            if (value is DateTime d)
                return d.ToString(base.Properties.DisplayFormat.FormatString.Length > 0 ? base.Properties.DisplayFormat.FormatString : DefaultFormat);
            return base.FormatValue(value);
        }
        public DateTime DateTime
        {
            get { return EditValue is DateTime d ? d : DateTime.MinValue; }
            set { EditValue = value; }
        }
    }

    public partial class DateEdit : DateTimeEditBase
    {
        /// <summary>A drop-down button on the right opens a calendar; the chosen day becomes EditValue.</summary>
        public DateEdit()
        {
            var b = new Button { Dock = DockStyle.Right, Width = 18, Text = "v", TabStop = false, FlatStyle = FlatStyle.Flat };
            Controls.Add(b);
            b.Click += (s, e) =>
            {
                var cal = new MonthCalendar { MaxSelectionCount = 1 };
                if (EditValue is DateTime d && d >= cal.MinDate && d <= cal.MaxDate) cal.SetDate(d);
                var drop = new ToolStripDropDown { Padding = Padding.Empty };
                drop.Items.Add(new ToolStripControlHost(cal) { Padding = Padding.Empty, Margin = Padding.Empty });
                cal.DateSelected += (s2, e2) => { drop.Close(); EditValue = e2.Start; };
                drop.Show(this, new Point(0, Height));
            };
        }
        protected override string DefaultFormat { get { return CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern; } }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemDateEdit(); }
        public new RepositoryItemDateEdit Properties { get { return (RepositoryItemDateEdit)base.Properties; } }
    }

    public partial class TimeEdit : DateTimeEditBase
    {
        protected override string DefaultFormat { get { return CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern; } }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemTimeEdit(); }
        public new RepositoryItemTimeEdit Properties { get { return (RepositoryItemTimeEdit)base.Properties; } }
        public DateTime Time { get { return DateTime; } set { DateTime = value; } }
    }

    /// <summary>Drop-down of Properties.Items; EditValue is the chosen item or the typed text.</summary>
    public partial class ComboBoxEdit : ButtonEdit
    {
        public ComboBoxEdit() : base(new ComboBox())
        {
            Combo.SelectedIndexChanged += (s, e) => { if (!showing) { SetEditValueFromInner(Combo.SelectedItem); SelectedIndexChanged?.Invoke(this, e); } };
            Properties.Items.Changed += (s, e) => FillItems();
        }
        protected ComboBox Combo { get { return (ComboBox)Inner; } }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemComboBox(); }
        public new RepositoryItemComboBox Properties { get { return (RepositoryItemComboBox)base.Properties; } }
        public event EventHandler SelectedIndexChanged;

        void FillItems()
        {
            showing = true;
            try { Combo.Items.Clear(); foreach (var o in Properties.Items) Combo.Items.Add(o); } finally { showing = false; }
            ShowEditValue();
        }
        protected override void ShowEditValue()
        {
            showing = true;
            try
            {
                int i = EditValue == null ? -1 : Combo.Items.IndexOf(EditValue);
                if (i < 0 && EditValue != null) for (int k = 0; k < Combo.Items.Count; k++) if (SameValue(Combo.Items[k], EditValue)) i = k;
                Combo.SelectedIndex = i;
                if (i < 0 && Combo.DropDownStyle != ComboBoxStyle.DropDownList) Combo.Text = FormatValue(EditValue);
            }
            finally { showing = false; }
        }
        protected override void OnPropertiesChanged()
        {
            base.OnPropertiesChanged();
            var style = Properties.TextEditStyle == TextEditStyles.Standard && !Properties.ReadOnly ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
            if (Combo.DropDownStyle != style) { Combo.DropDownStyle = style; ShowEditValue(); }
        }
        public int SelectedIndex { get { return Combo.SelectedIndex; } set { Combo.SelectedIndex = value; } }
        public object SelectedItem { get { return Combo.SelectedItem; } set { EditValue = value; } }
    }

    /// <summary>Lists Properties.DataSource (DisplayMember shown); EditValue is the ValueMember value of the chosen row.</summary>
    public abstract partial class LookUpEditBase : BaseEdit
    {
        readonly List<object> values = new List<object>();
        readonly List<object> rows = new List<object>();
        /// <summary>
        /// The popup here is a plain ComboBox list of display texts, unlike the DevExpress lookup
        /// popup, which shows columns.
        /// </summary>
        protected LookUpEditBase() : base(new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList })
        {
            Combo.SelectedIndexChanged += (s, e) =>
            {
                if (showing) return;
                int i = Combo.SelectedIndex;
                SetEditValueFromInner(i >= 0 ? values[i] : null);
            };
            Combo.TextChanged += (s, e) => OnTextChanged(e);
        }
        protected ComboBox Combo { get { return (ComboBox)Inner; } }
        public new RepositoryItemLookUpEditBase Properties { get { return (RepositoryItemLookUpEditBase)base.Properties; } }

        /// <summary>Reads the rows of DataSource into the list.</summary>
        protected override void OnPropertiesChanged()
        {
            base.OnPropertiesChanged();
            var p = Properties;
            values.Clear(); rows.Clear();
            showing = true;
            try
            {
                Combo.Items.Clear();
                var list = p.DataSource == null ? null : ListBindingHelper.GetList(p.DataSource, "") as IList;
                if (list != null)
                {
                    var props = ListBindingHelper.GetListItemProperties(list);
                    var vp = string.IsNullOrEmpty(p.ValueMember) ? null : props.Find(p.ValueMember, true);
                    var dp = string.IsNullOrEmpty(p.DisplayMember) ? vp : props.Find(p.DisplayMember, true);
                    foreach (var row in list)
                    {
                        rows.Add(row);
                        values.Add(vp == null ? row : vp.GetValue(row));
                        object shown = dp == null ? row : dp.GetValue(row);
                        Combo.Items.Add(Convert.ToString(shown));
                    }
                }
                Combo.Enabled = !p.ReadOnly && Enabled;
            }
            finally { showing = false; }
            ShowEditValue();
        }

        int IndexOfValue(object v)
        {
            if (v == null || v is DBNull) return -1;
            for (int i = 0; i < values.Count; i++) if (SameValue(values[i], v)) return i;
            return -1;
        }

        protected override void ShowEditValue()
        {
            showing = true;
            try { Combo.SelectedIndex = IndexOfValue(EditValue); } finally { showing = false; }
        }

        [Browsable(true)]
        public override string Text
        {
            get { int i = IndexOfValue(EditValue); return i >= 0 ? (string)Combo.Items[i] : ""; }
            set { int i = Combo.Items.IndexOf(value ?? ""); EditValue = i >= 0 ? values[i] : null; }
        }

        /// <summary>The DataSource row whose value is EditValue.</summary>
        public object GetSelectedDataRow() { int i = IndexOfValue(EditValue); return i >= 0 ? rows[i] : null; }
        public object GetColumnValue(string fieldName)
        {
            var row = GetSelectedDataRow();
            if (row == null) return null;
            var pd = TypeDescriptor.GetProperties(row).Find(fieldName, true);
            return pd == null ? null : pd.GetValue(row);
        }
        public void ShowPopup() { Combo.DroppedDown = true; }
        public void ClosePopup() { Combo.DroppedDown = false; }
    }

    public partial class LookUpEdit : LookUpEditBase
    {
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemLookUpEdit(); }
        public new RepositoryItemLookUpEdit Properties { get { return (RepositoryItemLookUpEdit)base.Properties; } }
    }

    public partial class GridLookUpEdit : LookUpEditBase
    {
        /// <summary>
        /// This stub shows the same plain list, whereas DevExpress shows a grid view in the
        /// GridLookUpEdit popup.
        /// </summary>
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemGridLookUpEdit(); }
        public new RepositoryItemGridLookUpEdit Properties { get { return (RepositoryItemGridLookUpEdit)base.Properties; } }
    }

    /// <summary>Check box; Checked, CheckedChanged and CheckStateChanged follow EditValue whether set by code or by the user.</summary>
    public partial class CheckEdit : BaseEdit
    {
        public CheckEdit() : base(new CheckBox())
        {
            EditValue = false;
            Box.CheckedChanged += (s, e) =>
            {
                SetEditValueFromInner(Box.Checked);
                CheckedChanged?.Invoke(this, EventArgs.Empty);
                CheckStateChanged?.Invoke(this, EventArgs.Empty);
            };
        }
        CheckBox Box { get { return (CheckBox)Inner; } }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemCheckEdit(); }
        public new RepositoryItemCheckEdit Properties { get { return (RepositoryItemCheckEdit)base.Properties; } }
        public event EventHandler CheckedChanged;
        public event EventHandler CheckStateChanged;

        /// <summary>
        /// Here null and DBNull give unchecked, and Properties.ValueChecked and ValueUnchecked are
        /// never read. DevExpress compares EditValue with those values and, with AllowGrayed on,
        /// shows null as the grayed state.
        /// </summary>
        static bool ToBool(object v)
        {
            if (v == null || v is DBNull) return false;
            if (v is bool b) return b;
            if (v is string s) { s = s.Trim(); return s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase); }
            try { return Convert.ToDecimal(v) != 0; } catch (InvalidCastException) { return false; } catch (FormatException) { return false; }
        }
        protected override void ShowEditValue()
        {
            showing = true;
            try { Box.Checked = ToBool(EditValue); } finally { showing = false; }
        }
        protected override void OnPropertiesChanged() { base.OnPropertiesChanged(); Box.Text = Properties.Caption; Box.AutoCheck = !Properties.ReadOnly; }
        public bool Checked { get { return Box.Checked; } set { Box.Checked = value; } }
        public CheckState CheckState { get { return Box.CheckState; } set { Box.CheckState = value; } }
        [Browsable(true)]
        public override string Text { get { return Properties.Caption; } set { Properties.Caption = value; } }
    }

    /// <summary>Radio buttons for Properties.Items; SelectedIndex chooses one, EditValue is its Value.</summary>
    public partial class RadioGroup : BaseEdit
    {
        int selectedIndex = -1;
        public RadioGroup() : base(new Panel())
        {
            Properties.Items.Changed += (s, e) => Build();
            Inner.Resize += (s, e) => Arrange();
        }
        protected override RepositoryItem CreateRepositoryItem() { return new RepositoryItemRadioGroup(); }
        public new RepositoryItemRadioGroup Properties { get { return (RepositoryItemRadioGroup)base.Properties; } }
        public event EventHandler SelectedIndexChanged;

        void Build()
        {
            Inner.Controls.Clear();
            for (int i = 0; i < Properties.Items.Count; i++)
            {
                int k = i;
                var rb = new RadioButton { Text = Properties.Items[i].Description, AutoSize = false };
                rb.CheckedChanged += (s, e) => { if (rb.Checked && !showing) SelectedIndex = k; };
                Inner.Controls.Add(rb);
            }
            Arrange();
            ShowSelection();
        }
        void Arrange()
        {
            int n = Inner.Controls.Count;
            if (n == 0) return;
            int w = Math.Max(1, Inner.ClientSize.Width / n);
            for (int i = 0; i < n; i++) Inner.Controls[i].SetBounds(i * w + 2, 0, w - 2, Inner.ClientSize.Height);
        }
        void ShowSelection()
        {
            showing = true;
            try { for (int i = 0; i < Inner.Controls.Count; i++) ((RadioButton)Inner.Controls[i]).Checked = i == selectedIndex; }
            finally { showing = false; }
        }
        public int SelectedIndex
        {
            get { return selectedIndex; }
            set
            {
                if (value < -1 || value >= Properties.Items.Count) value = -1;
                if (value == selectedIndex) return;
                selectedIndex = value;
                ShowSelection();
                SetEditValueFromInner(value >= 0 ? Properties.Items[value].Value : null);
                SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
            }
        }
        protected override void ShowEditValue()
        {
            int i = -1;
            for (int k = 0; k < Properties.Items.Count && i < 0; k++) if (SameValue(Properties.Items[k].Value, EditValue)) i = k;
            if (i != selectedIndex) { selectedIndex = i; ShowSelection(); SelectedIndexChanged?.Invoke(this, EventArgs.Empty); }
        }
    }
}
