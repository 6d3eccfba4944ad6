/*
 * Declares internal contracts: one prepares a control from a data field and a formatting service
 * and returns a bool, and one applies spell-check actions to misspelled words.
 */
using System.Windows.Forms;

namespace Sage.Windows.Forms.AOF
{
	internal interface IControlInitializer
	{
		bool Initialize(object c, Sage.Data.CRE.IDataField field, Sage.Business.CRE.FormattingService services);
	}

	internal interface ISpellCheckEngine
	{
		void IgnoreAll(MisspelledWord word);
		void AddToDictionary(MisspelledWord word);
		void AutoCorrectWord(MisspelledWord word, string newWord);
		void CorrectWord(MisspelledWord word, string newWord);
		void SetContextMenu(ContextMenu menu);
	}
}
