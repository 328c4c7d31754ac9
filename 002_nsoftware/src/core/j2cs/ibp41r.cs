namespace nsoftware.core.j2cs
{
/// <summary>
/// Splits a string into tokens at any of a set of delimiter characters
/// (white space by default); the delimiters can be returned as tokens too.
/// </summary>
internal class ibp41r
{
	private string text;
	private string delimiters;
	private bool returnDelimiters;
	private int position = 0;

	internal ibp41r(string text) : this(text, " \t\n\r\f", false) {}

	internal ibp41r(string text, string delimiters) : this(text, delimiters, false) {}

	internal ibp41r(string text, string delimiters, bool returnDelimiters)
	{
		this.text = (text == null) ? "" : text;
		this.delimiters = delimiters;
		this.returnDelimiters = returnDelimiters;
	}

	private int SkipDelimiters(int from)
	{
		if (!returnDelimiters)
		{
			while (from < text.Length && delimiters.IndexOf(text[from]) >= 0) from++;
		}
		return from;
	}

	/// <summary>Whether another token follows.</summary>
	public bool c()
	{
		return SkipDelimiters(position) < text.Length;
	}

	/// <summary>Returns the next token.</summary>
	public string b()
	{
		position = SkipDelimiters(position);
		if (position >= text.Length)
		{
			throw new System.InvalidOperationException("No more tokens.");
		}
		int start = position;
		if (delimiters.IndexOf(text[position]) >= 0)
		{
			position++;
		}
		else
		{
			while (position < text.Length && delimiters.IndexOf(text[position]) < 0) position++;
		}
		return text.Substring(start, position - start);
	}
}
}
