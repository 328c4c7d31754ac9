/*
 * An ordered list of RelativeDistinguishedName entries, converted to and from a stream. The list
 * order is kept in both directions.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class RdnSequence : ibp41g2 {
	internal j2cs.ibp41d relativeNames = new j2cs.ibp41d();

	public RdnSequence() {
		ug = 48;
	}

	public override void dv(ibp41de output) {
		ibp41de content = new ibp41de();

		int i = 0;
		for (; i < relativeNames.c(); i++) {
			// Any other object in the list raises error 222 before anything is passed to the
			// output.
			if (!(relativeNames.d(i) is RelativeDistinguishedName)) throw new LibraryException(222, "Type validation error in RDNSequence.");
			((RelativeDistinguishedName) relativeNames.d(i)).dv(content);
		}

		content.b(ug);
		output.a(content.i(), content.m(), content.r(), content.o());
	}

	public override void dw(ibp41de input) {
		ibp41de content = input.x();
		c(content);

		// Reading discards the old list and adds one entry per item until content.n() is true.
		// Each entry is itself a set of type and value pairs.
		relativeNames = new j2cs.ibp41d();
		while (!content.n()) {
			RelativeDistinguishedName relativeName = new RelativeDistinguishedName();
			relativeName.dw(content);
			relativeNames.Add(relativeName);
		}

		content.z();
	}
	// Field names as the callers use them (declaration order).
	internal j2cs.ibp41d a { get { return relativeNames; } set { relativeNames = value; } }
}
}
