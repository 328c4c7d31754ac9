/*
 * Groups a content type, a content encryption algorithm and the encrypted payload, and converts
 * them to and from a stream in that fixed order. Because the payload is optional, a null or empty
 * one still writes the first two fields. Pkcs12CertStore reaches the algorithm and the payload
 * through the b and c properties in order to decrypt them.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class EncryptedContentInfo : ibp41g2 {
	internal ContentTypeOid contentType = new ContentTypeOid();
	internal ContentEncryptionAlgorithmIdentifier contentEncryptionAlgorithm = new ContentEncryptionAlgorithmIdentifier();
	internal EncryptedContent encryptedContent = new EncryptedContent();

	public EncryptedContentInfo() {
		ug = 48;
		// The value 128 is applied to the payload only here. A payload assigned later through the
		// c property does not get it.
		encryptedContent.a(128);
	}

	public override void dv(ibp41de output) {
		ibp41de content = new ibp41de();

		contentType.dv(content);
		contentEncryptionAlgorithm.dv(content);
		encryptedContent.dv(content);

		content.b(ug);
		output.a(content.i(), content.m(), content.r(), content.o());
	}

	public override void dw(ibp41de input) {
		ibp41de content = input.x();
		c(content);

		contentType.dw(content);
		contentEncryptionAlgorithm.dw(content);
		encryptedContent.dw(content);

		content.z();
	}
	// Field names as the callers use them (declaration order).
	internal ContentTypeOid a { get { return contentType; } set { contentType = value; } }
	internal ContentEncryptionAlgorithmIdentifier b { get { return contentEncryptionAlgorithm; } set { contentEncryptionAlgorithm = value; } }
	internal EncryptedContent c { get { return encryptedContent; } set { encryptedContent = value; } }
}
}
