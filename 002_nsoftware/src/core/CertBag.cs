using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * the CertBag object (PKCS#12)
 * <pre>
 *      CertBag ::= Sequence {
 *                      certId BAG-TYPE.&id,
 *                      certValue [0] EXPLICIT BAG-TYPE.&Type
 *      }
 * </pre>
 */
internal class CertBag : ibp41g2 
{
	internal ibp41dh a = new ibp41dh();             // certId
	internal ExplicitTagged b = new ExplicitTagged(160); // certValue
	public CertBag()
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		a.dv(body);
		b.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
	}

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		a.dw(body);
		if (a.a.Equals(Oids.X509CertificateType))
		{
			b.a(body, new ibp41hi());
		}
		else
		{
			b.a(body, new ibp41ju());
		}
		body.z();
	}
}
}
