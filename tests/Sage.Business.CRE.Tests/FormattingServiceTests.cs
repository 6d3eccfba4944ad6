/*
 * Checks FormattingService against the sample company's section and list settings. It covers
 * formatting and unformatting account numbers, reading single sections, formatting phone numbers,
 * replacing description tokens with the company's names, and reading sections and custom lists
 * while saving is refused. SetUp makes the company current and creates a fresh service before each
 * test.
 */
using System;
using System.Data;
using NUnit.Framework;
using Sage.Configuration;
using Sage.Data.CRE;

namespace Sage.Business.CRE.Tests
{
	/// <summary>
	/// The formatting service on the sample company: GL accounts (field 9) in a 2-character
	/// division and a 4-character base account joined by "-"; the system's standard field 12
	/// (Vendor) with a custom list.
	/// </summary>
	[TestFixture]
	public class FormattingServiceTests
	{
		private FormattingService _service;

		[SetUp]
		public void Company()
		{
			CurrentConnectionInfo.SetAccountingInfo(new AccountingConnectionInfo(PathRegistrar.ResolveUrl(ConstructionData.Folder)));
			_service = new FormattingService();
		}

		[Test]
		public void TextIsFormattedAndUnformattedBySectionRules()
		{
			// Section 1 takes "31" and the "-" punctuation, and section 4 takes "3002";
			// unformatting strips the punctuation again.
			Assert.AreEqual("31-3002", _service.FormatText("GLM_MASTER_ACCOUNT", "AACCT", "313002"));
			Assert.AreEqual("313002", _service.UnformatText("GLM_MASTER_ACCOUNT", "AACCT", "31-3002"));
			// The section index is positional: 2 is the second section, whose section number is 4.
			Assert.AreEqual("3002", _service.GetSection("GLM_MASTER_ACCOUNT", "AACCT", 2, "31-3002"));
			Assert.AreEqual(2, _service.GetSectionCount("GLM_MASTER_ACCOUNT", "AACCT"));
			Assert.AreEqual(4, _service.GetSectionLength(9, 4));
			// ATITLE has no correspondence code, so it needs no formatting.
			Assert.IsFalse(_service.NeedsFormatting("GLM_MASTER_ACCOUNT", "ATITLE"));
		}

		[Test]
		public void PhoneNumbersAreFormatted()
		{
			// Ten digits gain an area code in parentheses, while seven digits get only the dash.
			Assert.AreEqual("(555)555-4567", _service.FormatText("CTL_TS_COMPANY_INFORMATION", "CMPPHN", "5555554567"));
			Assert.AreEqual("555-1234", _service.FormatText("CTL_TS_COMPANY_INFORMATION", "CMPPHN", "5551234"));
		}

		[Test]
		public void DescriptionTokensGiveTheCompanysNames()
		{
			// P gives the plural description, U gives upper case and a bare code gives the field
			// description: [9.4P] becomes "Base Accounts", [9.1U] becomes "DIVISION" and [12]
			// becomes "Vendor".
			Assert.AreEqual("Base Accounts of the DIVISION Vendor", _service.ReplaceDescriptions("[9.4P] of the [9.1U] [12]"));
			// %9.4 is replaced by the section description unchanged.
			Assert.AreEqual("Base Account here", _service.ReplaceRawDescriptions("%9.4 here"));
			Assert.AreEqual("All Base Accounts", GlobalUtilities.ReplaceCustomTokens("All [9.4P]"));
		}

		[Test]
		public void RawDescriptionTokenUsedTwiceIsReplacedTwice()
		{
			Assert.AreEqual("Base Account or Base Account", _service.ReplaceRawDescriptions("%9.4 or %9.4"));
		}

		[Test]
		public void SectionsAndListsAreReadAndSavingIsRefusedWithoutTheDeveloperKey()
		{
			// Filtered to section 4 of field 9, so the first row holds that section's description.
			DataTable sections = _service.GetSectionsForFieldCode(9, 4);
			Assert.AreEqual("Base Account", sections.Rows[0]["Description"]);

			// Field 12 has no list of the company's own: the system's list, its default first.
			DataTable list = _service.GetCustomListForFieldCode(12);
			Assert.AreEqual(new object[] { "Supplier", true, "Supplier", false },
				new object[] { list.Rows[0]["Description"], list.Rows[0]["Default"], list.Rows[1]["Description"], list.Rows[1]["Default"] });

			list.Rows[1]["Description"] = "Subcontractor";
			// The edited list is not saved; the call throws instead.
			InvalidOperationException e = Assert.Throws<InvalidOperationException>(delegate { _service.SaveCustomLists(list); });
			Assert.AreEqual("You do not have write permission.", e.Message);
		}
	}
}
