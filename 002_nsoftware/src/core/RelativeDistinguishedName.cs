/*
 * A set of AttributeTypeAndValue pairs that forms one component of a name, converted to and from a
 * stream.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class RelativeDistinguishedName : ibp41g2 {
	internal j2cs.ibp41d values = new j2cs.ibp41d();

	public RelativeDistinguishedName() {
		ug = 49;
	}

	public override void dv(ibp41de output) {
		ibp41de content = new ibp41de();

		int i = 0;
		for (; i < values.c(); i++) {
			// Only AttributeTypeAndValue entries may be written. Any other object raises error
			// 222, and nothing is sent to the output.
			if (!(values.d(i) is AttributeTypeAndValue)) throw new LibraryException(222, "Type validation error in RDNSequence.");
			((AttributeTypeAndValue) values.d(i)).dv(content);
		}

		content.b(ug);
		output.a(content.i(), content.m(), content.r(), content.o());
	}

	public override void dw(ibp41de input) {
		ibp41de content = input.x();
		c(content);

		// Reading replaces the list and adds pairs until content.n() is true, so an empty content
		// gives an empty set.
		values = new j2cs.ibp41d();
		while (!content.n()) {
			AttributeTypeAndValue value = new AttributeTypeAndValue();
			value.dw(content);
			values.Add(value);
		}

		content.z();
	}
	// Field names as the callers use them (declaration order).
	internal j2cs.ibp41d a { get { return values; } set { values = value; } }
}
}
