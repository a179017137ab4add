/*
 * Exercises the element library's layout, themes, text box, rollers, brushes, animation, option
 * view and data binding. Most tests build a root panel and hand it to Host, which wraps it in a
 * sized element control with its own binding context. They then add children and read bounds or
 * values straight away, so each assertion depends on the library rearranging elements as soon as a
 * child or property changes. Each host is disposed by its using block. The one test that replaces
 * the global current theme puts it back in a finally block.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Renvaren.Drawing;
using Renvaren.UIElements;
using Renvaren.UIElements.Controls;
using Renvaren.UIElements.Themes;

namespace TORLERIO.Tests
{
	/// <summary>
	/// 007: the element library's layout, themes, text box and data binding, each element in its
	/// element control, disposed after the test (Part007RunTests shows them on a form).
	/// </summary>
	public class Part007Tests
	{
		/// <summary>
		/// The binding context matters for elements bound later, since no form is there to supply
		/// one.
		/// </summary>
		static UIElementPanelControl Host(UIPanel root, int width, int height)
		{
			// the binding context a form gives its controls
			return new UIElementPanelControl(root) { Size = new Size(width, height), BindingContext = new BindingContext() };
		}

		static UILabel Label(string text)
		{
			// A width of 0 is filled out by Stretch, so each label gets the host's full width and
			// a fixed height of 20.
			return new UILabel { Text = text, Layout = new ElementLayout(HAlignment.Stretch, VAlignment.Top, Thickness.Empty, new Size(0, 20)) };
		}

		[Fact]
		public void AStackPanelPutsEachVisibleChildBelowTheOneBefore()
		{
			UIStackPanel panel = new UIStackPanel();
			using (Host(panel, 200, 300))
			{
				UILabel a = Label("A"), b = Label("B"), c = Label("C");
				panel.Children.Add(a);
				panel.Children.Add(b);
				panel.Children.Add(c);
				// The spacing is set after the children are added, so this checks that changing it
				// arranges them again. With 20-pixel labels, a spans 0–20, b starts at 25 and c at
				// 50, and once b is hidden c moves up to 25.
				panel.ChildrenSpacing = new Size(0, 5);
				Assert.Equal(0, a.Bounds.Top);
				Assert.Equal(a.Bounds.Bottom + 5, b.Bounds.Top);
				Assert.Equal(b.Bounds.Bottom + 5, c.Bounds.Top);
				Assert.Equal(200, a.Width);
				b.Visible = false;      // arranged again at once, a hidden child takes no room
				Assert.Equal(a.Bounds.Bottom + 5, c.Bounds.Top);
			}
		}

		[Fact]
		public void AHorizontalStackPanelPutsEachChildRightOfTheOneBefore()
		{
			UIStackPanel panel = new UIStackPanel { Orientation = Orientation.Horizontal };
			UILabel a = new UILabel { Text = "A" }, b = new UILabel { Text = "B" };
			panel.Children.Add(a);      // without a layout of their own, before the panel has its control
			panel.Children.Add(b);
			// Layout happens when the panel gets its control, so the bounds are read only inside
			// the host.
			using (Host(panel, 200, 100))
			{
				Assert.Equal(0, a.Bounds.Left);
				Assert.Equal(a.Bounds.Right, b.Bounds.Left);
			}
		}

		[Fact]
		public void AVerticallyCentredElementKeepsItsTopAndBottomMargins()
		{
			UIPanel panel = new UIPanel();
			using (Host(panel, 200, 100))
			{
				// The Thickness values here are 5, 10, 5 and 20. The asserts expect the top margin
				// to read 10 and the bottom margin 20, even under centre alignment.
				UILabel a = new UILabel { Text = "A", Layout = new ElementLayout(HAlignment.Left, VAlignment.Center, new Thickness(5, 10, 5, 20), new Size(50, 20)) };
				panel.Children.Add(a);
				Assert.Equal(10, a.Layout.TopMargin);
				Assert.Equal(20, a.Layout.BottomMargin);
				// The layout is changed and assigned back so the element is arranged again.
				// Aligned to the top, its top edge then sits on its 10-pixel top margin.
				ElementLayout top = a.Layout;
				top.VerticalAlignment = VAlignment.Top;
				a.Layout = top;
				Assert.Equal(10, a.Bounds.Top);
			}
		}

		[Fact]
		public void ASavedThemeLoadsBackWithItsStyles()
		{
			// A fresh file name for each run keeps runs apart. Save writes name + ".xml", which is
			// the file deleted below.
			string name = Path.Combine(Path.GetTempPath(), "tema007_" + System.Guid.NewGuid().ToString("N"));
			UITheme theme = new UITheme();
			UIStyle style = theme.GetStyle(new UIButton());
			style.NormalBackground.Gradient = new GradientColor(Color.White, Color.Navy, FillDirection.Vertical);
			style.NormalBackground.BorderColor = Color.DarkGray;
			style.NormalBackground.BorderThickness = 2;
			style.NormalText.ForeColor = Color.DarkRed;
			style.Add("ArrowColor", Color.Orange);
			style.AddBrushStyle("ProgressFill").Brush.BackColor = Color.Green;
			theme.Save(name);

			UITheme loaded = new UITheme(name);
			// The file is deleted before any assert, so it is removed even when a check fails.
			File.Delete(name + ".xml");
			// Loaded styles are keyed by the element type's full name.
			UIStyle read = loaded.Styles[typeof(UIButton).FullName];
			GradientColor g = read.NormalBackground.Gradient;
			// Colours are compared as ARGB values, because a colour read back from a file need not
			// equal a named Color under Color's own equality.
			Assert.Equal(Color.White.ToArgb(), g.StartColor.ToArgb());
			Assert.Equal(Color.Navy.ToArgb(), g.EndColor.ToArgb());
			Assert.Equal(FillDirection.Vertical, g.FillDirection);
			Assert.Equal(Color.DarkGray.ToArgb(), read.NormalBackground.BorderColor.ToArgb());
			Assert.Equal(2, read.NormalBackground.BorderThickness);
			Assert.Equal(Color.DarkRed.ToArgb(), read.NormalText.ForeColor.ToArgb());
			// Get returns an object, so each custom entry is cast back to the type it was added
			// as.
			Assert.Equal(Color.Orange.ToArgb(), ((Color)read.Get("ArrowColor")).ToArgb());
			Assert.Equal(Color.Green.ToArgb(), ((UIBrushStyle)read.Get("ProgressFill")).Brush.BackColor.ToArgb());
		}

		[Fact]
		public void AMultilineTextBoxWrapsItsWordsToItsWidth()
		{
			UIPanel panel = new UIPanel();
			using (Host(panel, 300, 300))
			{
				// Word wrap starts off, so the ten words sit on one line, wider than the 120-pixel
				// box, and the document height is one line's height.
				UITextBox box = new UITextBox { Multiline = true, WordWrap = false, Layout = new ElementLayout(HAlignment.Left, VAlignment.Top, Thickness.Empty, new Size(120, 200)) };
				panel.Children.Add(box);
				box.Text = "bir iki üç dört beş altı yedi sekiz dokuz on";
				int lineHeight = box.DocumentSize.Height;
				Assert.True(box.DocumentSize.Width > box.ContentRectangle.Width);
				// Turning wrap on must break the text into at least three lines, none wider than
				// the content area.
				box.WordWrap = true;
				Assert.True(box.DocumentSize.Height >= 3 * lineHeight);
				Assert.True(box.DocumentSize.Width <= box.ContentRectangle.Width);
				box.Text = "bir\r\niki";   // a line break starts a line of its own
				Assert.Equal(2 * lineHeight, box.DocumentSize.Height);
			}
		}

		[Fact]
		public void ADateRollerShowsTheDayMonthAndYearOfItsValueOnTheirWheels()
		{
			UIPanel panel = new UIPanel();
			using (Host(panel, 300, 300))
			{
				UIDateTimeRoller roller = new UIDateTimeRoller { Layout = new ElementLayout(HAlignment.Left, VAlignment.Top, Thickness.Empty, new Size(260, 200)) };
				panel.Children.Add(roller);
				int changed = 0;
				roller.ValueChanged += delegate { changed++; };
				// One Set call should raise ValueChanged exactly once, and it fills each wheel
				// from the date it is given.
				roller.Set(new System.DateTime(2024, 2, 29), 0);
				UIDateTimeValueRoller day = roller.GetDateTimeRoller(DateTimeValueType.Day);
				Assert.Equal(29, day.SelectedValue);
				Assert.Equal(2, roller.GetDateTimeRoller(DateTimeValueType.Month).SelectedValue);
				Assert.Equal(2024, roller.GetDateTimeRoller(DateTimeValueType.Year).SelectedValue);
				Assert.Equal(29, day.StringData.Length);          // February of a leap year
				Assert.True(day.CellSize.Height > 10);            // a wheel's rows are measured
				Assert.Equal(1, changed);
				// Moving to a non-leap year refills the day wheel, from 29 entries to 28.
				roller.Set(new System.DateTime(2023, 2, 14), 0);
				Assert.Equal(28, day.StringData.Length);
				Assert.Equal(new System.DateTime(2023, 2, 14), roller.Value.Date);

				// In "HH:mm tt", HH is a 24-hour field and tt is the AM/PM designator. Reading
				// back hour 15 shows the 24-hour wheel sets the hour.
				UIDateTimeRoller time = new UIDateTimeRoller { CustomFormat = "HH:mm tt", Layout = new ElementLayout(HAlignment.Left, VAlignment.Top, Thickness.Empty, new Size(260, 200)) };
				panel.Children.Add(time);
				time.Set(new System.DateTime(2024, 3, 5, 15, 10, 0), 0);   // a 24-hour wheel beside the AM/PM one
				Assert.Equal(15, time.Value.Hour);
			}
		}

		[Fact]
		public void ARollerShowsItsGlassInItsOwnColours()
		{
			UIPanel panel = new UIPanel();
			using (Host(panel, 300, 300))
			{
				UIRoller roller = new UIRoller();
				panel.Children.Add(roller);
				Bitmap background = (Bitmap)roller.NormalBackground.Image;
				System.Reflection.Assembly library = typeof(UIRoller).Assembly;
				// The glass image is found by the end of its resource name among the library's
				// embedded resources.
				string name = System.Array.Find(library.GetManifestResourceNames(), n => n.EndsWith(".RollerGlass.png"));
				using (Stream s = library.GetManifestResourceStream(name))
				using (Bitmap glass = new Bitmap(s))
				{
					int y = glass.Height / 2;   // the glass lies in the middle, one pixel down
					// The glass row is matched against the background row shifted down by half the
					// height difference plus one, in the same column 20.
					Assert.Equal(glass.GetPixel(20, y).ToArgb(), background.GetPixel(20, y + (background.Height - glass.Height) / 2 + 1).ToArgb());
				}
			}
		}

		[Fact]
		public void AUniformGridRefusesZeroColumnsOrRowsAndKeepsItsOwn()
		{
			UIUniformGrid grid = new UIUniformGrid();
			int columns = grid.Columns, rows = grid.Rows;
			// Each rejected value throws ArgumentException, and the asserts below check the
			// earlier counts stay in place.
			Assert.Throws<System.ArgumentException>(() => grid.Columns = 0);
			Assert.Throws<System.ArgumentException>(() => grid.Rows = 0);
			Assert.Equal(columns, grid.Columns);
			Assert.Equal(rows, grid.Rows);
		}

		[Fact]
		public void AHalfTransparentBorderIsDrawnOpaqueWithoutAnOffscreenBuffer()
		{
			using (Bitmap bmp = new Bitmap(20, 20))
			using (Graphics g = Graphics.FromImage(bmp))
			{
				g.Clear(Color.White);
				// A transparent fill with a half-transparent red border two pixels wide, drawn
				// with null as the third argument. The corner must come out fully red, and the
				// untouched centre stays white.
				UIPaintEventArgs e = UIPaintEventArgs.Create(g, new Rectangle(0, 0, 20, 20), null);
				new UIBrush(Color.Transparent, Color.FromArgb(128, 255, 0, 0), 2).Draw(e, new Rectangle(0, 0, 20, 20));
				Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(0, 0).ToArgb());
				Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(10, 10).ToArgb());
			}
		}

		[Fact]
		public void ExchangingElementsOfAPanelNotYetShownSwapsThemAtOnce()
		{
			UIPanel panel = new UIPanel();
			UILabel a = Label("A"), b = Label("B");
			// The panel has no control, so nothing is on screen to animate. Exchange is expected
			// to hide a and show b at once.
			b.Visible = false;
			panel.Children.Add(a);
			panel.Children.Add(b);
			UIAnimation.Exchange(a, b, AnimationEffect.MoveLeft);
			Assert.False(a.Visible);
			Assert.True(b.Visible);
		}

		[Fact]
		public void AnOptionViewKeepsTheSectionBorderColourItIsGiven()
		{
			using (UIOptionView view = new UIOptionView())
			{
				view.SectionBorderColor = Color.Red;
				Assert.Equal(Color.Red, view.SectionBorderColor);
				Assert.Equal(Color.Red, view.RowTemplate.BorderColor);   // the rows drawn with it
			}
		}

		[Fact]
		public void AnOptionViewOfAThemeWithItsOwnOptionViewLookTakesACornerRadius()
		{
			// The current theme is global, so it is saved here and restored in the finally block
			// for the tests that follow.
			UITheme current = UIThemeManager.CurrentTheme;
			UITheme theme = new UITheme();
			// Asking the theme for an option view's style and changing it gives the theme an
			// option-view look of its own.
			theme.GetStyle(new UIOptionView()).NormalBackground.BackColor = Color.Beige;
			UIThemeManager.CurrentTheme = theme;
			try
			{
				using (UIOptionView view = new UIOptionView())
				{
					view.SectionRoundedCornerRadius = 6;
					Assert.Equal(6, view.SectionRoundedCornerRadius);
				}
			}
			finally
			{
				UIThemeManager.CurrentTheme = current;
			}
		}

		/// <summary>
		/// A minimal INotifyPropertyChanged source. Setting Ad raises PropertyChanged with the name
		/// "Ad", which is how a bound element hears of the change.
		/// </summary>
		class Kisi : INotifyPropertyChanged
		{
			string m_ad;
			public event PropertyChangedEventHandler PropertyChanged;
			public string Ad
			{
				get { return m_ad; }
				set { m_ad = value; if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs("Ad")); }
			}
		}

		[Fact]
		public void ABoundElementTakesItsValueFromItsDataSource()
		{
			Kisi ali = new Kisi { Ad = "Ali" }, veli = new Kisi { Ad = "Veli" };
			UILabel label = new UILabel { BindingContext = new BindingContext() };
			// The binding names only the element property and the data member. DataContext
			// supplies the source, and the BindingContext stands in for a form.
			label.DataBindings.Add("Text", "Ad");
			label.DataContext = ali;
			Assert.Equal("Ali", label.Text);
			ali.Ad = "Ayşe";                      // the source changes: the element follows
			Assert.Equal("Ayşe", label.Text);

			List<Kisi> list = new List<Kisi> { ali, veli };
			label.DataContext = list;             // a list: the current item's value
			Assert.Equal("Ayşe", label.Text);
			// The binding context's manager for the list sets the current item, and moving it to 1
			// shows veli's value.
			label.BindingContext[list].Position = 1;
			Assert.Equal("Veli", label.Text);

			UITextBox box = new UITextBox { BindingContext = new BindingContext() };
			// OnPropertyChanged writes the element's value back to the source on each change, not
			// only on validation.
			box.DataBindings.Add("Text", "Ad", DataSourceUpdateMode.OnPropertyChanged);
			box.DataContext = veli;
			box.Text = "Can";                     // the element changes: the source follows
			Assert.Equal("Can", veli.Ad);
		}
	}
}
