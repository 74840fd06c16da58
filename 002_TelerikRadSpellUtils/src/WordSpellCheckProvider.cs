using System;
using System.Diagnostics.CodeAnalysis;
using Word = Microsoft.Office.Interop.Word;

namespace Telerik.RadSpellUtils
{
    /// <summary>
    /// Implements methods that allow integration with the Microsoft Word
    /// AutoCorrect engine.
    /// </summary>
	public class WordSpellCheckProvider : ISpellCheckProvider
	{
		private Word.ApplicationClass application;
		private Word.Document document;
		/// <summary>
		/// Passed by ref for every optional COM parameter left unset.
		/// </summary>
		private object missing = System.Reflection.Missing.Value;
        private string language = "en-US";
        private bool checkForRepeatWords = false;
        private bool checkCapital = false;
        private bool checkWordsWNumbers = false;
        private bool checkAllCaps = false;

        /// <summary>
        /// Creates a new instance of the <see cref="WordSpellCheckProvider"/> class.
        /// </summary>
        public WordSpellCheckProvider()
		{
			this.application = new Word.ApplicationClass();
			this.application.Visible = false;
			this.CreateDocument();
		}

        /// <summary>
        /// Cleans up any resources used by the instance.
        /// </summary>
        ~WordSpellCheckProvider()
		{
			// Runs on the finalizer thread when Close was never called, so the hidden Word process
			// is still quit.
			this.Close();
		}

        /// <summary>
        /// Closes the document used for spell checking and releases the resources. This function does not save the changes of
        /// the document even if someone has modified them programatically. No messages (like prompting to save file
        /// changes) are displayed to the user.
        /// </summary>
		public void Close()
		{
			if (this.application != null)
			{
				this.document = null;

				object missing = null;
				this.application.Quit(
					ref missing, 
					ref missing, 
					ref missing);
				
				// Cleared so repeated Close calls, including the finalizer's, do nothing.
				this.application = null;
			}
		}


        /// <summary>
        /// Gets or sets  the language of the AutoCorrect engine. The format is in such as en-US, bg-BG etc.
        /// <remarks>This property must be set before proofing to have effect.</remarks>
        /// </summary>
        /// <value>The language.</value>
		public string Language
		{
            get
            {
                return this.language;
            }
            set
            {
                // Only affects text loaded or words fetched afterwards; ranges already created
                // keep their language.
                this.language = value;
            }
		}
       

		/// <summary>
		/// Gets a reference to the Word document that is hosting the loaded text.
		/// </summary>
		[CLSCompliant(false)]
		public Word.Document CurrentDocument
		{
			get
			{
				return this.document;
			}
		}

		#region Document handling methods

		private void CreateDocument()
		{
			// The document of the previous text is closed, so documents don't pile up in Word.
			if (this.document != null)
			{
				object doNotSave = Word.WdSaveOptions.wdDoNotSaveChanges;
				this.document.Close(ref doNotSave, ref this.missing, ref this.missing);
			}
			this.document = this.application.Documents.Add(ref this.missing, ref this.missing, ref this.missing, ref this.missing);
			this.document.LanguageDetected = false;
		}

        [SuppressMessage("Microsoft.Globalization", "CA1303:DoNotPassLiteralsAsLocalizedParameters", MessageId = "Telerik.RadSpellUtils.WordSpellCheckProvider.SetDocumentText(System.String)")]
		private void SetDocumentText(string text)
		{
			CreateDocument();
			
			Word.Range range = this.document.Content;
			range.Text = text;
            // Set after the text is inserted so the language covers the new content.
            range.LanguageID = MicrosoftTextWord.GetLanguage(this.Language);			
		}

		private string GetDocumentText()
		{
			if (this.document == null)
				return string.Empty;

			// Word ends the content with a paragraph mark, so this may not return exactly what
			// Text was set to.
			return this.document.Content.Text;
		}

		#endregion
		

		#region ISpellCheckProvider Members

