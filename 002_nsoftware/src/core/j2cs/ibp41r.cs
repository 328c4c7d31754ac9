using System;

namespace nsoftware.core.j2cs
{
	/// <summary>
	/// Splits a string into tokens at any of a set of delimiter characters
	/// (string tokenizer); the delimiters may be returned as tokens too.
	/// </summary>
	internal class ibp41r
	{
		private string text;
		private string delimiters;
		private bool returnDelimiters;
		private int position = 0;

		internal ibp41r(string text) : this(text, " \t\n\r\f", false) { }

		internal ibp41r(string text, string delimiters) : this(text, delimiters, false) { }

		internal ibp41r(string text, string delimiters, bool returnDelimiters) {
			this.text = text == null ? "" : text;
			this.delimiters = delimiters == null ? "" : delimiters;
			this.returnDelimiters = returnDelimiters;
		}

		private bool IsDelimiter(int index) {
			return delimiters.IndexOf(text[index]) >= 0;
		}

		private int SkipDelimiters(int index) {
			if (!returnDelimiters) {
				while (index < text.Length && IsDelimiter(index)) index++;
			}
			return index;
		}

		// Whether another token follows.
		internal bool c() {
			return SkipDelimiters(position) < text.Length;
		}

		// The next token.
		internal string b() {
			position = SkipDelimiters(position);
			if (position >= text.Length) {
				throw new InvalidOperationException("No more tokens.");
			}
			int start = position;
			if (returnDelimiters && IsDelimiter(position)) {
				position++;
			} else {
				while (position < text.Length && !IsDelimiter(position)) position++;
			}
			return text.Substring(start, position - start);
		}

		// Number of tokens left.
		internal int a() {
			int count = 0;
			int saved = position;
			while (c()) {
				b();
				count++;
			}
			position = saved;
			return count;
		}
	}
}
