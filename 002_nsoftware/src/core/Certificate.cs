/*
 * Holds a certificate as tbsCertificate, signatureAlgorithm and signature. dv writes them in that
 * order into one body finished with b(ug), and dw reads them back from input.x() in the same fixed
 * order.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class Certificate : ibp41g2
{
	internal TbsCertificate tbsCertificate = new TbsCertificate();
	internal AlgorithmIdentifier signatureAlgorithm = new AlgorithmIdentifier();
	internal ibp41ff signature = new ibp41ff();
	public Certificate()
	{
		// ug is 48, the DER value for a SEQUENCE, and dv applies it through body.b.
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		tbsCertificate.dv(body);
		signatureAlgorithm.dv(body);
		signature.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		tbsCertificate.dw(body);
		signatureAlgorithm.dw(body);
		signature.dw(body);
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal TbsCertificate a { get { return tbsCertificate; } set { tbsCertificate = value; } }
	internal AlgorithmIdentifier b { get { return signatureAlgorithm; } set { signatureAlgorithm = value; } }
	internal ibp41ff c { get { return signature; } set { signature = value; } }
}
}
