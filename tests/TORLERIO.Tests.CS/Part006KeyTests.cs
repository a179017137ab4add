using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Renvaren.Controls.Keyboard;

namespace TORLERIO.Tests
{
	/// <summary>
	/// 006: a keyboard key tells its keyboard when to redraw it, and what it sends when pressed.
	/// </summary>
	public class Part006KeyTests
	{
		[Fact]
		public void ChangingTheKeyAsksItsKeyboardToRedrawIt()
		{
			using (KeyDescriptor key = new KeyDescriptor())
			{
				List<KeyDescriptor> redrawn = new List<KeyDescriptor>();
				key.RefreshKeyRequired += delegate(object s, KeyDescriptorEventArgs e) { redrawn.Add(e.Key); };
				key.Text = "A";
				key.Text = "A";          // the same label: no redraw
				key.BackColor = Color.Red;
				key.KeyValueSource = KeyDescriptor.KeyDataSource.Keys;  // not drawn: no redraw
				Assert.Equal(new[] { key, key }, redrawn);
			}
		}

		[Fact]
		public void APressSendsTheTextsCharactersOrTheKeysValue()
		{
			using (KeyDescriptor key = new KeyDescriptor())
			{
				key.KeyText = "ğa";
				Assert.Equal(new uint[] { 'ğ', 'a' }, key.Value);
				key.Keys = Keys.Shift | Keys.A;
				key.KeyValueSource = KeyDescriptor.KeyDataSource.Keys;
				Assert.Equal(new uint[] { (uint)(Keys.Shift | Keys.A) }, key.Value);
			}
		}

		[Fact]
		public void TheTouchAreaIsTheKeyGrownByItsMargin()
		{
			using (KeyDescriptor key = new KeyDescriptor())
			{
				key.Bounds = new Rectangle(10, 10, 40, 30);
				key.ToughMargin = 5;
				Assert.Equal(new Rectangle(5, 5, 50, 40), key.ToughBounds);
				key.ToughMargin = 30;    // not smaller than the key's height: ignored
				Assert.Equal(5, key.ToughMargin);
			}
		}
	}
}
