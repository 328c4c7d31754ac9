/*
 * Holds a mac DigestInfo, a salt and an optional iterations value. dv writes iterations only when
 * iterations.b() holds. dw reads iterations only when the next body.d() is 2, and otherwise calls
 * iterations.a(false).
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class MacData : ibp41g2 
{
	internal DigestInfo mac = new DigestInfo();
	internal ibp41hi macSalt = new ibp41hi();
	internal ibp41hw iterations = new ibp41hw();

	public MacData()
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		mac.dv(body);
		macSalt.dv(body);
		
		if (iterations.b())
		{
			iterations.dv(body);
		}
		
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
	}

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		mac.dw(body);
		macSalt.dw(body);

		if (body.d() == 2)
		{
			iterations.a(true);
			iterations.dw(body);
		}
		else
		{
			iterations.a(false);
		}
		body.z();
	}
}
}
