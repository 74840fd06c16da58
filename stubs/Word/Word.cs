// Stand-in for Word's automation objects, which can't run here (no Word, no COM): only the members
// that 002_TelerikRadSpellUtils calls. A document holds its text; spelling is checked and suggested
// with Debian's Hunspell dictionaries in /usr/share/hunspell.
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using WeCantSpell.Hunspell;

namespace Microsoft.Office.Interop.Word
{
	/// <summary>
	/// Imitates the Word automation objects that the spell-check provider uses: a document keeps
	/// its text in a string and splits it into words with a regular expression. Whether a word is
	/// correct is asked of the application, which loads one Hunspell word list per language on
	/// first use and keeps it for every instance.
	/// </summary>
	public enum WdLanguageID
	{
		wdEnglishUS = 1033
	}

	public enum WdSpellingErrorType
	{
		wdSpellingCorrect = 0,
		wdSpellingNotInDictionary = 1
	}

	public enum WdSaveOptions
	{
		wdDoNotSaveChanges = 0
	}

	public class Options
	{
		public bool IgnoreMixedDigits = true;
	}

	public class ApplicationClass
	{
		static readonly Dictionary<WdLanguageID, WordList> dictionaries = new Dictionary<WdLanguageID, WordList>();

		public readonly Documents Documents;
		public readonly Options Options = new Options();
		public bool Visible;

		public ApplicationClass()
		{
			Documents = new Documents(this);
		}

		/// <summary>
		/// Word's Quit ends the Word application; here it only empties Documents and ignores all
		/// three arguments.
		/// </summary>
		public void Quit(ref object saveChanges, ref object originalFormat, ref object routeDocument)
		{
			Documents.Clear();
		}

		public SpellingSuggestions GetSpellingSuggestions(string word, ref object customDictionary, ref object ignoreUppercase,
			ref object mainDictionary, ref object suggestionMode, ref object customDictionary2, ref object customDictionary3,
			ref object customDictionary4, ref object customDictionary5, ref object customDictionary6, ref object customDictionary7,
			ref object customDictionary8, ref object customDictionary9, ref object customDictionary10)
		{
			return Suggest(word, WdLanguageID.wdEnglishUS, Equals(ignoreUppercase, true));
		}

		internal bool IsCorrect(string word, WdLanguageID language, bool ignoreUppercase)
		{
			word = word.Trim();
			return !word.Any(char.IsLetter) || (Options.IgnoreMixedDigits && word.Any(char.IsDigit))
				|| (ignoreUppercase && word.ToUpper() == word) || Dictionary(language).Check(word);
		}

		internal SpellingSuggestions Suggest(string word, WdLanguageID language, bool ignoreUppercase)
		{
			SpellingSuggestions suggestions = new SpellingSuggestions();
			if (!IsCorrect(word, language, ignoreUppercase))
			{
				suggestions.SpellingErrorType = WdSpellingErrorType.wdSpellingNotInDictionary;
				foreach (string suggestion in Dictionary(language).Suggest(word.Trim()))
					suggestions.Add(new SpellingSuggestion { Name = suggestion });
			}
			return suggestions;
		}

		static WordList Dictionary(WdLanguageID language)
		{
			lock (dictionaries)
			{
				WordList dictionary;
				if (!dictionaries.TryGetValue(language, out dictionary))
				{
					string name = new CultureInfo((int)language).Name.Replace('-', '_');
					dictionary = dictionaries[language] = WordList.CreateFromFiles("/usr/share/hunspell/" + name + ".dic");
				}
				return dictionary;
			}
		}
	}

	public class Documents : List<Document>
	{
		readonly ApplicationClass application;

		internal Documents(ApplicationClass application)
		{
			this.application = application;
		}

		public Document Add(ref object template, ref object newTemplate, ref object documentType, ref object visible)
		{
			Document document = new Document { Application = application };
			Add(document);
			return document;
		}
	}

	public class Document
	{
		static readonly Regex wordPattern = new Regex(@"\w+(?:'\w+)*\s*|[^\w\s]\s*");

		internal ApplicationClass Application;
		internal string Text = "";
		public bool LanguageDetected;

		public void Close(ref object saveChanges, ref object originalFormat, ref object routeDocument)
		{
			Application.Documents.Remove(this);
		}

		public Range Content
		{
			get { return new Range(this, 0, Text.Length); }
		}

		/// <summary>
		/// Each word with its trailing spaces; a punctuation mark is a word of its own.
		/// </summary>
		public Words Words
		{
			get
			{
				Words words = new Words();
				foreach (Match match in wordPattern.Matches(Text))
					words.Add(new Range(this, match.Index, match.Index + match.Length));
				return words;
			}
		}
	}

	public class Words : List<Range>
	{
		public new Range this[int index]
		{
			get { return base[index - 1]; }
		}
	}

	public class Range
	{
		readonly Document document;
		int end;
		public readonly int Start;
		public WdLanguageID LanguageID = WdLanguageID.wdEnglishUS;

		internal Range(Document document, int start, int end)
		{
			this.document = document;
			Start = start;
			this.end = end;
		}

		/// <summary>
		/// Setting it replaces this part of the document.
		/// </summary>
		public string Text
		{
			get { return document.Text.Substring(Start, end - Start); }
			set
			{
				document.Text = document.Text.Substring(0, Start) + value + document.Text.Substring(end);
				end = Start + value.Length;
			}
		}

		public List<Range> SpellingErrors
		{
			get
			{
				return document.Words.Where(word => word.Start >= Start && word.end <= end
					&& !document.Application.IsCorrect(word.Text, LanguageID, false)).ToList();
			}
		}

		public SpellingSuggestions GetSpellingSuggestions(ref object customDictionary, ref object ignoreUppercase,
			ref object mainDictionary, ref object suggestionMode, ref object customDictionary2, ref object customDictionary3,
			ref object customDictionary4, ref object customDictionary5, ref object customDictionary6, ref object customDictionary7,
			ref object customDictionary8, ref object customDictionary9, ref object customDictionary10)
		{
			return document.Application.Suggest(Text, LanguageID, Equals(ignoreUppercase, true));
		}
	}

	public class SpellingSuggestions : List<SpellingSuggestion>
	{
		public WdSpellingErrorType SpellingErrorType = WdSpellingErrorType.wdSpellingCorrect;

		public new SpellingSuggestion this[int index]
		{
			get { return base[index - 1]; }
		}
	}

	public class SpellingSuggestion
	{
		public string Name;
	}
}
