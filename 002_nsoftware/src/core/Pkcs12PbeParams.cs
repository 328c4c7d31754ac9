using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * the PKCS#12 password based encryption parameters
 * <pre>
 *      pkcs-12PbeParams ::= Sequence {
 *                      salt OCTET STRING,
 *                      iterations INTEGER
 *      }
 * </pre>
 */
internal class Pkcs12PbeParams : ibp41g2 
{
	internal ibp41hi a = new ibp41hi(); // salt
	internal ibp41hw b = new ibp41hw(); // iterations
	public Pkcs12PbeParams()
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
		b.dw(body);
		body.z();
	}
}
}
