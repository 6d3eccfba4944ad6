using System;
using System.Windows.Forms;
using NUnit.Framework;
using Sage.Windows.Forms.AOF.Tests;

namespace Sage.Windows.Forms.Shared.Tests
{
	/// <summary>
	/// The date picker empties on Delete, shown as a space, a digit typed next gives it a date
	/// again, and it shows dates short; the combo
	/// shows typed text, swallows typing once its text is at MaxLength and finds items from the top
	/// of the list.
	/// </summary>
	[TestFixture]
	public class PickerAndComboTests
	{
		private class TypingCombo : ComboBoxAdv1
		{
			public bool Type(Keys key)
			{
				Message msg = new Message();
				return ProcessCmdKey(ref msg, key);
			}

			public int Find(string prefix, int start)
			{
				return FindItem(prefix, false, start, true);
			}
		}

		[Test]
		public void PickerTakesAnEmptyDate()
		{
			Form form = new Form();
			DateTimePickerExt2 picker = new DateTimePickerExt2();
			form.Controls.Add(picker);
			form.Show();
			picker.Value = new DateTime(2024, 3, 9);
			Assert.AreEqual(new DateTime(2024, 3, 9).ToShortDateString(), picker.Text);
			X11.Activate(form);
			picker.Focus();
			X11.Pump(delegate { return picker.Focused; });
			X11.Press(form, Keys.Delete);
			X11.Pump(delegate { return picker.IsNullDate; });
			Assert.AreEqual(" ", picker.Text);
			X11.Type(form, "5");
			X11.Pump(delegate { return !picker.IsNullDate; });
			Assert.IsFalse(picker.IsNullDate);
			form.Dispose();
		}

		[Test]
		public void ComboShowsTypedText()
		{
			Form form = new Form();
			ComboBoxAdv1 combo = new ComboBoxAdv1();
			combo.Items.AddRange(new object[] { "Cladding", "Electrical" });
			form.Controls.Add(combo);
			form.Show();
			X11.Activate(form);
			combo.Focus();
			X11.Pump(delegate { return combo.ContainsFocus; });
			X11.Type(form, "Elec");
			X11.Pump(delegate { return combo.Text == "Elec"; });
			Assert.AreEqual("Elec", combo.Text);
			form.Dispose();
		}

		[Test]
		public void ComboStopsAtMaxLengthAndSearchesFromTheTop()
		{
			Form form = new Form();
			TypingCombo combo = new TypingCombo();
			combo.Items.AddRange(new object[] { "Apple", "Banana", "Avocado" });
			combo.MaxLength = 3;
			form.Controls.Add(combo);
			form.Show();
			combo.Text = "abc";
			combo.Select(3, 0);
			Assert.IsTrue(combo.Type(Keys.D));
			Assert.AreEqual(0, combo.Find("a", 1));
			form.Dispose();
		}
	}
}
