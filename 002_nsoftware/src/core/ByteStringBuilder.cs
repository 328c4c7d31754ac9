using System;

namespace nsoftware.core
{
	internal class ByteStringBuilder
	{

		private ByteBuffer buffer;
		public ByteStringBuilder()
		{
			buffer = new ByteBuffer();
		}

		public int Append(string value)
		{
			if (value != null) buffer.e(TextUtil.e(value));
			return 0;
		}

		public int AppendPrefix(string value, int length)
		{
            if (length > 0) buffer.e(TextUtil.e(TextUtil.a(value, 0, length)));
			return 0;
		}

		public int Append(byte[] value)
		{
			if (value != null) buffer.e(value);
			return 0;
		}

		public int Append(int value)
		{
			buffer.e(TextUtil.e("" + value));
			return 0;
		}

		public int Set(string value)
		{
			if (value == null) value = "";
			buffer.a(TextUtil.e(value));
			return 0;
		}

		public int SetPrefix(string value, int length)
		{
			if (value == null) value = "";
			if (length >= 0) buffer.a(TextUtil.e(TextUtil.a(value, 0, length)));
			return 0;
		}

		public int Set(byte[] value)
		{
			if (value == null) return Clear();
			buffer.a(value);
			return 0;
		}

		public int Append(char value)
		{
			buffer.e((int) ((byte) value));
			return 0;
		}

		public int SetRange(int start, int end)
		{
			buffer.a(buffer.b(start, end));
			return 0;
		}

		public bool ValueEquals(string value)
		{
			if (value == null) value = "";
			return GetString().Equals(value);
		}

		public string GetString()
		{
			return TextUtil.b(buffer.f());
		}

		public byte[] GetBytes()
		{
			return buffer.f();
		}

		public int Clear()
		{
			buffer.c();
			return 0;
		}

		public int GetLength()
		{
			return buffer.b();
		}

		public int Trim()
		{
			Set(GetString().Trim());
			return 0;
		}

		public char CharAt(int index)
		{
			if (index >= buffer.b()) return (char) 0;
			return (char) buffer.c(index);
		}

		public int SetLength(int length)
		{
			if (buffer.b() == length) return 0;
			if (buffer.b() > length) return SetRange(0, length);
			for (int i = buffer.b(); i < length; i++) 
			{
				Append(' ');
			}
			return 0;
		}

		public int Reencode()
		{
			buffer.a(TextUtil.g(buffer.f()));
			return 0;
		}

		public int AppendConverted(string value, int length)
		{
			buffer.e(TextUtil.f(TextUtil.e(value), 0, length));
			return 0;
		}

		public int AppendConverted(byte[] value, int length)
		{
			buffer.e(TextUtil.f(value, 0, length));
			return 0;
		}

		public int AppendFormatted(string value)
		{
			buffer.e(TextUtil.e(TextUtil.a(3, value, true)));
			return 0;
		}

		public override bool Equals(object o)
		{
			if (o is string) 
			{
				return ValueEquals((string) o);
			}
			else 
			{
				return base.Equals(o);
			}
		}
	}
}