		public ITextWord GetWord(int index)
		{
			// Callers index from zero; Word's Words collection is one-based, so index 0 reads
			// Words[1].
			Word.Range range = this.document.Words[index + 1];
			return new MicrosoftTextWord(range, this.Language);
		}

		public int WordCount
		{
			get { return this.document.Words.Count; }
		}

		public bool CheckForRepeatWords
		{
			get { return this.checkForRepeatWords; }
			set { this.checkForRepeatWords = value; }
		}

		public bool CheckCapital
		{
			get { return this.checkCapital; }
			set { this.checkCapital = value; }
		}

		public bool CheckAllCaps
		{
			get { return this.checkAllCaps; }
			set { this.checkAllCaps = value; }
		}

        public bool CheckWordsWNumbers
        {
            get { return this.checkWordsWNumbers; }
            set
            {
                this.checkWordsWNumbers = value;
                // Application-wide option and inverted: checking words with numbers means not
                // ignoring mixed digits.
                this.application.Options.IgnoreMixedDigits = !CheckWordsWNumbers;
            }
        }

		/// <summary>
		/// Returns true when the word is acceptable. The repeat check runs first, so a repeated
		/// capitalised word is still flagged; previous must be non-null while repeat checking is
		/// on.
		/// </summary>
		public bool CheckWord(ITextWord current, ITextWord previous)
		{
			if (this.CheckForRepeatWords && current.Word == previous.Word)
				return false;

			// With capital checking off, any word starting with an uppercase letter is accepted
			// unchecked.
			if (!this.CheckCapital && current.StartsWithUpper())
				return true;

			if (current is MicrosoftTextWord)
			{
				Word.Range range = ((MicrosoftTextWord)current).Container;				
				return range.SpellingErrors.Count == 0;
			}
			else
			{
                //check words which are not the document's words
				Word.SpellingSuggestions suggestions = this.GetAppSuggestions(current);
				// A missing suggestions object is treated as correct.
				return suggestions == null || suggestions.SpellingErrorType == Word.WdSpellingErrorType.wdSpellingCorrect;
			}
		}

		private Word.SpellingSuggestions GetAppSuggestions(ITextWord word)
		{
			Word.SpellingSuggestions suggestions = null;

			if (word is MicrosoftTextWord)
				suggestions = this.GetSuggestionsForRange((MicrosoftTextWord)word);
			else
				suggestions = this.GetSuggestionsForString(word.Word);

			return suggestions;
		}

		public string[] GetSuggestions(ITextWord word)
		{
			Word.SpellingSuggestions suggestions = this.GetAppSuggestions(word);

			// Correctly spelled words give an empty array, never null.
			if (suggestions == null || suggestions.SpellingErrorType == Word.WdSpellingErrorType.wdSpellingCorrect)
				return new string[0];
									
			string[] resultSuggestions = new string[suggestions.Count];
			for (int i = 0; i < suggestions.Count; i++)
			{
                // Suggestions are one-based too.
				resultSuggestions[i] = suggestions[i + 1].Name;
			}

			return resultSuggestions;
		}

		private Word.SpellingSuggestions GetSuggestionsForRange(MicrosoftTextWord word)
		{
			Word.Range range = word.Container;
			// Goes into the IgnoreUppercase argument, so all-caps words are skipped unless
			// CheckAllCaps is set.
			object ignoreUppercase = !CheckAllCaps;
			return range.GetSpellingSuggestions(
				ref this.missing,
				ref ignoreUppercase,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing);
		}

		private Word.SpellingSuggestions GetSuggestionsForString(string word)
		{
			object ignoreUppercase = !CheckAllCaps;
			return this.application.GetSpellingSuggestions(
				word,
				ref this.missing,
				ref ignoreUppercase,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing,
				ref this.missing);
		}

        /// <summary>
        /// Gets or sets the text.
        /// </summary>
        /// <value>The text.</value>
		public string Text
		{
			get
			{
				return GetDocumentText();
			}
			set
			{
				SetDocumentText(value);
			}
		}

		#endregion
	}
}
