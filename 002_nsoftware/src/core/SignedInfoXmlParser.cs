/*
 * Extends XmlParser to rebuild the text of a SignedInfo element while the document is parsed, so
 * that ThreeDSecureSignatureVerifier can hash it. A flag marks when the parser is inside
 * SignedInfo. The tag and text overrides append to signedInfoText only while that flag is set.
 */
namespace nsoftware.core {
	using System;
	using System.Security.Cryptography;

	internal class SignedInfoXmlParser : XmlParser {
		private bool inSignedInfo;
		internal ibp41fr signedInfoText = new ibp41fr();
		public SignedInfoXmlParser(Object parent, Object context) : base(parent, context) {
		}
		public void Reset() {
			inSignedInfo = false;
			signedInfoText.d();
			base.d();
		}
		public override void b4(string namespaceUri, string localName, string qualifiedName, bool isEmpty) {
			// Matching SignedInfo clears the buffer first, so only the last SignedInfo in a
			// document is kept, and its namespace becomes the default xmlns; nested elements are
			// written with local names only.
			if (i(localName, "SignedInfo") == 0) {
				signedInfoText.d();
				signedInfoText.d("<SignedInfo xmlns=\"");
				signedInfoText.d(namespaceUri);
				signedInfoText.d("\">");
				inSignedInfo = true;
			} else {
				if (!inSignedInfo)
					return;

				signedInfoText.d("<");
				signedInfoText.d(localName);

				// Attributes are written in parser order, each value as returned and wrapped in
				// double quotes.
				for (int index = 0; index < AttributeCount(); index++) {
					signedInfoText.d(" ");
					signedInfoText.d(AttributeName(index));
					signedInfoText.d("=\"");
					signedInfoText.d(AttributeValue(index));
					signedInfoText.d("\"");
				}

				signedInfoText.d(">");
			}
		}
		protected internal int AttributeCount() {
			return q().c();
		}
		protected internal string AttributeName(int index) {
			return ((ibp41je)(q().b(index))).c();
		}
		protected internal string AttributeValue(int index) {
			return ((ibp41je)(q().b(index))).b();
		}
		public override void b5(string namespaceUri, string localName, string qualifiedName, bool isEmpty) {
			if (!inSignedInfo)
				return;

			signedInfoText.d("</");
			signedInfoText.d(localName);
			signedInfoText.d(">");

			// The closing tag is written before the flag drops, so the rebuilt text includes
			// </SignedInfo>.
			if (i(localName, "SignedInfo") == 0) {
				inSignedInfo = false;
			}
		}
		public override void b6(string text) {
			AppendText(text, text.Length);
		}
		public long AppendText(string text, int length) {
			if (!inSignedInfo)
				return 0;

			signedInfoText.c(text, length);
			return 0;
		}
		public override void b7(string text) {
			if (!inSignedInfo)
				return;

			signedInfoText.d(text);
		}

		/// <summary>
		/// Characters outside the range space to '~', including tab and newline, become '&amp;#'
		/// references built from their code value. The five markup characters become named
		/// entities, and everything else is copied as is.
		/// </summary>
		public static int EscapeXml(ibp41fr text) {
			ibp41fr escaped = new ibp41fr();

			for (int index = 0; index < text.e(); index++) {
				char ch = text.a(index);

				if ((ch > '~') || (ch < ' ')) {
					escaped.d("&#");
					escaped.c((int)ch);
					escaped.d(";");
				} else {
					switch (ch) {
						case '<': {
							escaped.d("&lt;");
							break;
						}
						case '>': {
							escaped.d("&gt;");
							break;
						}
						case '\'': {
							escaped.d("&apos;");
							break;
						}
						case '"': {
							escaped.d("&quot;");
							break;
						}
						case '&': {
							escaped.d("&amp;");
							break;
						}
						default: {
							escaped.a(ch);
							break;
						}
					}
				}
			}

			return text.a(escaped.f());
		}
	}
}
