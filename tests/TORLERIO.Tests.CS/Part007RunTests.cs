/*
 * Runs UI elements as a program would: OnForm stacks them in a Host on a shown Form, pumps
 * messages and paints once, then runs the test's job. Host drives input by calling the control's
 * own handlers (WndProc, OnMouseDown/Move/Up, OnKeyDown/Up, OnKeyPress, ProcessDialogKey) with
 * made-up arguments. Pump gives timers and animations wall-clock time to run. Asserts written
 * after OnForm returns check state left once the form is disposed. The xUnit "WinForms" collection
 * keeps these tests from running in parallel with others in that collection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Renvaren.UIElements;
using Renvaren.UIElements.Controls;
using Renvaren.UIElements.Themes;

namespace TORLERIO.Tests
{
	/// <summary>
	/// 007's jobs as a program runs them: elements on a UIElementPanelControl on a shown form,
	/// clicked and typed to through the control's own mouse and key handlers.
	/// </summary>
	[Collection("WinForms")]
	public class Part007RunTests
	{
		/// <summary>
		/// Subclassing gives the tests access to the panel's protected input methods. The 400x300
		/// size also becomes the form's client size in OnForm.
		/// </summary>
		class Host : UIElementPanelControl
		{
			public Host()
			{
				Size = new Size(400, 300);
			}

			public void Click(UIElement e)
			{
				// Only the rectangle's size is used here, halved to give the centre in the
				// element's own coordinates; a 200x26 element is clicked at (100,13).
				Rectangle r = e.ElementToContainer();
				Click(e, new Point(r.Width / 2, r.Height / 2));
			}

			/// <summary>Clicks at p in the element's own coordinates, through the window's mouse
			/// messages (Mono selects the control on each press).</summary>
			public void Click(UIElement e, Point p)
			{
				Rectangle r = e.ElementToContainer();
				// Packs y into the high 16 bits and x into the low 16, as Windows mouse messages
				// expect. An element at (5,5) clicked at (100,13) gives x 105, y 18. This holds
				// only for non-negative coordinates below 65536.
				IntPtr at = (IntPtr)(((r.Y + p.Y) << 16) | (r.X + p.X));
				// A wParam of 1 is MK_LBUTTON, the left button held during the press; the release
				// carries no buttons.
				Message down = Message.Create(Handle, 0x201, (IntPtr)1, at), up = Message.Create(Handle, 0x202, IntPtr.Zero, at);   // WM_LBUTTONDOWN, UP
				WndProc(ref down);
				WndProc(ref up);
				// Lets messages queued by the press and release, such as paints, be handled before
				// the caller checks state.
				Application.DoEvents();
			}

			/// <summary>Presses at from (element coordinates), moves to to in steps, releases.</summary>
			public void Drag(UIElement e, Point from, Point to)
			{
				Rectangle r = e.ElementToContainer();
				// Unlike Click, this skips window messages and calls the mouse handlers directly.
				OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, r.X + from.X, r.Y + from.Y, 0));
				// Five moves, each a fifth of the way, with integer division. Dragging y from 90
				// to 10 moves to 74, 58, 42, 26 and 10, plus the element's offset. The short
				// sleeps spread the moves out in time.
				for (int i = 1; i <= 5; i++)
				{
					System.Threading.Thread.Sleep(10);
					OnMouseMove(new MouseEventArgs(MouseButtons.Left, 0, r.X + from.X + (to.X - from.X) * i / 5, r.Y + from.Y + (to.Y - from.Y) * i / 5, 0));
				}
				OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, r.X + to.X, r.Y + to.Y, 0));
				// Lets timers and paints started by the release run before the caller asserts.
				Pump(500);
			}

			public void Key(Keys key)
			{
				// Sends only down and up, with no KeyPress, so keys such as Up reach the element
				// without typing a character.
				OnKeyDown(new KeyEventArgs(key));
				OnKeyUp(new KeyEventArgs(key));
			}

			public void Type(string text)
			{
				// Raises only KeyPress, one per character, so '\b' arrives as the character 8 and
				// not as a key.
				foreach (char c in text)
					OnKeyPress(new KeyPressEventArgs(c));
			}

			public bool Tab(Keys modifiers = Keys.None)
			{
				// The result is ProcessDialogKey's answer: true when the panel took the Tab.
				// Adding Shift moves backwards.
				return ProcessDialogKey(Keys.Tab | modifiers);
			}
		}

		/// <summary>Lets timers and queued paints run for about ms milliseconds.</summary>
		static void Pump(int ms)
		{
			// Uses a wall-clock deadline, so 500 ms gives about fifty DoEvents calls, fewer if
			// each one is slow.
			for (DateTime end = DateTime.Now.AddMilliseconds(ms); DateTime.Now < end; System.Threading.Thread.Sleep(10))
				Application.DoEvents();
		}

		/// <summary>Runs the job on a shown form holding a Host with the given elements.</summary>
		static void OnForm(Action<Host> job, params UIElement[] elements)
		{
			// The form and its Host are disposed when the job returns.
			using (Form form = new Form())
			{
				Host host = new Host();
				int y = 5;
				foreach (UIElement e in elements)
				{
					// Each element gets x 5, width 200, and its own height when positive,
					// otherwise 26. Rows are 5 pixels apart, so two default elements start at y 5
					// and y 36. Tests rely on these sizes for coordinates such as (200/6, 13).
					e.Layout = new ElementLayout(new Rectangle(5, y, 200, e.Layout.Height > 0 ? e.Layout.Height : 26));
					y += e.Layout.Height + 5;
					host.Children.Add(e);
				}
				form.ClientSize = host.Size;
				form.Controls.Add(host);
				form.Show();
				// Show creates the window handles, and DoEvents handles the show messages before
				// the first paint.
				Application.DoEvents();
				host.Refresh();     // painted once its elements are laid out
				job(host);
			}
		}

		[Fact]
		public void AButtonOnAShownControlAnswersAClick()
		{
			UIButton button = new UIButton();
			int clicks = 0;
			button.Click += delegate { clicks++; };
			OnForm(h =>
			{
				Assert.True(h.IsHandleCreated);
				h.Click(button);
			}, button);
			// One press-and-release pair must raise exactly one Click.
			Assert.Equal(1, clicks);
		}

		[Fact]
		public void TabMovesTheFocusBetweenElements()
		{
			UIButton first = new UIButton(), second = new UIButton();
			OnForm(h =>
			{
				h.Click(first);
				Assert.Same(first, h.FocusedElement);
				Assert.True(h.Tab());
				Assert.Same(second, h.FocusedElement);
				Assert.True(h.Tab(Keys.Shift));
				Assert.Same(first, h.FocusedElement);
				h.Click(second);
				Button other = new Button();
				h.FindForm().Controls.Add(other);
				other.Focus();
				// Focus leaves the host for an ordinary Button, then comes back through the form's
				// forward tab order. The host must then focus its first element, not second, the
				// one clicked last.
				h.FindForm().SelectNextControl(other, true, true, true, true);   // Tab into the control
				Assert.Same(first, h.FocusedElement);
				first.Enabled = second.Enabled = false;   // nothing left to focus: Tab wraps once, finds nothing and returns
				h.Tab();
			}, first, second);
		}

		[Fact]
		public void TypingIntoATextBoxSetsItsText()
		{
			UITextBox text = new UITextBox();
			List<string> seen = new List<string>();
			text.TextChanged += delegate { seen.Add(text.Text); };
			OnForm(h =>
			{
				h.Click(text);
				// a, b, then backspace removes b and c is appended, leaving "ac".
				h.Type("ab\bc");   // a backspace comes as the character 8
			}, text);
			Assert.Equal("ac", text.Text);
			// The last TextChanged must already see the final text.
			Assert.Equal("ac", seen[seen.Count - 1]);
		}

		[Fact]
		public void AClickOnAnotherElementValidatesTheTextBoxAndItsBindingWritesBack()
		{
			UITextBox text = new UITextBox();
			UIButton button = new UIButton();
			DataTable table = new DataTable();
			table.Columns.Add("Ad", typeof(string));
			table.Rows.Add("");
			text.DataBindings.Add("Text", "Ad");   // OnValidation
			text.DataContext = table;
			OnForm(h =>
			{
				h.Click(text);
				h.Type("ab");
				// Moving focus to the button validates the text box, and the binding writes "ab"
				// into row 0's "Ad" column.
				h.Click(button);
				Assert.Same(button, h.FocusedElement);
			}, button, text);   // the button first: a click must not hand focus to the first element
			Assert.Equal("ab", table.Rows[0]["Ad"]);
		}

		[Fact]
		public void TheUpKeyStepsANumberUpToItsMaximum()
		{
			UINumericUpDown number = new UINumericUpDown();
			number.Maximum = 2;
			OnForm(h =>
			{
				// The click at (10,10) inside the element gives it focus so the keys reach it.
				h.Click(number, new Point(10, 10));
				for (int i = 0; i < 3; i++)
					h.Key(Keys.Up);
			}, number);
			// Presses past the maximum must leave Value at 2, not go beyond it.
			Assert.Equal(2m, number.Value);
		}

		[Fact]
		public void ClicksTickACheckBoxASwitchAndOneRadioOfAGroup()
		{
			UICheckBox check = new UICheckBox();
			UISwitchButton sw = new UISwitchButton();
			UIRadioButton a = new UIRadioButton(), b = new UIRadioButton();
			a.Name = "a";   // the designer names each element
			b.Name = "b";
			List<string> radioChanges = new List<string>();
			a.CheckedChanged += delegate { radioChanges.Add("a " + a.Checked); };
			b.CheckedChanged += delegate { radioChanges.Add("b " + b.Checked); };
			OnForm(h =>
			{
				h.Click(check);
				h.Click(sw);
				h.Click(a);
				h.Click(b);
			}, check, sw, a, b);
			Assert.True(check.Checked);
			Assert.True(sw.Checked);
			Assert.False(a.Checked);
			Assert.True(b.Checked);
			// Clicking b must raise a's uncheck before b's check; the checkbox and switch sit
			// between them but are not grouped with them.
			Assert.Equal(new[] { "a True", "a False", "b True" }, radioChanges);
		}

		[Fact]
		public void RadiosMadeInCodeWithoutNamesCheckOneAtATime()
		{
			// No names are set, yet the two radios must still act as one group.
			UIRadioButton a = new UIRadioButton(), b = new UIRadioButton();
			List<string> radioChanges = new List<string>();
			a.CheckedChanged += delegate { radioChanges.Add("a " + a.Checked); };
			b.CheckedChanged += delegate { radioChanges.Add("b " + b.Checked); };
			OnForm(h =>
			{
				h.Click(a);
				h.Click(b);
				Assert.False(a.Checked);
				Assert.True(b.Checked);
				// Setting Checked from code must uncheck b too, raising b's event before a's.
				a.Checked = true;
			}, a, b);
			Assert.True(a.Checked);
			Assert.False(b.Checked);
			Assert.Equal(new[] { "a True", "a False", "b True", "b False", "a True" }, radioChanges);
		}

		[Fact]
		public void ARadiosBoxAlignmentIsSavedUnlessItIsTheDefault()
		{
			UIRadioButton radio = new UIRadioButton();
			// The designer's property descriptor, whose ShouldSerializeValue tells whether
			// CheckAlign would be written out.
			System.ComponentModel.PropertyDescriptor align = System.ComponentModel.TypeDescriptor.GetProperties(radio)["CheckAlign"];
			Assert.Equal(Renvaren.Drawing.Alignment.MiddleLeft, radio.CheckAlign);
			Assert.False(align.ShouldSerializeValue(radio));
			radio.CheckAlign = Renvaren.Drawing.Alignment.TopLeft;
			Assert.True(align.ShouldSerializeValue(radio));
		}

		[Fact]
		public void AComboBoxDropsDownInAPopupAndAPickedRowBecomesItsValue()
		{
			UIComboBox combo = new UIComboBox();
			combo.StringData = new string[] { "Elma", "Armut", "Kiraz" };
			OnForm(h =>
			{
				combo.DroppedDown = true;
				Application.DoEvents();
				Assert.True(combo.DroppedDown);
				// The drop-down must show as a separate visible, borderless form, not the one
				// hosting the control.
				Assert.Contains(Application.OpenForms.Cast<Form>(), f => f != h.FindForm() && f.Visible && f.FormBorderStyle == FormBorderStyle.None);
				combo.ListView.SelectedIndex = 2;
				// Closing with row 2 selected must copy "Kiraz" into the combo's text.
				combo.DroppedDown = false;
			}, combo);
			Assert.Equal("Kiraz", combo.Text);
		}

		[Fact]
		public void AListBoundToATableSelectsTheClickedRow()
		{
			DataTable table = new DataTable();
			table.Columns.Add("Ad", typeof(string));
			foreach (string s in new string[] { "Ekmek", "Süt", "Peynir" })
				table.Rows.Add(s);
			UIListView list = new UIListView();
			list.DisplayMember = "Ad";
			list.DataSource = table;
			// OnForm keeps this height of 120 and only changes the position and the width to 200.
			list.Layout = new ElementLayout(new Rectangle(0, 0, 200, 120));
			OnForm(h =>
			{
				Rectangle cell = list.GetCellBounds(1);
				// The cell's bounds are taken as element coordinates, and the click lands on its
				// centre.
				h.Click(list, new Point(cell.X + cell.Width / 2, cell.Y + cell.Height / 2));
			}, list);
			Assert.Equal(1, list.SelectedIndex);
			Assert.Equal("Süt", ((DataRowView)list.SelectedItem)["Ad"]);
		}
		[Fact]
		public void DraggingAStackPanelScrollsItsRows()
		{
			UIStackPanel stack = new UIStackPanel();
			stack.Layout = new ElementLayout(new Rectangle(0, 0, 200, 100));
			for (int i = 1; i <= 20; i++)
				stack.Children.Add(new UILabel { Text = "Satır " + i });
			OnForm(h => h.Drag(stack, new Point(50, 90), new Point(50, 10)), stack);
			// The drag moves 80 pixels up over a 100-pixel-tall panel holding 20 rows.
			Assert.True(stack.ScrollPosition.Y >= 60);   // the whole drag, past rows not drawn before
		}

		[Fact]
		public void ClickingBelowARollersSelectionPicksTheNextValue()
		{
			UIRollerPanel panel = new UIRollerPanel();
			panel.AutoSize = false;
			panel.Layout = new ElementLayout(new Rectangle(0, 0, 200, 133));
			UIRoller roller = new UIRoller();
			roller.StringData = new string[] { "Ocak", "Şubat", "Mart" };
			panel.Rollers.Add(roller, new Size(100, 30), null);
			int changes = 0;
			panel.SelectionChanged += delegate { changes++; };
			// 133 / 2 + 30 is 96, one 30-pixel roller row below the middle. The pump lets the
			// roller's timed movement finish.
			OnForm(h => { h.Click(roller, new Point(50, 133 / 2 + 30)); Pump(600); }, panel);
			Assert.Equal("Şubat", roller.SelectedItem);
			Assert.True(changes > 0);
		}

		[Fact]
		public void ClickingAnOptionTicksItAndTellsItsSection()
		{
			UIOptionView view = new UIOptionView();
			view.Layout = new ElementLayout(new Rectangle(0, 0, 200, 120));
			OptionSection section = new OptionSection();
			OptionCheckBox sound = new OptionCheckBox();
			sound.Title = "Ses";
			section.Items.Add(sound);
			view.Sections.Add(section);
			List<string> clicked = new List<string>();
			section.ItemClicked += delegate(object s, UIOptionActionEventArgs e) { clicked.Add(e.Item.Title); };
			OnForm(h =>
			{
				h.Click(view, new Point(100, 20));
				Assert.True(sound.Checked);
			}, view);
			Assert.Equal(new[] { "Ses" }, clicked);
		}

		[Fact]
		public void ClickingASegmentChecksItAloneAndReportsIt()
		{
			UISegmentedButtons segments = new UISegmentedButtons();
			foreach (string s in new string[] { "Gün", "Hafta", "Ay" })
				segments.Items.Add(new UIBarItem { Text = s });
			List<string> checkedItems = new List<string>();
			// Only checks are recorded, so unchecking a segment adds nothing.
			segments.ItemCheckChanged += delegate(object s, UIBaseButtonBar.UIBarItemEventArgs e) { if (e.Item.Check) checkedItems.Add(e.Item.Text); };
			OnForm(h =>
			{
				// With three segments across 200 pixels, x 33, 100 and 166 are the centres of the
				// thirds, and y 13 is half the default height of 26.
				h.Click(segments, new Point(200 / 6, 13));
				h.Click(segments, new Point(200 / 2, 13));
				Assert.False(segments.Items[0].Check);
				Assert.True(segments.Items[1].Check);
			}, segments);
			Assert.Equal(new[] { "Gün", "Hafta" }, checkedItems);
		}

		[Fact]
		public void InCheckBoxModeEachClickTogglesASegmentAndReportsIt()
		{
			UISegmentedButtons segments = new UISegmentedButtons();
			segments.ButtonMode = ButtonMode.SegmentedCheckBox;
			foreach (string s in new string[] { "Gün", "Hafta", "Ay" })
				segments.Items.Add(new UIBarItem { Text = s });
			List<string> changes = new List<string>();
			// Records every change, unchecks included.
			segments.ItemCheckChanged += delegate(object s, UIBaseButtonBar.UIBarItemEventArgs e) { changes.Add(e.Item.Text + " " + e.Item.Check); };
			OnForm(h =>
			{
				h.Click(segments, new Point(200 / 6, 13));
				h.Click(segments, new Point(200 * 5 / 6, 13));
				h.Click(segments, new Point(200 / 6, 13));
				Assert.False(segments.Items[0].Check);
				Assert.False(segments.Items[1].Check);
				Assert.True(segments.Items[2].Check);
			}, segments);
			// In this mode, checking Ay leaves Gün alone; only the second click on Gün clears it.
			Assert.Equal(new[] { "Gün True", "Ay True", "Gün False" }, changes);
		}

		[Fact]
		public void AColourRollerPicksTheColourClickedBelowItsSelection()
		{
			UIColorRoller colors = new UIColorRoller();
			colors.AutoSize = false;
			colors.Layout = new ElementLayout(new Rectangle(0, 0, 200, 133));
			OnForm(h =>
			{
				Color first = colors.SelectedColorValue;
				// Clicks one cell height below the middle, as in the roller test, so the selection
				// must move to another colour.
				h.Click(colors, new Point(100, 133 / 2 + colors.CellSize.Height));
				Pump(600);
				Assert.NotEqual(first, colors.SelectedColorValue);
				// The selected name must follow the selected colour's Color.Name.
				Assert.Equal(colors.SelectedColorValue.Name, colors.SelectedColorName);
			}, colors);
		}

		[Fact]
		public void AProgressBarStepsAndStopsAtItsMaximum()
		{
			UIProgressBar bar = new UIProgressBar();
			OnForm(h =>
			{
				bar.Increment(60);
				// Checked with the text still shown, before ShowText is turned off.
				Assert.Contains("60", bar.DisplayText);
				bar.Increment(60);
				bar.ShowText = false;   // then only the changed part of the bar repaints
				bar.Value = 40;
				bar.Minimum = 100;      // up to the maximum, past the value, which follows it
			}, bar);
			Assert.Equal(100, bar.Value);
		}

		[Fact]
		public void AnAnimatedLabelMovesItsText()
		{
			UIAnimatedLabel label = new UIAnimatedLabel();
			label.Text = "Kayan yazı: TORLERIO perakende ve muhasebe";
			OnForm(h =>
			{
				label.StartAnimation();
				// Gives the animation's timer time to move the text before ScrollPosition is
				// checked.
				Pump(800);
				Assert.True(label.AnimationStarted);
				Assert.NotEqual(0, label.ScrollPosition.X);
			}, label);
		}
		[Fact]
		public void ADatePickerOpensItsRollersAndTakesThePickedDate()
		{
			UIDateTimePicker picker = new UIDateTimePicker();
			picker.Value = new DateTime(2026, 3, 10);
			List<DateTime> seen = new List<DateTime>();
			picker.ValueChanged += delegate { seen.Add(picker.Value); };
			OnForm(h =>
			{
				// Two pixels at the centre of 26 give y 13; x 192 is 8 pixels in from the right
				// edge of the 200-wide element.
				h.Click(picker, new Point(200 - 8, 13));   // the arrow
				Assert.True(picker.DroppedDown);
				picker.DropDownRoller.Value = new DateTime(2026, 5, 20);
				picker.DroppedDown = false;
			}, picker);
			Assert.Equal(new DateTime(2026, 5, 20), picker.Value);
			// The handler is attached after the first date is set, so only changes made through
			// the drop-down are recorded, and there must be exactly one.
			Assert.Equal(new[] { new DateTime(2026, 5, 20) }, seen);
		}
	}
}
