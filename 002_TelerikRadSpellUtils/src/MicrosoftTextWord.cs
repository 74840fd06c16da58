/*
 * Wraps a Word interop range as a spell-checkable word and tags that range with a Word language ID
 * taken from a culture name when constructed. GetLanguage turns the name into a Word language
 * through its culture LCID. The properties and checks read the range text each time they are
 * called.
 */
using System;
using System.Globalization;
using System.Web;
using Word = Microsoft.Office.Interop.Word;

namespace Telerik.RadSpellUtils
{
    internal class MicrosoftTextWord : ITextWord
    {
        private Word.Range container;
        private string language;

        internal MicrosoftTextWord(Word.Range container, string languageName)
        {
            this.container = container;
            this.language = languageName;
            this.container.LanguageID = MicrosoftTextWord.GetLanguage(this.language);
        }

        internal static Word.WdLanguageID GetLanguage(string languageName)
        {
            // US English is kept when the culture name is rejected.
            Word.WdLanguageID resultLanguage = Word::WdLanguageID.wdEnglishUS;

            try
            {                
                CultureInfo targetCultureInfo = new CultureInfo(languageName);
                // Enum.Parse takes the decimal LCID string, so en-US gives 1033, which is
                // wdEnglishUS.
                resultLanguage = (Word.WdLanguageID)Enum.Parse(typeof(Word.WdLanguageID), targetCultureInfo.LCID.ToString());
            }
            catch (ArgumentException)
            {
            }

            return resultLanguage;
        }

        internal Word.Range Container
        {
            get
            {
                return this.container;
            }
        }

        #region ITextWord Members

        public string Word
        {
            // Trim drops surrounding whitespace, so the range's trailing space is not part of the
            // word.
            get { return this.container.Text.Trim(); }
        }

        public string HtmlWord
        {
            get { return HttpUtility.HtmlEncode(this.Word); }
        }

        public int Offset
        {
            get { return this.container.Start; }
        }

        public bool StartsWithUpper()
        {
            string text = this.container.Text;
            // A digit or punctuation mark first gives false, since upper-casing leaves it
            // unchanged but it is not a letter.
            return (text.ToUpper()[0] == text[0] && char.IsLetter(text[0]));
        }

        public bool AllUpper()
        {
            string text = this.container.Text;
            // Text with no letters, such as "123", also counts as all upper.
            return (text.ToUpper() == text);
        }

        public void MakeUpper()
        {
            this.container.Text = this.container.Text.ToUpper();
        }

        #endregion
    }
}
