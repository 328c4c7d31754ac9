/*
 * Converts a set of Pkcs9Attribute entries to and from a stream. The constructor sets ug to 49,
 * and that tag is passed to content.b before the buffer is handed to the output.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class AttributeSet : ibp41g2 {
	internal j2cs.ibp41d attributes = new j2cs.ibp41d();

	public AttributeSet() {
		ug = 49;
	}

	public override void dv(ibp41de output) {
		ibp41de content = new ibp41de();

		int i = 0;
		for (; i < attributes.c(); i++) {
			// Every entry must be a Pkcs9Attribute, or writing stops with error 222. The output is
			// left untouched in that case, because entries are first written into the local
			// buffer.
			if (!(attributes.d(i) is Pkcs9Attribute)) throw new LibraryException(222, "Type validation error in SetOfAttributeValues.");
			((Pkcs9Attribute) attributes.d(i)).dv(content);
		}

		content.b(ug);
		output.a(content.i(), content.m(), content.r(), content.o());
	}

	public override void dw(ibp41de input) {
		ibp41de content = input.x();
		c(content);

		// Reading replaces the list instead of appending to it, so entries from an earlier read
		// are dropped. An empty content yields an empty list.
		attributes = new j2cs.ibp41d();
		while (!content.n()) {
			Pkcs9Attribute attribute = new Pkcs9Attribute();
			attribute.b(false);
			attribute.dw(content);
			attributes.Add(attribute);
		}

		content.z();
	}
	// Field names as the callers use them (declaration order).
	internal j2cs.ibp41d a { get { return attributes; } set { attributes = value; } }
}
}
