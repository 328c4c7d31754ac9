namespace nsoftware.core
{
	internal class XmlElementWriter
	{

		public static int WriteElement(ByteStringBuilder output, string name, string value, bool writeEmpty)
		{
			if (!writeEmpty) 
			{
				if (value == null || LengthOf(value) == 0) return 0;
			}
			output.Append('<');
			output.Append(name);
			output.Append('>');
			output.Append(value);
			output.Append("</");
			output.Append(name);
			output.Append(">");
			return 0;
		}

		public static int WriteElement(ByteStringBuilder output, string name, int value, bool writeEmpty)
		{
			return WriteElement(output, name, "" + value, writeEmpty);
		}

		public static int WriteElement(ByteStringBuilder output, string name, string value)
		{
			return WriteElement(output, name, value, false);
		}

		public static int WriteElement(ByteStringBuilder output, string name, int value)
		{
			return WriteElement(output, name, value, false);
		}

		private static int LengthOf(string value)
		{
			if (value == null) return 0;
			return value.Length;
		}

		public static int WriteElement(ByteStringBuilder output, string name, long value, bool writeEmpty)
		{
			return WriteElement(output, name, "" + value, writeEmpty);
		}

		public static int WriteElement(ByteStringBuilder output, string name, long value)
		{
			return WriteElement(output, name, value, false);
		}
	}
}
