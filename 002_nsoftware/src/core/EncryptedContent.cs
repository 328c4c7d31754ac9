/*
 * Makes the payload optional. A null or empty array writes output.a(false) instead of the payload,
 * and reading is skipped when input.v() is true.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class EncryptedContent : ibp41hi {
	public override void dv(ibp41de output) {
		if (a == null || a.Length == 0) {
			output.a(false);
		} else {
			base.dv(output);
		}
	}

	public override void dw(ibp41de input) {
		if (!input.v()) {
			base.dw(input);
		}
	}

	public EncryptedContent() {
	}
}
}
