/*
 * Converts an issuer name followed by a certificate serial number to and from a stream. X500Name
 * passes the stream straight to its RdnSequence and adds no wrapper of its own.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class IssuerAndSerialNumber : ibp41g2 {
	internal X500Name issuer = new X500Name();
	internal CertificateSerialNumber serialNumber = new CertificateSerialNumber();

	public IssuerAndSerialNumber() {
		ug = 48;
	}

	public override void dv(ibp41de output) {
		ibp41de content = new ibp41de();

		issuer.dv(content);
		serialNumber.dv(content);

		content.b(ug);
		output.a(content.i(), content.m(), content.r(), content.o());
	}

	public override void dw(ibp41de input) {
		ibp41de content = input.x();
		c(content);

		issuer.dw(content);
		// The serial number must be read after the issuer, because both come from the same content
		// in sequence.
		serialNumber.dw(content);

		content.z();
	}
	// Field names as the callers use them (declaration order).
	internal X500Name a { get { return issuer; } set { issuer = value; } }
	internal CertificateSerialNumber b { get { return serialNumber; } set { serialNumber = value; } }
}
}
