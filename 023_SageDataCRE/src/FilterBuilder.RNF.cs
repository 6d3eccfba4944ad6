using System;
using System.Collections;

namespace Sage.Data.CRE
{
	internal partial class FilterBuilder
	{
		/// <summary>
		/// The pseudo-field _RNF_=first,last (each a number or a parameter) sets the window of
		/// record numbers a scan keeps; like _RLS_ it is taken out of the filters.
		/// </summary>
		private static bool CheckRNF(string fieldName, string operation, string fieldValue, Hashtable parameterHash, ref DictionaryEntry rnfPair)
		{
			if( fieldName != "_RNF_" || operation != "=" )
			{
				return false;
			}

			string[] values = fieldValue.Split(new char[] {','});
			try
			{
				rnfPair = new DictionaryEntry(Convert.ToInt32(GetValue(values[0].Trim(), parameterHash)), Convert.ToInt32(GetValue(values[1].Trim(), parameterHash)));
			}
			catch( Exception e )
			{
				throw new FilterBuilderException(String.Format("Unable to convert arguments to integers: {0}. Syntax is _RNF_=(first, last). Error: {1}", fieldValue, e.Message));
			}
			return true;
		}
	}
}
