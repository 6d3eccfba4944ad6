/*
 * Checks that TextService picks an item's text for the thread's culture, and that
 * FieldReplacementService fills #NAME# tokens from a list of values.
 */
using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Threading;
using NUnit.Framework;

namespace Sage.Business.CRE.Tests
{
	[TestFixture]
	public class TextTests
	{
		[Test]
		public void TextServiceGivesTheItemOfTheCurrentCulture()
		{
			string file = Path.Combine(Path.GetTempPath(), "texts-" + Guid.NewGuid().ToString("N") + ".xml");
			File.WriteAllText(file, "<Texts><Greeting><Item><culture lang='' value='Hello'/><culture lang='fr-CA' value='Bonjour'/></Item></Greeting>"
				+ "<Steps><Item value='Pick the jobs' type='plain'/><Item value='Only here' culture='xx-XX'/><Item>Move them</Item></Steps></Texts>");
			CultureInfo culture = Thread.CurrentThread.CurrentCulture;
			// The test changes the thread culture, so it restores the culture and deletes the file
			// in finally.
			try
			{
				TextService texts = new TextService(file);
				Thread.CurrentThread.CurrentCulture = new CultureInfo("fr-CA");
				Assert.AreEqual("Bonjour", texts.GetText("Greeting/Item"));
				Thread.CurrentThread.CurrentCulture = new CultureInfo("en-CA");
				// en-CA has no entry of its own, so the entry with an empty lang gives "Hello".
				Assert.AreEqual("Hello", texts.GetText("Greeting/Item"));
				// The item marked xx-XX yields "" under en-CA, and the third item's value comes
				// from its element text.
				Assert.AreEqual(new string[] { "Pick the jobs", "", "Move them" }, texts.GetTextCollection("Steps").ToArray(typeof(string)));
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = culture;
				File.Delete(file);
			}
		}

		[Test]
		public void FieldReplacementFillsTheTokensFromTheLastValue()
		{
			FieldReplacementService service = new FieldReplacementService(new string[] { "03-001", "12" });
			Assert.AreEqual("Job 03-001 has 12 cost codes", service.ReplaceFields("Job #JOB# has #COUNT# cost codes"));
		}

		[Test]
		public void FieldReplacementLeavesTheTokensItHasNoValueFor()
		{
			// With one value, 12 lands in the last token and #JOB# stays, so values pair with
			// tokens counting from the end.
			FieldReplacementService service = new FieldReplacementService(new string[] { "12" });
			Assert.AreEqual("Job #JOB# has 12 cost codes", service.ReplaceFields("Job #JOB# has #COUNT# cost codes"));
		}
	}
}
