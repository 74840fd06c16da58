namespace Telerik.RadSpellUtils
{
	/// <summary>
	/// A word of the text being checked.
	/// </summary>
	public interface ITextWord
	{
		string Word { get; }

		string HtmlWord { get; }

		int Offset { get; }

		bool StartsWithUpper();

		bool AllUpper();

		void MakeUpper();
	}
}
