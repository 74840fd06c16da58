namespace Telerik.RadSpellUtils
{
	/// <summary>
	/// Holds a text, gives its words and checks their spelling.
	/// </summary>
	public interface ISpellCheckProvider
	{
		ITextWord GetWord(int index);

		int WordCount { get; }

		bool CheckForRepeatWords { get; set; }

		bool CheckCapital { get; set; }

		bool CheckAllCaps { get; set; }

		bool CheckWordsWNumbers { get; set; }

		bool CheckWord(ITextWord current, ITextWord previous);

		string[] GetSuggestions(ITextWord word);

		string Text { get; set; }
	}
}
