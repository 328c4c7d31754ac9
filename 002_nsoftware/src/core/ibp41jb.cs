using System;

namespace nsoftware.core
{
	/// <summary>
	/// FieldFormatter under the name the payment-file record model ibp41cq uses: a writes a field
	/// left-justified (text) or zero-filled (number), b writes text right-justified with zeros;
	/// a/c/d(string) test for alphanumeric, numeric and alphabetic text.
	/// </summary>
	internal class ibp41jb : FieldFormatter
	{
		public int a(ByteStringBuilder output, string value, int width)
		{
			return WriteLeft(output, value, width);
		}

		public int a(ByteStringBuilder output, int value, int width)
		{
			return WriteNumber(output, value, width);
		}

		public int a(ByteStringBuilder output, long value, int width)
		{
			return WriteNumber(output, value, width);
		}

		public int b(ByteStringBuilder output, string value, int width)
		{
			return WriteRight(output, value, width);
		}

		public bool a(string value)
		{
			return IsAlphanumeric(value);
		}

		public bool c(string value)
		{
			return IsNumeric(value);
		}

		public bool d(string value)
		{
			return IsAlphabetic(value);
		}
	}
}
