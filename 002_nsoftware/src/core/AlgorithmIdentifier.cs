/*
 * Converts an algorithm identifier and its optional parameters to and from a stream. dv writes the
 * algorithm first into a fresh buffer, and then the parameters only when parameters.b() is true,
 * before passing that buffer to the output. dw reads the two parts back in the same order.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class AlgorithmIdentifier : ibp41g2 {
	internal ibp41dh algorithm = new ibp41dh();
	public ibp41g2 parameters = new ibp41g2();

	public AlgorithmIdentifier() {
		ug = 48;
		parameters.b(false);
		parameters.a(true);
	}

	public override void dv(ibp41de output) {
		ibp41de content = new ibp41de();

		algorithm.dv(content);
		if (parameters.b()) parameters.dv(content);

		content.b(ug);
		output.a(content.i(), content.m(), content.r(), content.o());
	}

	public override void dw(ibp41de input) {
		ibp41de content = input.x();
		c(content);

		algorithm.dw(content);

		parameters.a(!content.n());

		if (!parameters.b()) {
			content.z();
		} else {
			parameters.dw(content);
			parameters.b(content);
			content.z();
		}
	}
	// Field names as the callers use them (declaration order).
	internal ibp41dh a { get { return algorithm; } set { algorithm = value; } }
	internal ibp41g2 b { get { return parameters; } set { parameters = value; } }
}
}
