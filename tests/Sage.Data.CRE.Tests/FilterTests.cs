/*
 * Checks how ParenRemover splits a filter string into tokens, and how the bridge's ExecuteScan
 * applies the _RNF_ record window and the _RLS_ authorization list to the three cost codes. The
 * data folder is made for the test and released in finally.
 */
using System;
using System.Collections;
using System.Data;
using NUnit.Framework;
using Sage.Data.CRE.Transactional;

namespace Sage.Data.CRE
{
	/// <summary>
	/// The filter grammar the bridge and the xSQL generator read WHERE text with, and its
	/// pseudo-fields: the record window _RNF_ and the record-level security list _RLS_.
	/// </summary>
	[TestFixture]
	public class FilterTests
	{
		[Test]
		public void FilterSplitsIntoElementsConnectorsAndTheParenthesesThatGroup()
		{
			// Outer parentheses are stripped and AND becomes &&. Quoted text keeps its own
			// parentheses and its 'and', and the value list after _RLS_= loses its parentheses.
			ArrayList tokens = new ParenRemover().Process("(((FLDCODE = 'a and (b)') AND _RLS_=(1, 2)) || SECTION<>0)");
			string[] texts = new string[tokens.Count];
			for (int i = 0; i < tokens.Count; i++)
			{
				texts[i] = ((IToken)tokens[i]).Text.Trim();
			}
			Assert.AreEqual(new string[] { "(", "FLDCODE = 'a and (b)'", "&&", "_RLS_=1, 2", ")", "||", "SECTION<>0" }, texts);
			Assert.IsInstanceOf<ElementToken>(tokens[1]);
			Assert.IsInstanceOf<OrToken>(tokens[5]);
		}

		[Test]
		public void RecordWindowCountsTheRecordsThatPassAndSecurityNamesAuthorizations()
		{
			string root = TestDataFolder.Make();
			tsDbConnection connection = TestDataFolder.Connect(root);
			IDataBridge bridge = connection.DataBridge;
			Func<string, object[]> codes = filter =>
				Array.ConvertAll(bridge.ExecuteScan(TestDataFolder.CostCodes, filter, null, null, null, null, LockAction.NONE).Select(), r => r["CODE"]);
			try
			{
				Assert.AreEqual(new object[] { "200", "300" }, codes("_RNF_=1,2"));
				// The window counts only records that pass the rest of the filter: STATUS = 'Open'
				// leaves 100 and 200, and starting at position 1 leaves 200. Likewise _RNF_=1,2 on
				// all three codes gives 200 and 300.
				Assert.AreEqual(new object[] { "200" }, codes("STATUS = 'Open' AND _RNF_=1,5"));
				Assert.AreEqual(new object[] { "100", "200", "300" }, codes("_RLS_=(1)"));
				// The dictionary defines only authorization 1, so 4 fails when marshalled, while a
				// non-numeric entry fails earlier, in the filter builder.
				Assert.Throws<TSMarshalDataException>(() => codes("_RLS_=(4)"), "no authorization 4 in the dictionary");
				Assert.Throws<FilterBuilderException>(() => codes("_RLS_=(one)"));
			}
			finally
			{
				connection.Close();
				TestDataFolder.Remove(root);
			}
		}
	}
}
