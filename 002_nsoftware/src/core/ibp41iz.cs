using System;

namespace nsoftware.core
{
	/// <summary>
	/// SignedInfoXmlParser under the name the 3-D Secure core ibp41j9 uses: d() resets the parser and
	/// the collected SignedInfo text, a() / b(i) / a(i) give the attribute count, names and values of the
	/// current element, and the static a(text) escapes XML special characters in place.
	/// </summary>
	internal class ibp41iz : SignedInfoXmlParser
	{
		public ibp41iz(Object parent, Object context) : base(parent, context)
		{
		}

		public new void d()
		{
			Reset();
		}

		public int a()
		{
			return AttributeCount();
		}

		public string a(int index)
		{
			return AttributeValue(index);
		}

		public string b(int index)
		{
			return AttributeName(index);
		}

		public static int a(ibp41fr text)
		{
			return EscapeXml(text);
		}
	}
}
