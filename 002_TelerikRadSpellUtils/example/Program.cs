using System;
using Telerik.RadSpellUtils;

namespace Example
{
	/// <summary>
	/// Checks the spelling of a text: Example.exe "text" [language, such as en-GB].
	/// Prints each flagged word with its suggestions.
	/// </summary>
	class Program
	{
		static void Main(string[] args)
		{
			WordSpellCheckProvider provider = new WordSpellCheckProvider();
			if (args.Length > 1)
				provider.Language = args[1];
			provider.Text = args[0];

			ITextWord previous = null;
			for (int i = 0; i < provider.WordCount; i++)
			{
				ITextWord word = provider.GetWord(i);
				// the first word has no previous word to repeat
				provider.CheckForRepeatWords = previous != null;
				if (!provider.CheckWord(word, previous))
					Console.WriteLine(word.Word + ": " + string.Join(", ", provider.GetSuggestions(word)));
				previous = word;
			}
			provider.Close();
		}
	}
}
