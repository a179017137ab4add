/*
 * Builds one Windows Forms window whose docked host panel holds three columns of elements. The
 * constructor creates each element, places it through At, wires its click or change event to a
 * handler that writes to the console through Log, and adds it to the host's children. The key
 * button's painting is handed to DrawKey. Once everything is added, a theme is set on the host and
 * the host goes onto the form, which Main runs.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.Controls.Keyboard;
using Renvaren.UIElements;
using Renvaren.UIElements.Controls;
using Renvaren.UIElements.Themes;

namespace Renvaren.UIElements.Example
{
	/// <summary>
	/// One form with a UIElementControl holding an element of each kind; what the user does is
	/// written to the console.
	/// </summary>
	public class ExampleForm : Form
	{
		/// <summary>
		/// Both are assigned once. DrawKey reads Key on every paint of the key button.
		/// </summary>
		public readonly UIElementPanelControl Host;
		public readonly KeyDescriptor Key = new KeyDescriptor();

		static void Log(string what) { Console.WriteLine(what); }

		/// <summary>
		/// Sets the layout rectangle and returns the same element, so creation and placement fit in
		/// one expression. T keeps the concrete type, so callers can set Text or hook events
		/// without a cast.
		/// </summary>
		static T At<T>(T e, int x, int y, int w, int h) where T : UIElement
		{
			e.Layout = new ElementLayout(new Rectangle(x, y, w, h));
			return e;
		}

		static UILabel Label(string text)
		{
			UILabel l = new UILabel();
			l.Text = text;
			return l;
		}

		public ExampleForm()
		{
			Text = "Renvaren.UIElements";
			ClientSize = new Size(800, 560);
			Host = new UIElementPanelControl();
			Host.Dock = DockStyle.Fill;
			UIElement.UIElementCollection c = Host.Children;

			// column 1: buttons, text, numbers, ticks, drop-downs, progress
			UIProgressBar progress = At(new UIProgressBar(), 10, 400, 220, 24);
			// The progress bar is created above the button so the button's handler can capture it,
			// but it is added to the host last in column 1. Each click adds 10 to it.
			UIButton button = At(new UIButton(), 10, 10, 220, 30);
			button.Text = "Tıkla";
			button.Click += delegate { progress.Increment(10); Log("clicked button, progress " + progress.Value); };
			c.Add(button);
			UILinkLabel link = At(new UILinkLabel(), 10, 45, 220, 24);   // a plain label lets clicks through
			link.Text = "Etiket";
			link.Click += delegate { Log("clicked label " + link.Text); };
			c.Add(link);
			UITextBox text = At(new UITextBox(), 10, 75, 220, 28);
			text.TextChanged += delegate { Log("typed " + text.Text); };
			c.Add(text);
			UINumericUpDown number = At(new UINumericUpDown(), 10, 110, 220, 28);
			number.Maximum = 100;
			number.ValueChanged += delegate { Log("number " + number.Value); };
			c.Add(number);
			UICheckBox check = At(new UICheckBox(), 10, 145, 220, 24);
			check.Text = "Onay";
			check.CheckedChanged += delegate { Log("checked " + check.Checked); };
			c.Add(check);
			foreach (string r in new string[] { "Nakit", "Kart" })
			{
				// The first radio sits at x 10 and the second at x 120, each 110 wide on the same
				// row.
				UIRadioButton radio = At(new UIRadioButton(), r == "Nakit" ? 10 : 120, 175, 110, 24);
				radio.Text = r;
				radio.Name = r;
				// radio is declared inside the loop, so each handler captures its own button; only
				// a button that becomes checked is logged.
				radio.CheckedChanged += delegate { if (radio.Checked) Log("radio " + radio.Text); };
				c.Add(radio);
			}
			UISwitchButton sw = At(new UISwitchButton(), 10, 205, 220, 24);
			sw.CheckedChanged += delegate { Log("switch " + sw.Checked); };
			c.Add(sw);
			UIComboBox combo = At(new UIComboBox(), 10, 235, 220, 28);
			combo.StringData = new string[] { "Elma", "Armut", "Kiraz" };
			combo.SelectedIndexChanged += delegate { Log("picked " + combo.Text); };
			c.Add(combo);
			UIDateTimePicker date = At(new UIDateTimePicker(), 10, 270, 220, 28);
			date.ValueChanged += delegate { Log("date " + date.Value.ToString("d")); };
			c.Add(date);
			UISegmentedButtons segments = At(new UISegmentedButtons(), 10, 305, 220, 30);
			foreach (string s in new string[] { "Gün", "Hafta", "Ay" })
			{
				UIBarItem item = new UIBarItem();
				item.Text = s;
				segments.Items.Add(item);
			}
			// Logs only items whose Check is now true, so an item turning off writes nothing.
			segments.ItemCheckChanged += delegate(object s, UIBaseButtonBar.UIBarItemEventArgs e) { if (e.Item.Check) Log("segment " + e.Item.Text); };
			c.Add(segments);
			UIAnimatedLabel animated = At(new UIAnimatedLabel(), 10, 345, 220, 24);
			animated.Text = "Kayan yazı: TORLERIO perakende ve muhasebe";
			animated.AnimationType = AnimationType.FromRightToLeft;
			c.Add(animated);
			animated.StartAnimation();
			c.Add(progress);

			// column 2: panels (the stack panel scrolls), rollers
			UIStackPanel stack = At(new UIStackPanel(), 250, 10, 250, 120);
			for (int i = 1; i <= 12; i++)
				stack.Children.Add(Label("Satır " + i));
			c.Add(stack);
			UIWrapPanel wrap = At(new UIWrapPanel(), 250, 140, 250, 64);
			for (int i = 1; i <= 6; i++)
			{
				UIButton b = new UIButton();
				b.Text = "B" + i;
				// These buttons get only a size at origin 0,0 instead of going through At. b is
				// declared inside the loop, so each handler logs its own button's text.
				b.Layout = new ElementLayout(new Rectangle(0, 0, 70, 26));
				b.Click += delegate { Log("clicked " + b.Text); };
				wrap.Children.Add(b);
			}
			c.Add(wrap);
			UIGridPanel grid = At(new UIGridPanel(), 250, 210, 250, 60);
			grid.AddColumn(50, true);
			grid.AddColumn(50, true);
			grid.AddRow(50, true);
			grid.AddRow(50, true);
			// i % 2 picks the column and i / 2 the row: i 3 goes to column 1, row 1.
			for (int i = 0; i < 4; i++)
				grid.Children.Add(Label("Hücre " + i), i % 2, i / 2);
			c.Add(grid);
			UIRollerPanel rollers = At(new UIRollerPanel(), 250, 280, 250, 133);
			foreach (string[] data in new string[][] { new string[] { "1", "2", "3", "4", "5" }, new string[] { "Ocak", "Şubat", "Mart", "Nisan" } })
			{
				UIRoller roller = new UIRoller();
				roller.StringData = data;
				rollers.Rollers.Add(roller, new Size(100, 30), null);
			}
			// Reads Rollers[0] and Rollers[1], the two rollers the loop above adds.
			rollers.SelectionChanged += delegate { Log("rollers " + rollers.Rollers[0].SelectedItem + " " + rollers.Rollers[1].SelectedItem); };
			rollers.AutoSize = false;
			c.Add(rollers);

			// column 3: a list bound to a table, options, colour, a keyboard key
			DataTable table = new DataTable("Stok");
			table.Columns.Add("Ad", typeof(string));
			foreach (string s in new string[] { "Ekmek", "Süt", "Peynir", "Zeytin" })
				table.Rows.Add(s);
			UIListView list = At(new UIListView(), 520, 10, 260, 110);
			list.DisplayMember = "Ad";
			list.DataSource = table;
			// The list's selected index is used as a row index of table, the list's data source.
			list.SelectedIndexChanged += delegate { Log("list " + table.Rows[list.SelectedIndex]["Ad"]); };
			c.Add(list);
			text.DataBindings.Add("Text", "Ad");   // the current row's name, written back when the text box is left
			text.DataContext = table;
			// Logs the row's Ad value whenever any column value in the table changes.
			table.ColumnChanged += delegate(object s, DataColumnChangeEventArgs e) { Log("data " + e.Row["Ad"]); };
			UIOptionView options = At(new UIOptionView(), 520, 130, 260, 130);
			OptionSection section = new OptionSection();
			section.Title = "Ayarlar";
			OptionCheckBox sound = new OptionCheckBox();
			sound.Title = "Ses";
			section.Items.Add(sound);
			OptionSwitchButton wifi = new OptionSwitchButton();
			wifi.Title = "Ağ";
			section.Items.Add(wifi);
			section.ItemClicked += delegate(object s, UIOptionActionEventArgs e) { Log("option " + e.Item.Title); };
			options.Sections.Add(section);
			c.Add(options);
			UIColorRoller colors = At(new UIColorRoller(), 520, 270, 260, 133);
			colors.SelectedIndexChanged += delegate { Log("colour " + colors.SelectedColorName); };
			colors.AutoSize = false;
			c.Add(colors);

			Key.Text = "A";
			Key.KeyText = "A";
			Key.Bounds = new Rectangle(0, 0, 60, 50);
			// The key descriptor is not an element itself: it is drawn on a plain button of the
			// same 60 by 50 size, whose Paint goes to DrawKey and whose Click logs KeyText.
			UIButton keyElement = At(new UIButton(), 520, 410, 60, 50);
			keyElement.AutoSize = false;
			keyElement.Paint += DrawKey;
			keyElement.Click += delegate { Log("key " + Key.KeyText); };
			c.Add(keyElement);

			Host.SetTheme(new UITheme(Color.SteelBlue, 4));
			Controls.Add(Host);
		}

		/// <summary>Draws the keyboard key the way its descriptor describes it.</summary>
		void DrawKey(object sender, UIPaintEventArgs e, Rectangle rect)
		{
			// Painted back to front: gradient background, then border, then text over both.
			Key.GradientBackColor.Draw(e.Graphics, rect);
			// Width and height are reduced by one because DrawRectangle covers one pixel past its
			// size; this keeps the right and bottom edges inside rect.
			using (Pen pen = new Pen(Key.BorderColor))
				e.Graphics.DrawRectangle(pen, rect.X, rect.Y, rect.Width - 1, rect.Height - 1);
			using (Brush fore = new SolidBrush(Key.ForeColor))
				e.Graphics.DrawString(Key.Text, Key.Font, fore, rect, Key.TextFormat);
		}

		/// <summary>
		/// Windows Forms needs the UI thread in a single-threaded apartment.
		/// </summary>
		[STAThread]
		static void Main()
		{
			Application.Run(new ExampleForm());
		}
	}
}
