using NUnit.Framework;
using nsoftware.core;

namespace nsoftware.Tests
{
	[TestFixture]
	public class TextTests
	{
		[Test]
		public void ConfigValueWithOnlyAnOpeningQuoteTakesTheRest()
		{
			Assert.AreEqual("abc", new ConfigSetting("Name=\"abc").GetValue());
			Assert.AreEqual("abc", new ConfigSetting("Name=\"abc\"").GetValue());
		}

		// Non-ASCII header text goes out as an encoded word; a charset that cannot encode it fails
		// instead of looping.
		[Test, Timeout(10000)]
		public void HeaderEncoderEncodesNonAsciiText()
		{
			Assert.AreEqual("Subject: abc =?UTF-8?B?ZMOpZg==?=", new HeaderEncoder(false).EncodeHeader("Subject: ", "abc d\u00e9f", 70));
			HeaderEncoder unknown = new HeaderEncoder(false);
			unknown.SetCharset("no-such-charset");
			Assert.Throws<LibraryException>(() => unknown.EncodeHeader("Subject: ", "d\u00e9f a", 70));
		}

		// The little-endian fields of the authentication messages, up to the end of the buffer.
		[Test]
		public void LittleEndianValueFillsTheWholeRange()
		{
			byte[] buffer = new byte[4];
			TextUtil.WriteLongLittleEndian(0x04030201L, buffer, 0, 4);
			Assert.AreEqual(new byte[] { 1, 2, 3, 4 }, buffer);
			Assert.AreEqual(0x04030201L, TextUtil.ReadLongLittleEndian(buffer, 0, 4));
		}

		// A path step [@name] selects the element that has the attribute, whatever its value.
		[Test]
		public void XmlPathAttributePredicateTestsPresence()
		{
			XmlParser parser = new XmlParser(null, new object());
			parser.d(true);
			parser.q("<r><e>first</e><e id=\"7\">second</e></r>");
			parser.j("/r/e[@id]");
			Assert.AreEqual("second", parser.t());
			parser.j("/r/e[@id=7]");
			Assert.AreEqual("second", parser.t());
			Assert.Throws<LibraryException>(() => parser.j("/r/e[@name]"));
		}
	}
}
