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
		class Host : UIElementPanelControl
		{
			public Host()
			{
				Size = new Size(400, 300);
			}

			public void Click(UIElement e)
			{
				Rectangle r = e.ElementToContainer();
				Click(e, new Point(r.Width / 2, r.Height / 2));
			}

			/// <summary>Clicks at p in the element's own coordinates.</summary>
			public void Click(UIElement e, Point p)
			{
				Rectangle r = e.ElementToContainer();
				MouseEventArgs a = new MouseEventArgs(MouseButtons.Left, 1, r.X + p.X, r.Y + p.Y, 0);
				OnMouseDown(a);
				OnMouseUp(a);
				Application.DoEvents();
			}

			public void Key(Keys key)
			{
				OnKeyDown(new KeyEventArgs(key));
				OnKeyUp(new KeyEventArgs(key));
			}

			public void Type(string text)
			{
				foreach (char c in text)
					OnKeyPress(new KeyPressEventArgs(c));
			}

			public bool Tab(Keys modifiers = Keys.None)
			{
				return ProcessDialogKey(Keys.Tab | modifiers);
			}
		}

		/// <summary>Runs the job on a shown form holding a Host with the given elements.</summary>
		static void OnForm(Action<Host> job, params UIElement[] elements)
		{
			using (Form form = new Form())
			{
				Host host = new Host();
				int y = 5;
				foreach (UIElement e in elements)
				{
					e.Layout = new ElementLayout(new Rectangle(5, y, 200, e.Layout.Height > 0 ? e.Layout.Height : 26));
					y += e.Layout.Height + 5;
					host.Children.Add(e);
				}
				form.ClientSize = host.Size;
				form.Controls.Add(host);
				form.Show();
				Application.DoEvents();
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
				h.Type("ab\bc");   // a backspace comes as the character 8
			}, text);
			Assert.Equal("ac", text.Text);
			Assert.Equal("ac", seen[seen.Count - 1]);
		}

		[Fact]
		public void TheUpKeyStepsANumberUpToItsMaximum()
		{
			UINumericUpDown number = new UINumericUpDown();
			number.Maximum = 2;
			OnForm(h =>
			{
				h.Click(number, new Point(10, 10));
				for (int i = 0; i < 3; i++)
					h.Key(Keys.Up);
			}, number);
			Assert.Equal(2m, number.Value);
		}

		[Fact]
		public void ClicksTickACheckBoxASwitchAndOneRadioOfAGroup()
		{
			UICheckBox check = new UICheckBox();
			UISwitchButton sw = new UISwitchButton();
			UIRadioButton a = new UIRadioButton(), b = new UIRadioButton();
			a.Name = "a";   // the designer names each element; a radio unchecks the others by name
			b.Name = "b";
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
				Assert.Contains(Application.OpenForms.Cast<Form>(), f => f != h.FindForm() && f.Visible && f.FormBorderStyle == FormBorderStyle.None);
				combo.ListView.SelectedIndex = 2;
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
			list.Layout = new ElementLayout(new Rectangle(0, 0, 200, 120));
			OnForm(h =>
			{
				Rectangle cell = list.GetCellBounds(1);
				h.Click(list, new Point(cell.X + cell.Width / 2, cell.Y + cell.Height / 2));
			}, list);
			Assert.Equal(1, list.SelectedIndex);
			Assert.Equal("Süt", ((DataRowView)list.SelectedItem)["Ad"]);
		}
	}
}
