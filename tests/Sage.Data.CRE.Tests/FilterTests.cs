using System.Collections;
using NUnit.Framework;

namespace Sage.Data.CRE
{
	/// <summary>
	/// The filter grammar the bridge and the xSQL generator read WHERE text with.
	/// </summary>
	[TestFixture]
	public class FilterTests
	{
		[Test]
		public void FilterSplitsIntoElementsConnectorsAndTheParenthesesThatGroup()
		{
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
	}
}
