/*
 * Holds an ExtendedCertificateInfo, its signature algorithm and its signature. dv writes them in
 * that order into one body finished with b(ug), and dw reads them back in the same order.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class ExtendedCertificate : ibp41g2 
{
	/// <summary>
	/// ExtendedCertificateOrCertificate.dw creates this type when input.d() is 160.
	/// </summary>
	internal ExtendedCertificateInfo extendedCertificateInfo    = new ExtendedCertificateInfo();
	internal ExtendedCertificateSignatureAlgorithm signatureAlgorithm = new ExtendedCertificateSignatureAlgorithm();
	internal ibp41ff signature  = new ibp41ff();
	
	public ExtendedCertificate()
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		extendedCertificateInfo.dv(body);
		signatureAlgorithm.dv(body);
		signature.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		extendedCertificateInfo.dw(body);
		signatureAlgorithm.dw(body);
		signature.dw(body);
		body.z();
	}
}
}
