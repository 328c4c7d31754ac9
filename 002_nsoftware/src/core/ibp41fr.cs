using System;

namespace nsoftware.core
{
	/// <summary>
	/// ByteStringBuilder under the name its callers use: a/d set and append text, b appends bytes or
	/// URL-encoded text, c() bytes, e() length, f() text.
	/// </summary>
	internal class ibp41fr : ByteStringBuilder
	{
		public int a(string value)
		{
			return Set(value);
		}

		public int a(byte[] value)
		{
			return Set(value);
		}

		public int a(string value, int length)
		{
			return SetPrefix(value, length);
		}

		public int a(byte[] value, int length)
		{
			Set(value);
			return SetLength(length);
		}

		public int a(char value)
		{
			return Append(value);
		}

		public char a(int index)
		{
			return CharAt(index);
		}

		public int a()
		{
			return Reencode();
		}

		public int b()
		{
			return Trim();
		}

		public int b(int length)
		{
			return SetLength(length);
		}

		public int b(byte[] value)
		{
			return Append(value);
		}

		public int b(string value)
		{
			return AppendFormatted(value);
		}

		public int b(string value, int length)
		{
			return AppendPrefix(value, length);
		}

		public byte[] c()
		{
			return GetBytes();
		}

		public int c(int value)
		{
			return Append(value);
		}

		public bool c(string value)
		{
			return ValueEquals(value);
		}

		public int c(string value, int length)
		{
			return AppendConverted(value, length);
		}

		public int d()
		{
			return Clear();
		}

		public int d(string value)
		{
			return Append(value);
		}

		public int e()
		{
			return GetLength();
		}

		public string f()
		{
			return GetString();
		}
	}
}
