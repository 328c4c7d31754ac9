using System;
using System.Text;

namespace nsoftware.core.j2cs
{
	/// <summary>
	/// Growable text buffer (string builder) the library builds requests and
	/// messages with.
	/// </summary>
	internal class ibp41a
	{
		private StringBuilder text;

		internal ibp41a() { text = new StringBuilder(); }

		internal ibp41a(int capacity) { text = new StringBuilder(capacity); }

		internal ibp41a(string value) { text = new StringBuilder(value); }

		// Appending.
		internal ibp41a a(string value) { text.Append(value); return this; }

		internal ibp41a a(char value) { text.Append(value); return this; }

		internal ibp41a a(object value) { text.Append(value); return this; }

		internal ibp41a a(ibp41a value) { text.Append(value == null ? "null" : value.b()); return this; }

		// Length.
		internal int a() { return text.Length; }

		internal void b(int length) { text.Length = length; }

		// Reading.
		internal string b() { return text.ToString(); }

		internal char c(int index) { return text[index]; }

		internal char d(int index) { return text[index]; }

		internal string a(int start, int count) { return text.ToString(start, count); }

		public override string ToString() { return text.ToString(); }
	}
}
