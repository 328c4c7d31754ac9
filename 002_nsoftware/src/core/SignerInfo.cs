/*
 * Holds one signer's data. In order, it has a version, the issuer and serial number, a digest
 * algorithm, optional authenticated attributes marked 160, the digest encryption algorithm, the
 * encrypted digest and optional unauthenticated attributes marked 161. dv writes each optional set
 * only when its b() holds. dw reads each optional set only when body.d() equals its value.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class SignerInfo : ibp41g2 
{
	internal CmsVersion version = new CmsVersion();
	internal IssuerAndSerialNumber issuerAndSerialNumber = new IssuerAndSerialNumber();
	internal DigestAlgorithmIdentifier digestAlgorithm = new DigestAlgorithmIdentifier();
	internal AttributeSet authenticatedAttributes = new AttributeSet();
	internal DigestEncryptionAlgorithmIdentifier digestEncryptionAlgorithm = new DigestEncryptionAlgorithmIdentifier();
	internal EncryptedDigest encryptedDigest = new EncryptedDigest();
	internal ibp41ju unauthenticatedAttributes = new ibp41ju();
	public SignerInfo()
	{
		ug = 48;
		// Both attribute sets start with a(false) and get ug values 160 and 161, which dv applies
		// again through a() before writing.
		authenticatedAttributes.a(false);
		unauthenticatedAttributes.a(false);
		authenticatedAttributes.ug = 160;
		unauthenticatedAttributes.ug = 161;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		version.dv(body);
		issuerAndSerialNumber.dv(body);
		digestAlgorithm.dv(body);
		if (authenticatedAttributes.b())
		{
			authenticatedAttributes.a(160);
			authenticatedAttributes.dv(body);
		}
		digestEncryptionAlgorithm.dv(body);
		encryptedDigest.dv(body);
		if (unauthenticatedAttributes.b())
		{
			unauthenticatedAttributes.a(161);
			unauthenticatedAttributes.dv(body);
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
	}

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		version.dw(body);
		issuerAndSerialNumber.dw(body);
		digestAlgorithm.dw(body);
		// The authenticated set sits between digestAlgorithm and digestEncryptionAlgorithm, so
		// this check must come before digestEncryptionAlgorithm.dw.
		if (body.d() == 160)
		{
			authenticatedAttributes.a(true);
			authenticatedAttributes.dw(body);
		}
		else
			authenticatedAttributes.a(false);
		digestEncryptionAlgorithm.dw(body);
		encryptedDigest.dw(body);
		if (body.d() == 161)
		{
			unauthenticatedAttributes.a(true);
			unauthenticatedAttributes.dw(body);
		}
		else
			unauthenticatedAttributes.a(false);
		body.z();
	}
}
}
