/*
 * Holds a signed message: version, digest algorithm set, inner ContentInfo, optional certificates
 * marked 160, optional crls marked 161 and the signer set. dv writes each optional part only when
 * its b() holds. dw reads each optional part only when body.d() equals its value. signerInfos
 * always comes last.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * PKCS7 signed data object.
 * 
 * @see "RFC 2315"
 */
internal class SignedData : ibp41g2 
{
	internal CmsVersion version = new CmsVersion();
	internal DigestAlgorithmIdentifiers digestAlgorithms = new DigestAlgorithmIdentifiers();
	internal ContentInfo contentInfo = new ContentInfo(true);
	internal ExtendedCertificatesAndCertificates certificates = new ExtendedCertificatesAndCertificates();
	internal ibp41ju crls = new ibp41ju();
	internal SignerInfos signerInfos = new SignerInfos();
	public SignedData()
	{
		ug = 48;
		// The constructor gives certificates ug 160 and calls crls.a(false), and dv repeats a(160)
		// and a(161) before writing.
		certificates.ug = 160;
		crls.a(false);
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		version.dv(body);
		digestAlgorithms.dv(body);
		contentInfo.dv(body);
		bool absent = !certificates.b();
		if (!absent)
		{
			certificates.a(160);
			certificates.dv(body);
		}

		absent = !crls.b();
		if (!absent)
		{
			crls.a(161);
			crls.dv(body);
		}

		signerInfos.dv(body);
		
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		
		version.dw(body);
		digestAlgorithms.dw(body);
		contentInfo.dw(body);

		bool absent = !(body.d() == 160);
		if (!absent)
		{
			certificates.a(true);
			certificates.dw(body);
		}
		else
			certificates.a(false);

		absent = !(body.d() == 161);
		if (!absent)
		{
			crls.a(true);
			crls.dw(body);
		}
		else
			crls.a(false);

		signerInfos.dw(body);
		
		body.z();
	}
}
}
