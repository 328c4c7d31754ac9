/*
 * Adds no wrapper of its own. Both directions pass the stream straight to the RdnSequence, so the
 * output is exactly the sequence's output.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class X500Name : ibp41g2 {
	internal RdnSequence rdnSequence = new RdnSequence();

	public X500Name() {
	}

	public override void dv(ibp41de output) {
		rdnSequence.dv(output);
	}

	public override void dw(ibp41de input) {
		rdnSequence.dw(input);
	}
	// Field names as the callers use them (declaration order).
	internal RdnSequence a { get { return rdnSequence; } set { rdnSequence = value; } }
}
}
