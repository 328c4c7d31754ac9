/*
 * One recipient's record: the version, the issuer and serial number, the key encryption algorithm
 * and the encrypted key, always read and written in that order. EncryptedKey does not override dv,
 * so unlike EncryptedContent it is written even when it is empty.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class RecipientInfo : ibp41g2 {
	internal CmsVersion version = new CmsVersion();
	internal IssuerAndSerialNumber issuerAndSerialNumber = new IssuerAndSerialNumber();
	internal KeyEncryptionAlgorithmIdentifier keyEncryptionAlgorithm = new KeyEncryptionAlgorithmIdentifier();
	internal EncryptedKey encryptedKey = new EncryptedKey();

	public RecipientInfo() {
		ug = 48;
	}

	public override void dv(ibp41de output) {
		ibp41de content = new ibp41de();

		version.dv(content);
		issuerAndSerialNumber.dv(content);
		keyEncryptionAlgorithm.dv(content);
		encryptedKey.dv(content);

		content.b(ug);
		output.a(content.i(), content.m(), content.r(), content.o());
	}

	public override void dw(ibp41de input) {
		ibp41de content = input.x();
		c(content);

		version.dw(content);
		issuerAndSerialNumber.dw(content);
		keyEncryptionAlgorithm.dw(content);
		encryptedKey.dw(content);

		content.z();
	}
}
}
