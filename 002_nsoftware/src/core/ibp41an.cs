using System;

namespace nsoftware.core
{
	/// <summary>
	/// XmlElementWriter under the name the payment-file record model ibp41cq uses.
	/// </summary>
	internal class ibp41an : XmlElementWriter
	{
		public static int a(ByteStringBuilder output, string name, string value)
		{
			return WriteElement(output, name, value);
		}

		public static int a(ByteStringBuilder output, string name, string value, bool writeEmpty)
		{
			return WriteElement(output, name, value, writeEmpty);
		}

		public static int a(ByteStringBuilder output, string name, int value)
		{
			return WriteElement(output, name, value);
		}

		public static int a(ByteStringBuilder output, string name, long value)
		{
			return WriteElement(output, name, value);
		}
	}
}
