/*
 * Checks WordSpellCheckProvider through its public members. Each test builds a provider over a
 * short text, takes words by index, and asserts what CheckWord and GetSuggestions give before and
 * after one of the provider's switches is turned on. Together the tests pin down that a
 * punctuation mark is a word of its own and that words not taken from the text can be checked too.
 */
using Xunit;

namespace Telerik.RadSpellUtils.Tests
{
	public class WordSpellCheckProviderTests
	{
		/// <summary>
		/// Sets Language before Text, the same order Program uses; en-US is the default so tests
		/// that pass no language check against US English.
		/// </summary>
		static WordSpellCheckProvider Provider(string text, string language = "en-US")
		{
			WordSpellCheckProvider provider = new WordSpellCheckProvider();
			provider.Language = language;
			provider.Text = text;
			return provider;
		}

		/// <summary>
		/// A word that is not one of the document's words.
		/// </summary>
		class CallerWord : ITextWord
		{
			readonly string word;

			public CallerWord(string word)
			{
				this.word = word;
			}

			public string Word { get { return word; } }
			public string HtmlWord { get { return word; } }
			/// <summary>
			/// Offset and the case answers are fixed and MakeUpper does nothing, so this word
			/// carries no position or capitalisation for the provider to act on.
			/// </summary>
			public int Offset { get { return 0; } }
			public bool StartsWithUpper() { return false; }
			public bool AllUpper() { return false; }
			public void MakeUpper() { }
		}

		[Fact]
		public void GivesTheWordsOfItsText()
		{
			// The '&' stands alone as a word, so the text has three words.
			WordSpellCheckProvider provider = Provider("Fish & chips");
			Assert.Equal(3, provider.WordCount);
			Assert.Equal("Fish", provider.GetWord(0).Word);
			ITextWord word = provider.GetWord(1);
			// Offset 5 is the index of '&' in "Fish & chips" (F is 0, the space is 4), and
			// HtmlWord gives it HTML-encoded.
			Assert.Equal(5, word.Offset);
			Assert.Equal("&amp;", word.HtmlWord);
			provider.Close();
		}

		[Fact]
		public void FlagsAMisspeltWordAndPassesACorrectOne()
		{
			WordSpellCheckProvider provider = Provider("hause house");
			// The first word is checked with no previous word, as Program does for index 0.
			Assert.False(provider.CheckWord(provider.GetWord(0), null));
			Assert.True(provider.CheckWord(provider.GetWord(1), provider.GetWord(0)));
		}

		[Fact]
		public void SuggestsTheRightWordForAMisspeltOneOnly()
		{
			WordSpellCheckProvider provider = Provider("hause house");
			Assert.Contains("house", provider.GetSuggestions(provider.GetWord(0)));
			Assert.Empty(provider.GetSuggestions(provider.GetWord(1)));
		}

		[Fact]
		public void ChecksInTheChosenLanguage()
		{
			// "colour" is British spelling, so it passes under en-GB and fails under the default
			// en-US.
			WordSpellCheckProvider british = Provider("colour", "en-GB");
			Assert.True(british.CheckWord(british.GetWord(0), null));
			WordSpellCheckProvider provider = Provider("colour");
			Assert.False(provider.CheckWord(provider.GetWord(0), null));
		}

		[Fact]
		public void MakeUpperChangesTheText()
		{
			WordSpellCheckProvider provider = Provider("big red bus");
			// Upper-casing the second word writes back into the provider's Text and leaves the
			// words around it and their spaces as they were.
			provider.GetWord(1).MakeUpper();
			Assert.Equal("big RED bus", provider.Text);
		}

		[Fact]
		public void FlagsARepeatedWordOnlyWhenAsked()
		{
			WordSpellCheckProvider provider = Provider("the the");
			// With CheckForRepeatWords off, a word equal to the previous one passes; turning the
			// switch on makes the same call fail.
			Assert.True(provider.CheckWord(provider.GetWord(1), provider.GetWord(0)));
			provider.CheckForRepeatWords = true;
			Assert.False(provider.CheckWord(provider.GetWord(1), provider.GetWord(0)));
		}

		[Fact]
		public void ChecksACapitalisedWordOnlyWhenAsked()
		{
			// "Hause" is misspelt but capitalised, so it passes until CheckCapital is on.
			WordSpellCheckProvider provider = Provider("Hause");
			Assert.True(provider.CheckWord(provider.GetWord(0), null));
			provider.CheckCapital = true;
			Assert.False(provider.CheckWord(provider.GetWord(0), null));
		}

		[Fact]
		public void ChecksAWordWithDigitsOnlyWhenAsked()
		{
			// The digit makes "hause1" pass until CheckWordsWNumbers is on.
			WordSpellCheckProvider provider = Provider("hause1");
			Assert.True(provider.CheckWord(provider.GetWord(0), null));
			provider.CheckWordsWNumbers = true;
			Assert.False(provider.CheckWord(provider.GetWord(0), null));
		}

		[Fact]
		public void SuggestsForAnAllCapitalsWordOnlyWhenAsked()
		{
			// An all-capitals misspelling gets no suggestions until CheckAllCaps is on, and the
			// suggestions then come in capitals.
			WordSpellCheckProvider provider = Provider("HAUSE");
			Assert.Empty(provider.GetSuggestions(provider.GetWord(0)));
			provider.CheckAllCaps = true;
			Assert.Contains("HOUSE", provider.GetSuggestions(provider.GetWord(0)));
		}

		[Fact]
		public void AnUnknownLanguageFallsBackToUSEnglish()
		{
			// An unrecognised language name ends up in US English, so "colour" fails and "color"
			// passes.
			WordSpellCheckProvider provider = Provider("colour color", "no-such-language");
			Assert.False(provider.CheckWord(provider.GetWord(0), null));
			Assert.True(provider.CheckWord(provider.GetWord(1), null));
		}

		[Fact]
		public void ChecksACallersOwnWordThroughTheApplication()
		{
			// The provider's text is empty, yet words not taken from it are still checked and
			// given suggestions.
			WordSpellCheckProvider provider = Provider("");
			Assert.False(provider.CheckWord(new CallerWord("hause"), null));
			Assert.Contains("house", provider.GetSuggestions(new CallerWord("hause")));
			Assert.True(provider.CheckWord(new CallerWord("house"), null));
		}
	}
}
